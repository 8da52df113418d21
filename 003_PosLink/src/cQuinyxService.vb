''' <summary>
''' Time and attendance through the Quinyx web service: a clerk's current clock status, and
''' clocking on or off. Requests go through cQuinyxSoapRequests.
''' </summary>
Public Class cQuinyxService
    Inherits cSoapServiceBase
    Implements IDisposable

#Region "Enums"
    Public Enum ePunchAction
        eNone
        eClockOn
        eClockOff
        eError
    End Enum
#End Region

#Region "Records"
    ''' <summary>
    ''' A clerk's status: clocked on (from m_dtTimeOn) or off. eError carries the service's
    ''' message in m_szError. m_bWasNotClockedOFF marks a clerk who did not sign off before.
    ''' </summary>
    Public Class cTAStatusResult
        Public m_eCurrentStatus As ePunchAction = ePunchAction.eNone
        Public m_dtTimeOn As Date
        Public m_bWasNotClockedOFF As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Result of a punch: the status it left, with its times; eError carries the service's
    ''' message in m_szError.
    ''' </summary>
    Public Class cClockOnResult
        Public m_eCurrentStatus As ePunchAction = ePunchAction.eNone
        Public m_dtTimeOn As Date
        Public m_dtTimeOff As Date
        Public m_szError As String = String.Empty
    End Class
#End Region

#Region "Member Variables"
    Private m_objService As cQuinyxSoapRequests = Nothing
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAPIKey As String = String.Empty
#End Region

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szURL As String,
                   ByVal iTimeOutSeconds As Integer,
                   ByVal szAPIKey As String,
                   ByVal objProxy As cProxy.cGetProxyResult)
        MyBase.New()

        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        URL = szURL
        WebServiceTimeout = iTimeOutSeconds
        m_szAPIKey = szAPIKey
        Proxy = objProxy

        ' Proxy settings take precedence over the global flags for keep-alive and chunked
        ' sending.
        If objProxy IsNot Nothing Then
            DisableKeepAliveOnWebServices = objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            DisableKeepAliveOnWebServices = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DisCommsKeepAlive)
            SendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.WebServSendInChunks)
        End If

        If objThisEcr IsNot Nothing Then
            TerminalNo = objThisEcr.EcrNo
        End If
    End Sub

    ''' <summary>The time on of the open punch TAStatus found, given back with a clock off.</summary>
    Private m_dtLastTimeOn As Date

    ''' <summary>
    ''' Points the SOAP client at the service's URL; a short time-out (3 seconds) where the caller
    ''' must not wait. False (LastException set) when it can't be made.
    ''' </summary>
    Private Function SetupService(ByVal bShortTimeOut As Boolean) As Boolean
        ClearExceptions()
        If URL.Length <= 5 Then
            LastException = "Invalid WebService URL Setup"
            Return False
        End If
        Try
            If m_objService Is Nothing Then m_objService = New cQuinyxSoapRequests
            m_objService.Url = URL
            m_objService.Timeout = If(bShortTimeOut, 3, WebServiceTimeout) * 1000
            m_objService.Proxy = m_objProxy
            m_objService.KeepAliveService = Not DisableKeepAliveOnWebServices
            m_objService.SendChunked = SendChunked
            Return True
        Catch ex As Exception
            LastException = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The employee's clock status from their punches since yesterday: clocked on while the latest
    ''' punch of today has no punch out. An open punch of an earlier day counts as clocked off, with
    ''' m_bWasNotClockedOFF set.
    ''' </summary>
    Public Function TAStatus(ByVal szEmployeeCode As String, ByVal bShortTimeOut As Boolean) As cTAStatusResult
        Dim objResult As New cTAStatusResult With {.m_eCurrentStatus = ePunchAction.eClockOff}
        Dim objResponse As QuinyxWebService.GetTimePunchesResponse = Nothing
        If SetupService(bShortTimeOut) Then
            Dim objRequest As New QuinyxWebService.getTimePunchesRequest With {.badgeNumber = szEmployeeCode, .fromDate = Date.Today.AddDays(-1), .toDate = Date.Now}
            Try
                objResponse = m_objService.wsdlGetTimePunches(m_szAPIKey, objRequest)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 101)
            End Try
        End If
        If objResponse Is Nothing Then
            Return New cTAStatusResult With {.m_eCurrentStatus = ePunchAction.eError, .m_szError = LastException}
        End If

        Dim objLatest As QuinyxWebService.TimeRecord = Nothing
        If objResponse.timePunches IsNot Nothing Then
            For Each objPunch As QuinyxWebService.TimeRecord In objResponse.timePunches
                If objLatest Is Nothing OrElse PunchTime(objPunch, objPunch.punchIn) > PunchTime(objLatest, objLatest.punchIn) Then objLatest = objPunch
            Next
        End If
        If objLatest IsNot Nothing AndAlso String.IsNullOrEmpty(objLatest.punchOut) Then
            If objLatest.punchDate.Date = Date.Today Then
                objResult.m_eCurrentStatus = ePunchAction.eClockOn
                objResult.m_dtTimeOn = PunchTime(objLatest, objLatest.punchIn)
                m_dtLastTimeOn = objResult.m_dtTimeOn
            Else
                objResult.m_bWasNotClockedOFF = True
            End If
        End If
        Return objResult
    End Function

    ''' <summary>A punch's date with its clock time (HH:mm) added.</summary>
    Private Shared Function PunchTime(ByVal objPunch As QuinyxWebService.TimeRecord, ByVal szTime As String) As Date
        Dim tsTime As TimeSpan
        TimeSpan.TryParse(szTime, tsTime)
        Return objPunch.punchDate.Date.Add(tsTime)
    End Function

    ''' <summary>
    ''' Punches the employee on or off at dtWhen, at the time and attendance location. eError, with
    ''' the service's reasons, when the punch was refused or not sent.
    ''' </summary>
    Public Function ClockOnClockOff(ByVal szEmployeeCode As String, ByVal dtWhen As Date, ByVal eAction As ePunchAction, ByVal bShortTimeOut As Boolean) As cClockOnResult
        Dim objValidation As QuinyxWebService.PunchValidation = Nothing
        If SetupService(bShortTimeOut) Then
            Try
                objValidation = m_objService.wsdlPunch(m_szAPIKey, szEmployeeCode, String.Empty, CInt(eAction), EposDatabase.cGlobalOptions.GetOption.TALocationCode, dtWhen.ToString("yyyy-MM-dd HH:mm:ss"))
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 102)
            End Try
        End If
        If objValidation Is Nothing Then
            Return New cClockOnResult With {.m_eCurrentStatus = ePunchAction.eError, .m_szError = LastException}
        End If
        If objValidation.validationErrors IsNot Nothing AndAlso objValidation.validationErrors.Length > 0 Then
            Return New cClockOnResult With {.m_eCurrentStatus = ePunchAction.eError, .m_szError = String.Join(vbCrLf, objValidation.validationErrors)}
        End If
        Dim objResult As New cClockOnResult With {.m_eCurrentStatus = eAction}
        If eAction = ePunchAction.eClockOn Then
            objResult.m_dtTimeOn = dtWhen
        Else
            objResult.m_dtTimeOn = m_dtLastTimeOn
            objResult.m_dtTimeOff = dtWhen
        End If
        Return objResult
    End Function

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_bdisposedValue Then
            If m_objService IsNot Nothing Then
                m_objService.Dispose()
                m_objService = Nothing
            End If
        End If
        m_bdisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
