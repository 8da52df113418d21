' Wraps a SOAP rooms client to check who occupies a room and to add a room charge. SetupService
' creates the client on first use and keeps it in m_objService. Each public call runs SetupService
' first, which reapplies the URL, timeout, proxy, keep-alive and chunking settings before the
' request. When a call throws, the exception goes to HandleException and the method returns
' Nothing. Dispose closes the client and releases it.
#Region "Imports"

Imports System.Runtime.InteropServices

Imports EposDatabase.cUtilities
Imports EposDatabase.cUsrTxt
Imports EposDatabase.cLog
Imports EposDatabase.cGlobalFlags
Imports EposComms.cUtilities

Imports SoapApis.SoapApis.cEposSoapRequests
Imports SoapApis.SoapApis.cKXEposSoapRequests
Imports Newtonsoft

#End Region

Public Class cKinetics
    Inherits cSoapServiceBase
    Implements IDisposable


#Region "Variables"

    ''' <summary>
    ''' Created lazily by SetupService and reused across calls until CloseService disposes it.
    ''' </summary>
    Private m_objService As SoapApis.SoapApis.cKXEposSoapRequests = Nothing

    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
#End Region ' Variables

#Region "Connection"
    ' ----------------------------------------------------------------------------
    ' Open Connection
    ' ----------------------------------------------------------------------------
    Private Function SetupService() As cSetupServiceResult

        ' Starts out as success and flips m_bResult to False on any failure; LastException is
        ' folded into m_szError at the end.
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty

        Me.ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New SoapApis.SoapApis.cKXEposSoapRequests
            Catch ex As Exception
                Me.LastException = ex.Message

                objResult.m_bResult = False
            End Try
        End If

        If Not (m_objService Is Nothing) Then
            ' A URL of five characters or fewer is rejected before any assignment.
            If URL.Length > 5 Then
                Try
                    m_objService.Url = URL
                Catch ex As Exception
                    Me.LastException = ex.Message
                    objResult.m_bResult = False
                End Try

                If objResult.m_bResult Then
                    ' WebServiceTimeout holds seconds while the client expects milliseconds, so 30
                    ' becomes 30000.
                    m_objService.Timeout = WebServiceTimeout * 1000

                    m_objService.Proxy = Me.m_objProxy

                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If
            Else
                Me.LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If

        If Not objResult.m_bResult Then
            objResult.m_szError = Txt("Web Service Error") & vbCrLf & Me.LastException
        End If

        Return objResult

    End Function
#End Region ' Connection

#Region "Public Methods"

    ''' <summary>
    ''' The site and area IDs arrive as strings and are converted with StringToInt before the call;
    ''' Nothing is returned when setup fails or the call throws.
    ''' </summary>
    Public Function CheckRoomOccupant(ByVal szRoomNumber As String, ByVal szSiteID As String,
                                      ByVal szAreaID As String) As SoapApis.KxRoomsReference.BedroomOccupants


        Dim objRetVal As SoapApis.KxRoomsReference.BedroomOccupants = Nothing

        If SetupService.m_bResult Then
            Try
                objRetVal = m_objService.CheckRoomOccupant(szRoomNumber, EposDatabase.cUtilities.StringToInt(szSiteID), EposDatabase.cUtilities.StringToInt(szAreaID))
            Catch ex As Exception
                Me.HandleException(ex, 6641)
            End Try
        End If

        Return objRetVal

    End Function

    ''' <summary>
    ''' Returns the service result, or Nothing when setup fails or the call throws, so callers must
    ''' test for Nothing before reading it.
    ''' </summary>
    Public Function AddRoomCharge(ByVal PersonID As Integer, ByVal eventModuleID As Integer, ByVal ChargeID As String, ByVal Description As String, ByVal dAmount As Double, ByVal ChargeDate As Date) As SoapApis.KxRoomsReference.KxResult

        Dim objRetVal As SoapApis.KxRoomsReference.KxResult = Nothing

        If SetupService.m_bResult Then
            Try
                objRetVal = m_objService.AddRoomCharge(PersonID, eventModuleID, ChargeID, Description, dAmount, ChargeDate)
            Catch ex As Exception
                Me.HandleException(ex, 6658)
            End Try
        End If

        Return objRetVal

    End Function

    ' ----------------------------------------------------------------------------
    ' Close Service
    ' ----------------------------------------------------------------------------
    Private Sub CloseService()
        If Not (m_objService Is Nothing) Then
            m_objService.Dispose()
            ' Cleared so that a later SetupService builds a new client.
            m_objService = Nothing
        End If
    End Sub
#End Region ' Public Methods

#Region "New"
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal iTimeOutSeconds As Integer,
                   ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)

        Me.m_objThisEcr = objThisEcr
        Me.AppPath = szAppPath
        Me.URL = szURL

        Me.m_objProxy = objProxy

        ' Proxy settings, when supplied, decide keep-alive and chunking; otherwise the global
        ' option flags do.
        If Not objProxy Is Nothing Then
            KeepAliveService = Not (objProxy.m_bDisableKeepAliveOnWebServices)
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = Not (GetOption(eFlagOptions.DisCommsKeepAlive))
            SendChunked = GetOption(eFlagOptions.WebServSendInChunks)
        End If

        ' Stored in seconds and converted to milliseconds in SetupService.
        WebServiceTimeout = iTimeOutSeconds

    End Sub
#End Region ' New

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_bdisposedValue Then
            ' The SOAP client is closed only on the first Dispose call.
            Me.CloseService()
        End If
        Me.m_bdisposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region ' IDisposable Support

End Class
