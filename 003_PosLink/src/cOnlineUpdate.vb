' Keeps the state of one online software update: whether an update is needed, whether it is a
' repatch or beta, the target version, the running framework and the framework the update needs.
' Init stores the running framework and the web service credentials. CheckVersion decides from
' this state whether to update. Clear resets the update state and can optionally remove the
' pending request from the file-import service on a background thread, using the credentials Init
' stored.
Imports EposDatabase

Public Class cOnlineUpdate


    Private m_bUpdateRequired As Boolean = False
    Private m_bRepatch As Boolean = False
    Private m_bBetaVersion As Boolean = False
    Private m_szUpdateToVersion As String = String.Empty
    Private m_szCompanyCode As String = String.Empty
    Private m_szLocation As String = String.Empty
    Private m_szWebServiceUserName As String = String.Empty
    Private m_szWebServicePassword As String = String.Empty
    Private m_eCurrentFrameWork As cECRRec.SoftwareFrameWorkTypes
    Private m_eUpdateUsingFrameWork As cECRRec.SoftwareFrameWorkTypes
    Private m_bProcessing As Boolean


    ''' <summary>
    ''' Resets every update field, but keeps the credentials and location. The current framework is
    ''' reset too, so the framework test in CheckVersion stays off until Init runs again. Passing
    ''' True also starts a thread that withdraws the service request.
    ''' </summary>
    Public Sub Clear(ByVal bSentClearToService As Boolean)
        m_bUpdateRequired = False
        m_bRepatch = False
        m_bBetaVersion = False
        m_szUpdateToVersion = String.Empty
        m_eCurrentFrameWork = Nothing
        m_eUpdateUsingFrameWork = Nothing
        m_bProcessing = False
        If bSentClearToService = True Then
            Dim objThread As New Threading.Thread(AddressOf ClearRequests)
            objThread.Name = "OnLineUpdate"
            objThread.Start()
        End If
    End Sub

    Public Property Processing() As Boolean
        Get
            Return m_bProcessing
        End Get
        Set(ByVal bValue As Boolean)
            m_bProcessing = bValue
        End Set
    End Property

    ''' <summary>
    ''' Runs on its own thread. If Init has not been called, it sends empty company, location and
    ''' login strings.
    ''' </summary>
    Private Sub ClearRequests()
        Dim objRequests As New cEPOSFileImportRequests(m_szCompanyCode, m_szLocation, m_szWebServiceUserName, m_szWebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        objRequests.RemoveBeatRequest(SoapApis.FileImport.eApplicationID.ePOS)
        objRequests.Dispose()
    End Sub

    Public Property UpdateRequired() As Boolean
        Get
            Return m_bUpdateRequired
        End Get
        Set(ByVal bValue As Boolean)
            m_bUpdateRequired = bValue
        End Set
    End Property

    Public Property Repatch() As Boolean
        Get
            Return m_bRepatch
        End Get
        Set(ByVal bValue As Boolean)
            m_bRepatch = bValue
        End Set
    End Property

    Public Property BetaVersion() As Boolean
        Get
            Return m_bBetaVersion
        End Get
        Set(ByVal bValue As Boolean)
            m_bBetaVersion = bValue
        End Set
    End Property

    Public Property UpdateToVersion() As String
        Get
            ' Stores empty back into the field, so later reads need no check.
            If m_szUpdateToVersion Is Nothing Then m_szUpdateToVersion = String.Empty
            Return m_szUpdateToVersion
        End Get
        Set(ByVal bValue As String)
            m_szUpdateToVersion = bValue
        End Set
    End Property

    Public Property UpdateUsingFrameWork() As cECRRec.SoftwareFrameWorkTypes
        Get
            Return m_eUpdateUsingFrameWork
        End Get
        Set(ByVal Value As cECRRec.SoftwareFrameWorkTypes)
            m_eUpdateUsingFrameWork = Value
        End Set
    End Property

    Private Function MakeLongFromVersion(ByVal szVersion As String) As Long
        Dim szNum As String = String.Empty
        Dim lRet As Long
        Dim arrVersion() As String
        Try
            arrVersion = Split(szVersion, ".")
        Catch ex As Exception
            arrVersion = Nothing
        End Try
        If arrVersion IsNot Nothing Then
            If arrVersion.Length = 4 Then
                Try
                    arrVersion(0) = arrVersion(0).PadLeft(4, CChar("0"))
                    arrVersion(1) = arrVersion(1).PadLeft(4, CChar("0"))
                    arrVersion(2) = arrVersion(2).PadLeft(4, CChar("0"))
                    arrVersion(3) = arrVersion(3).PadLeft(4, CChar("0"))
                    szNum = arrVersion(0) & arrVersion(1) & arrVersion(2) & arrVersion(3)
                Catch ex As Exception
                    szNum = String.Empty
                End Try
            End If
        End If
        Try
            lRet = CLng(szNum)
        Catch ex As Exception
            lRet = 0
        End Try
        Return lRet
    End Function

    Public Function CheckVersion(ByVal szCurrentVersion As String) As Boolean
        If Repatch = True Then Return True
        If String.IsNullOrEmpty(szCurrentVersion) = True Then Return True
        If String.IsNullOrEmpty(UpdateToVersion) = True Then Return True
        If MakeLongFromVersion(UpdateToVersion) > MakeLongFromVersion(szCurrentVersion) Then Return True
        ' Comparing an enum with Nothing compares it with zero. So the framework test applies only
        ' when both values are non-zero.
        If m_eUpdateUsingFrameWork <> Nothing AndAlso m_eCurrentFrameWork <> Nothing AndAlso m_eCurrentFrameWork <> m_eUpdateUsingFrameWork Then Return True

        Return False ' No Update required
    End Function

    ''' <summary>
    ''' Must run before Clear(True) or CheckVersion, since both depend on what it stores.
    ''' </summary>
    Public Sub Init(ByVal eCurrentFrameWork As cECRRec.SoftwareFrameWorkTypes, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szWebServiceUserName As String, ByVal szWebServicePassword As String)
        m_szCompanyCode = szCompanyCode
        m_szLocation = szLocation
        m_szWebServiceUserName = szWebServiceUserName
        m_szWebServicePassword = szWebServicePassword
        m_eCurrentFrameWork = eCurrentFrameWork
    End Sub
End Class
