' Wraps a SOAP client for the PosLink connection service, used for status checks, session setup
' and long polling. Each public call first runs SetupService to create or reuse one
' cPosLinkConnectSoapRequests instance and point it at a URL. It then sets a per-call timeout and
' calls the remote method with the company, location and terminal held in the base class. A
' successful call marks internet comms as back online; a failure goes to HandleException and the
' method returns Nothing, so callers must check for Nothing. Status, Status2 and InitService take
' a URL, where Nothing means the configured one, while both long-poll calls always use the
' configured URL.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports EposDatabase
Imports SoapApis.SoapApis
Imports PosLink.cPosLinkConnectSoapRequests
Imports SoapApis.PosLinkConnectReference
Imports EposComms

Public Class cPosLinkConnectionRequests
    Inherits cSoapServiceBase
    Implements IDisposable

    ''' <summary>
    ''' Created by the first SetupService call and reused by every later call until CloseService
    ''' disposes it; its Url and Timeout are overwritten on each call.
    ''' </summary>
    Private m_objService As cPosLinkConnectSoapRequests = Nothing
    ''' <summary>
    ''' Terminal record given to the constructor; it supplies TerminalNo and m_iPosLocation.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    ''' <summary>
    ''' Location number of this terminal, read from the ECR record and sent by Status2; it stays 0
    ''' when no record is given.
    ''' </summary>
    Dim m_iPosLocation As Integer
    Private Shared m_objSendLock As New Object
    Private m_szGotTokenCompany As String = String.Empty
    Private m_iTransType As Integer

#Region "Setup Service Functions"
    ''' <summary>
    ''' Cancels any request in progress on the current client and closes its connections; errors are
    ''' ignored, and the client is kept, so later calls reuse it.
    ''' </summary>
    Public Sub AbortConnections()
        Try
            If Not m_objService Is Nothing Then
                m_objService.Abort()
                m_objService.KillConnections()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' returns boolean result true for good setup, false for bad
    ''' </summary>
    ''' <param name="szURL">fully defined URL of service, null to read from global options</param>
    ''' <returns>true if setup</returns>
    ''' <remarks></remarks>
    Private Function SetupService(ByVal szURL As String) As cSetupServiceResult
        ' Passing Nothing falls back to the overload that reads WebOrdersServiceURL from global
        ' options.
        If szURL Is Nothing Then
            Return SetupService()
        End If
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        ' The timeout is reported in seconds here; the client itself is given milliseconds further
        ' down.
        objResult.m_iTimeOutSeconds = cGlobalOptions.GetOption.WebOrdersAPIWebServiceTimeout
        ClearExceptions()
        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkConnectSoapRequests
            Catch ex As Exception
                LastException = ex.Message

                objResult.m_bResult = False
            End Try
        End If
        If Not m_objService Is Nothing Then

            ' A URL of five characters or fewer is treated as not set up, and the call fails with
            ' "Invalid WebService URL Setup".
            If (szURL.Length > 5) Then
                If Not szURL.EndsWith("/") Then
                    szURL &= "/"
                End If
                Try
                    m_objService.Url = szURL & "PosLinkService.asmx"
                Catch ex As Exception
                    LastException = ex.Message

                    objResult.m_bResult = False
                End Try
                If objResult.m_bResult Then
                    ' The option is in seconds and Timeout is in milliseconds, so 30 becomes
                    ' 30000. Every public caller overrides this straight after setup. UserAgent
                    ' and AuthHeader are set only by the parameterless overload; a client
                    ' configured earlier by that overload keeps those values.
                    m_objService.Timeout = cGlobalOptions.GetOption.WebOrdersAPIWebServiceTimeout * 1000
                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If
            Else
                LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If
        If Not objResult.m_bResult Then
            ' The error text is the localised heading followed, on its own line, by the last
            ' exception message.
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        End If


        Return objResult
    End Function
    ''' <summary>
    ''' returns boolean result true for good setup, false for bad
    ''' uses default webservice address from global options
    ''' </summary>
    ''' <returns>true if setup</returns>
    ''' <remarks></remarks>
    Private Function SetupService() As cSetupServiceResult
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        ClearExceptions()
        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkConnectSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If
        If Not m_objService Is Nothing Then

            ' The same five-character rule is applied to the configured WebOrdersServiceURL.
            If (cGlobalOptions.GetOption.WebOrdersServiceURL.Length > 5) Then

                Try
                    m_objService.Url = If(cGlobalOptions.GetOption.WebOrdersServiceURL.EndsWith("/"), cGlobalOptions.GetOption.WebOrdersServiceURL, cGlobalOptions.GetOption.WebOrdersServiceURL & "/") & "PosLinkService.asmx"
                Catch ex As Exception
                    LastException = ex.Message
                    objResult.m_bResult = False
                End Try
                If objResult.m_bResult Then
                    m_objService.UserAgent = "PosLink"
                    ' The auth header is rebuilt by the base class on every setup, so credential
                    ' changes reach the next call.
                    m_objService.AuthHeader = MakeAuthHeader()
                End If
                Try
                    If objResult.m_bResult Then
                        m_objService.Timeout = cGlobalOptions.GetOption.WebOrdersAPIWebServiceTimeout * 1000
                        m_objService.Proxy = m_objProxy
                        m_objService.KeepAliveService = KeepAliveService
                        m_objService.SendChunked = SendChunked
                    End If

                Catch ex As Exception


                End Try

            Else
                LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If
        If Not objResult.m_bResult Then
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        End If


        Return objResult
    End Function

#End Region

#Region "Status, Init, Poll, Response Connect Functions"
    Public Function Status(ByVal szSessionKey As String, ByVal szURL As String) As cStatusResult
        Dim objResult As cStatusResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService(szURL)
        If objSetup.m_bResult Then
            If objSetup.m_bResult Then
                Try
                    ' A fixed 5-second timeout replaces the configured one for this quick status
                    ' query.
                    m_objService.Timeout = 5000
                    ' objResult stays Nothing if setup failed or the call threw; HandleException
                    ' records the error.
                    objResult = m_objService.Status(CompanyCode, szSessionKey)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 351)

                End Try
            End If
        End If
        Return objResult
    End Function
    Public Function Status2(ByVal szSessionKey As String, ByVal szURL As String) As cStatusResult
        Dim objResult As cStatusResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService(szURL)
        If objSetup.m_bResult Then
            If objSetup.m_bResult Then
                Try
                    m_objService.Timeout = 5000
                    ' Unlike Status, this call also sends location, terminal and the ECR location
                    ' number.
                    objResult = m_objService.Status2(CompanyCode, szSessionKey, LocationCode, TerminalNo, m_iPosLocation)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 429)

                End Try
            End If
        End If
        Return objResult
    End Function
    Public Function InitService(ByVal szExistingSession As String, ByVal szURL As String) As cInitResult
        Dim objResult As cInitResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService(szURL)
        If objSetup.m_bResult Then
            If objSetup.m_bResult Then
                Try
                    m_objService.Timeout = 5000
                    ' The caller's existing session string is forwarded to Init along with
                    ' company, location and terminal; the result is Nothing on failure.
                    objResult = m_objService.Init(CompanyCode, szExistingSession, LocationCode, TerminalNo)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 27850)
                End Try
            End If
        End If
        Return objResult
    End Function
    Public Function LongPollRequest(ByVal iPosLocation As Integer, ByVal iTimeoutSeconds As Integer) As cLongPollRequestResult
        Dim objResult As cLongPollRequestResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService()
        If objSetup.m_bResult Then
            If objSetup.m_bResult Then
                Try
                    ' The HTTP timeout is 5 seconds longer than the server-side wait: with
                    ' iTimeoutSeconds = 20 the client waits 25000 ms, so the server can finish its
                    ' wait and reply before the client gives up.
                    m_objService.Timeout = iTimeoutSeconds * 1000 + 5000
                    objResult = m_objService.LongPollRequest(CompanyCode, LocationCode, TerminalNo, iPosLocation, iTimeoutSeconds, UserName, Password)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 27852)
                End Try
            End If
        End If
        Return objResult
    End Function
    Public Function LongPollResponse(ByVal objPollInfo As cPollInfo) As cLongPollRequestResult

        Dim objResult As cLongPollRequestResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService()
        If objSetup.m_bResult Then
            If objSetup.m_bResult Then
                Try
                    m_objService.Timeout = 5000
                    ' The poll result is posted back with a short 5-second timeout, and the
                    ' configured URL is always used.
                    objResult = m_objService.LongPollResponse(objPollInfo)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 27851)
                End Try
            End If
        End If
        Return objResult
    End Function

#End Region

    Private Sub InternetBackOnLine()
        ' The flag is only flipped from False to True; if no status object exists, nothing
        ' happens.
        If Not gblOptions.objInternetCommsStatus Is Nothing Then
            If gblOptions.objInternetCommsStatus.CommsOK = False Then
                gblOptions.objInternetCommsStatus.CommsOK = True
            End If
        End If
    End Sub
    Private Sub CloseService()
        If Not m_objService Is Nothing Then
            ' After disposing, the field is cleared so that a later SetupService would build a
            ' fresh client.
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' CloseService runs only the first time; repeated Dispose calls have no further effect,
        ' and the disposing flag is not consulted.
        If Not Me.disposedValue Then
            CloseService()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Copies identity and proxy into base-class properties that every call reads. When a proxy
    ''' result is given, its keep-alive and chunking settings win; otherwise keep-alive is on unless
    ''' the global DisableWebServiceKeepalive flag is set.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, _
                   ByVal szPassword As String, ByVal objProxy As cProxy.cGetProxyResult)

        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        CompanyCode = szCompanyCode
        UserName = szUserName
        Password = szPassword
        LocationCode = szLocation
        m_objProxy = objProxy
        If Not objProxy Is Nothing Then
            KeepAliveService = Not objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableWebServiceKeepalive) = False
            SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.WebServiceSendChunk)
        End If

        ' Without an ECR record, TerminalNo and m_iPosLocation keep their defaults.
        If Not objThisEcr Is Nothing Then
            TerminalNo = m_objThisEcr.EcrNo
            m_iPosLocation = m_objThisEcr.EcrLocation
        End If
    End Sub
End Class
