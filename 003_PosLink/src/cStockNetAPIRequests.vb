' Calls a REST service's POS handler for one terminal, using the service URL, credentials, company
' and location codes and timeout given at construction. InitService and Status each check
' HasCredentials and build a GET query string. They send it through MakeGetCall, which joins it to
' the base URL with MakeURL, applies the timeout, logs it with the password masked and passes it
' to the shared cWebRequest. HandleWebResponse then turns a transport or HTTP failure into an
' error flag and message. Only when that reports success is the JSON body read into the result
' object.
Imports System
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports EposDatabase
Imports EposWebComms

Public Class cStockNetAPIRequests
    Implements System.IDisposable

    ''' <summary>
    ''' Result of InitService. The constructor starts it as no error with an empty message. The
    ''' connection, server and port fields keep their defaults (False, 0) unless a successful
    ''' response fills them from the JSON body.
    ''' </summary>
    Public Class cInitResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_bServerRunning As Boolean
        Public m_bIsConnected As Boolean
        Public m_iPort As Integer
        Public m_bNoResponse As Boolean

        Public Sub New()
            m_bError = False
            m_szError = ""
        End Sub
    End Class

    ''' <summary>
    ''' Result of Status. It has no constructor, but Status always assigns m_bError and m_szError
    ''' before returning, either through HandleWebResponse or with the "No Credentials" branch.
    ''' </summary>
    Public Class cStatusResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_bIsConnected As Boolean
        Public m_bNoResponse As Boolean
    End Class

    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAppPath As String = String.Empty
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
    Private m_szWebServiceURL As String = String.Empty
    ''' <summary>
    ''' Raw timeout as given. The Make*Call methods copy this field, not the WebServiceTimeout
    ''' property, onto cWebRequest, so the property's fallback of 10 does not apply to them.
    ''' </summary>
    Private m_iTimeOutSeconds As Integer
    Private m_bDisableKeepAliveOnWebServices As Boolean
    Private m_bSendDataInChunksOnWebServices As Boolean
    Private m_szUserName As String
    Private m_szPassword As String
    Private m_szCompanyCode As String
    Private m_szLocationCode As String
    ''' <summary>
    ''' Read from the global option flags at construction, independently of the chunking argument
    ''' passed to the constructor.
    ''' </summary>
    Private m_bSendChunked As Boolean
    Private m_szLastException As String = String.Empty
    Private m_bExceptionOccured As Boolean = False
    Private m_bMethodNotFoundException As Boolean = False
    Private m_bConnectException As Boolean = False
    Private m_bResolveException As Boolean = False
    Private m_bDNSError As Boolean = False
    Private m_bTimeoutExcepton As Boolean = False
    Private m_bConnectionClosedExcepton As Boolean = False
    Private m_bSSLError As Boolean = False
    Private m_bTLSError As Boolean = False
    Private m_bKeepAliveException As Boolean = False

    Public ReadOnly Property ResolveException() As Boolean
        Get
            ResolveException = m_bResolveException
        End Get
    End Property

    Public ReadOnly Property TLSError() As Boolean
        Get
            TLSError = m_bTLSError
        End Get
    End Property

    Public ReadOnly Property SSLError() As Boolean
        Get
            SSLError = m_bSSLError
        End Get
    End Property

    ''' <summary>
    ''' Maps Nothing to an empty string, so callers can test Length without a null check.
    ''' </summary>
    Public ReadOnly Property LastException() As String
        Get
            If m_szLastException Is Nothing Then
                Return String.Empty
            Else
                Return m_szLastException
            End If
        End Get
    End Property

    Public ReadOnly Property TimeOutException() As Boolean
        Get
            TimeOutException = m_bTimeoutExcepton
        End Get
    End Property

    Public ReadOnly Property ConnectionClosedException() As Boolean
        Get
            ConnectionClosedException = m_bConnectionClosedExcepton
        End Get
    End Property

    Public ReadOnly Property MethodNotFoundException() As Boolean
        Get
            MethodNotFoundException = m_bMethodNotFoundException
        End Get
    End Property

    Public ReadOnly Property ConnectException() As Boolean
        Get
            ConnectException = m_bConnectException
        End Get
    End Property

    Public ReadOnly Property ExceptionOccured() As Boolean
        Get
            ExceptionOccured = m_bExceptionOccured
        End Get
    End Property

    Public ReadOnly Property KeepAliveException() As Boolean
        Get
            KeepAliveException = m_bKeepAliveException
        End Get
    End Property

    ''' <summary>
    ''' The getter substitutes 10 when the stored value is zero or negative, so setting -5 or 0
    ''' reads back as 10. The setter stores the value unchanged.
    ''' </summary>
    Public Property WebServiceTimeout() As Integer
        Get
            If m_iTimeOutSeconds > 0 Then Return m_iTimeOutSeconds
            Return (10)
        End Get
        Set(ByVal value As Integer)
            m_iTimeOutSeconds = value
        End Set
    End Property

    Public ReadOnly Property DisableKeepAliveOnWebServices() As Boolean
        Get
            DisableKeepAliveOnWebServices = m_bDisableKeepAliveOnWebServices
        End Get
    End Property

    ''' <summary>
    ''' Same Nothing-to-empty mapping as LastException.
    ''' </summary>
    Public ReadOnly Property WebServiceURL() As String
        Get
            If m_szWebServiceURL Is Nothing Then
                Return String.Empty
            Else
                Return m_szWebServiceURL
            End If
        End Get
    End Property

    Public ReadOnly Property SendDataInChunksOnWebServices() As Boolean
        Get
            SendDataInChunksOnWebServices = m_bSendDataInChunksOnWebServices
        End Get
    End Property

    ''' <summary>
    ''' Releases nothing and only records that disposal happened. The flag is set whether disposing
    ''' is True or False.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_bdisposedValue Then
        End If

        Me.m_bdisposedValue = True
    End Sub
#Region " IDisposable Support "
    Private m_bdisposedValue As Boolean = False

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Follows the standard pattern: dispose managed state, then tell the garbage collector no
        ' finalizer run is needed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal szAppPath As String,
                   ByVal szWebServiceURL As String,
                   ByVal iWebServiceTimeout As Integer,
                   ByVal bDisableKeepAliveOnWebServices As Boolean,
                   ByVal bSendDataInChunksOnWebServices As Boolean,
                   ByVal szUserName As String,
                   ByVal szPassword As String,
                   ByVal szCompanyCode As String,
                   ByVal szLocationCode As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szWebServiceURL = szWebServiceURL
        ' Goes through the property setter, which stores the argument as given. The default of 10
        ' only appears when the property is read.
        WebServiceTimeout = iWebServiceTimeout
        m_bDisableKeepAliveOnWebServices = bDisableKeepAliveOnWebServices
        m_bSendDataInChunksOnWebServices = bSendDataInChunksOnWebServices
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_szCompanyCode = szCompanyCode
        m_szLocationCode = szLocationCode

        m_bSendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.gfWebReqSendChunked)

        ' One cWebRequest per instance, reused by every call. The version string from the global
        ' options is handed to it once here.
        m_objWebRequests = New cWebRequest(szAppPath, mainModule.gblOptions.szVersionString)
    End Sub

    ''' <summary>
    ''' Reduces a request result to bError and szErrorVal, which callers pass ByRef straight into
    ''' their result object. Any code other than eNoError counts as an error. With an empty body,
    ''' the transport error text is kept unless the HTTP status maps to a fixed message. For
    ''' example, 401 gives "Unauthorized", and 403 keeps m_szError, or falls back to "No Data
    ''' Receieved" if that is empty. With a non-empty body, the body itself becomes the message.
    ''' </summary>
    Private Sub HandleWebResponse(ByVal objWebRes As EposWebComms.cWebRequest.cWebRequestResult,
                                 ByRef bError As Boolean,
                                 ByRef szErrorVal As String)


        If objWebRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            bError = False
            szErrorVal = ""
        Else
            If objWebRes.m_szData.Length = 0 Then
                'A Real Error
                bError = True
                szErrorVal = objWebRes.m_szError

                ' A status of zero or less skips the mapping and leaves the transport error text
                ' in place.
                If objWebRes.m_iStatusCode > 0 Then
                    Select Case objWebRes.m_iStatusCode
                        ' VB Select Case does not fall through, so these three codes match and
                        ' change nothing, keeping the transport error text.
                        Case Net.HttpStatusCode.PaymentRequired
                        Case Net.HttpStatusCode.Forbidden
                        Case Net.HttpStatusCode.NotImplemented
                        Case Net.HttpStatusCode.Unauthorized
                            szErrorVal = "Unauthorized"
                        Case Net.HttpStatusCode.NotFound
                            szErrorVal = "Not Found"
                        Case Net.HttpStatusCode.BadRequest
                            szErrorVal = "Invalid Request"
                        Case Net.HttpStatusCode.ServiceUnavailable
                            szErrorVal = "Service Unavailable"
                        Case Net.HttpStatusCode.InternalServerError
                            szErrorVal = "The service is temporarily unavailable."
                        Case Net.HttpStatusCode.BadGateway
                            szErrorVal = "Bad Gateway"
                    End Select
                End If

                ' Reached for unmapped codes, or when the transport gave no text, so an error is
                ' never returned with an empty message.
                If szErrorVal.Length = 0 Then
                    szErrorVal = "No Data Receieved"
                End If
            Else
                'Error maybe in response
                'i.e. Version error
                bError = True
                ' A failed request that still returned content, such as a version error reported
                ' by the service, uses that content as the message.
                szErrorVal = objWebRes.m_szData    'Substitute for the error string
            End If
        End If


    End Sub

    ''' <summary>
    ''' Requires a non-empty URL, user name, password and application path. User name and password
    ''' are trimmed first, so whitespace-only values count as missing. Company and location codes
    ''' are not checked; empty ones are sent as empty query values.
    ''' </summary>
    Public ReadOnly Property HasCredentials() As Boolean
        Get
            If m_szWebServiceURL.Length = 0 Then Return False
            If Me.UserName.Length = 0 Then Return False
            If Me.Password.Length = 0 Then Return False
            If m_szAppPath.Length = 0 Then Return False

            Return (True)

        End Get
    End Property

    ''' <summary>
    ''' Starts or resumes a session on the service. Errors come from two stages: transport or HTTP
    ''' failure via HandleWebResponse, then the service's own isError flag in the JSON body.
    ''' </summary>
    Public Function InitService(ByVal szSessionKey As String,
                                 ByVal szURL As String) As cInitResult

        Dim sReturn As New cInitResult

        If Me.HasCredentials Then

            ' Company, location, user name and password are trimmed and URL-encoded. The session
            ' key and terminal number are appended as they are, so they must already be safe in a
            ' query string.
            Dim ReqResult As cWebRequest.cWebRequestResult = MakeGetCall("api/poshandler/Init?" &
               "companyCode=" & cUtilities.UrlEncode2(Me.CompanyCode) & _
               "&existingSession=" & szSessionKey & _
               "&location=" & cUtilities.UrlEncode2(Me.LocationCode) & _
               "&terminalNo=" & m_objThisEcr.EcrNo & _
               "&userName=" & cUtilities.UrlEncode2(Me.UserName) & _
               "&password=" & cUtilities.UrlEncode2(Me.Password))

            HandleWebResponse(ReqResult, sReturn.m_bError, sReturn.m_szError)

            ' Only a transport-level success is parsed. Otherwise the result carries
            ' HandleWebResponse's message, and the connection fields stay False with port 0.
            If sReturn.m_bError = False Then

                Dim jsonInit As New cSimpleJSONRead(ReqResult.m_szData)

                ' These JSON values overwrite the success flag and empty message set by
                ' HandleWebResponse, so an HTTP success can still return as an error with the
                ' service's own message.
                sReturn.m_bError = jsonInit.GetBool("isError")
                sReturn.m_szError = jsonInit.GetString("errorMessage")
                sReturn.m_bIsConnected = jsonInit.GetBool("isConnected")
                sReturn.m_bServerRunning = jsonInit.GetBool("serverRunning")
                sReturn.m_iPort = jsonInit.GetInteger("portNo")

            End If

        Else
            sReturn.m_bError = True
            sReturn.m_szError = "No Credentials"
        End If


        Return (sReturn)

    End Function

    ''' <summary>
    ''' Same flow as InitService, but it sends the session as sessionKey, adds the terminal's
    ''' location as posLocation and reads back only the connection state.
    ''' </summary>
    Public Function Status(ByVal szSessionKey As String,
                           ByVal szURL As String) As cStatusResult

        Dim sReturn As New cStatusResult

        If Me.HasCredentials Then

            Dim ReqResult As cWebRequest.cWebRequestResult = MakeGetCall("api/poshandler/status?" &
                   "companyCode=" & cUtilities.UrlEncode2(Me.CompanyCode) & _
                   "&sessionKey=" & szSessionKey & _
                   "&location=" & cUtilities.UrlEncode2(Me.LocationCode) & _
                   "&terminalNo=" & m_objThisEcr.EcrNo & _
                   "&userName=" & cUtilities.UrlEncode2(Me.UserName) & _
                   "&password=" & cUtilities.UrlEncode2(Me.Password) & _
                   "&posLocation=" & m_objThisEcr.EcrLocation)

            HandleWebResponse(ReqResult, sReturn.m_bError, sReturn.m_szError)

            If sReturn.m_bError = False Then

                Dim jsonInit As New cSimpleJSONRead(ReqResult.m_szData)

                sReturn.m_bError = jsonInit.GetBool("isError")
                sReturn.m_szError = jsonInit.GetString("errorMessage")
                sReturn.m_bIsConnected = jsonInit.GetBool("isConnected")

            End If

        Else
            sReturn.m_bError = True
            sReturn.m_szError = "No Credentials"
        End If

        Return (sReturn)

    End Function

    ''' <summary>
    ''' Trims and maps Nothing to empty. These trimmed values build both the query string and the
    ''' masking pattern in MaskPassword, so both must come from the same getter.
    ''' </summary>
    Private Property UserName() As String
        Get
            If m_szUserName Is Nothing Then Return String.Empty
            Return Trim(m_szUserName)
        End Get
        Set(ByVal Value As String)
            m_szUserName = Value
        End Set
    End Property

    Private Property Password() As String
        Get
            If m_szPassword Is Nothing Then Return String.Empty
            Return Trim(m_szPassword)
        End Get
        Set(ByVal Value As String)
            m_szPassword = Value
        End Set
    End Property

    Private Property CompanyCode() As String
        Get
            If m_szCompanyCode Is Nothing Then Return String.Empty
            Return Trim(m_szCompanyCode)
        End Get
        Set(ByVal Value As String)
            m_szCompanyCode = Value
        End Set
    End Property

    Private Property LocationCode() As String
        Get
            If m_szLocationCode Is Nothing Then Return String.Empty
            Return Trim(m_szLocationCode)
        End Get
        Set(ByVal Value As String)
            m_szLocationCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Joins the base URL and a relative part with exactly one slash. A base "X" gives "X/part",
    ''' and a base "X/" gives the same, not "X//part". An empty base returns an empty string rather
    ''' than the bare part; InitService and Status avoid this case through HasCredentials.
    ''' </summary>
    Public Function MakeURL(ByVal szPart As String) As String
        Dim szBaseURL As String = m_szWebServiceURL

        If szBaseURL.Length > 0 Then
            If szBaseURL.EndsWith("/") = False Then szBaseURL = szBaseURL & "/"
            szBaseURL = szBaseURL & szPart
        End If

        Return (szBaseURL)
    End Function

    Private Function MaskPassword(ByVal szURL As String) As String
        ' The URL is built from the trimmed password, encoded, so replacing "password=" plus that
        ' same encoded value hides it in the log. With no password the URL is logged unchanged.
        If Me.Password.Length = 0 Then Return szURL
        Return szURL.Replace("password=" & cUtilities.UrlEncode2(Me.Password), "password=*****")
    End Function

    ''' <summary>
    ''' Sends szRequest as the body of a POST with the JSON patch content type. It logs the URL,
    ''' body and timeout before the call, then logs the outcome after it.
    ''' </summary>
    Private Function MakePostCall(ByVal szURLPart As String,
                                  ByVal szRequest As String) As EposWebComms.cWebRequest.cWebRequestResult

        ' The cWebRequest instance is shared, so the timeout is copied onto it before every call.
        ' A later change through WebServiceTimeout therefore takes effect on the next request.
        m_objWebRequests.TimeOutSeconds = m_iTimeOutSeconds

        Dim HeaderInfo As New EposWebComms.cWebRequest.cHeaderInfo
        Dim szFullURL As String = MakeURL(szURLPart)

        cLog.Log(m_szAppPath, m_eLogID, "POST: " & szFullURL & " DATA: " & szRequest & " TimeOut: " & m_iTimeOutSeconds)

        Dim WebReqData As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(szFullURL, _
                                                     HeaderInfo, _
                                                     szRequest, _
                                                     "application/json-patch+json", _
                                                     String.Empty)

        ' Only eError takes the error log line. Every other code is logged as OK with the response
        ' body and status.
        If WebReqData.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            cLog.Log(m_szAppPath, m_eLogID, "POST ERROR: " & WebReqData.m_szError & " CODE: " & WebReqData.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogID, "POST OK: " & WebReqData.m_szData & " CODE: " & WebReqData.m_iStatusCode)
        End If

        Return WebReqData

    End Function

    ''' <summary>
    ''' Same flow as MakePostCall, using a PUT request.
    ''' </summary>
    Private Function MakePutCall(ByVal szURLPart As String,
                                  ByVal szRequest As String) As EposWebComms.cWebRequest.cWebRequestResult

        m_objWebRequests.TimeOutSeconds = m_iTimeOutSeconds

        Dim HeaderInfo As New EposWebComms.cWebRequest.cHeaderInfo
        Dim szFullURL As String = MakeURL(szURLPart)

        cLog.Log(m_szAppPath, m_eLogID, "PUT: " & szFullURL & " DATA: " & szRequest & " TimeOut: " & m_iTimeOutSeconds)

        Dim WebReqData As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequests.DoPUTRequest(szFullURL, _
                                                     HeaderInfo, _
                                                     szRequest, _
                                                     "application/json-patch+json", _
                                                     String.Empty)

        If WebReqData.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            cLog.Log(m_szAppPath, m_eLogID, "PUT ERROR: " & WebReqData.m_szError & " CODE: " & WebReqData.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogID, "PUT OK: " & WebReqData.m_szData & " CODE: " & WebReqData.m_iStatusCode)
        End If


        Return WebReqData

    End Function

    ''' <summary>
    ''' The only helper shown whose URL carries credentials, so the logged URL goes through
    ''' MaskPassword while the request itself uses the unmasked URL.
    ''' </summary>
    Private Function MakeGetCall(ByVal szURLPart As String) As EposWebComms.cWebRequest.cWebRequestResult

        m_objWebRequests.TimeOutSeconds = m_iTimeOutSeconds

        Dim HeaderInfo As New EposWebComms.cWebRequest.cHeaderInfo
        Dim szFullURL As String = MakeURL(szURLPart)

        cLog.Log(m_szAppPath, m_eLogID, "GET: " & MaskPassword(szFullURL) & " TimeOut: " & m_iTimeOutSeconds)

        Dim WebReqResult As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequests.DoGETRequest(szFullURL, _
                                                     HeaderInfo, _
                                                     "application/json-patch+json", _
                                                     String.Empty)

        If WebReqResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            cLog.Log(m_szAppPath, m_eLogID, "GET ERROR: " & WebReqResult.m_szError & " CODE: " & WebReqResult.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogID, "GET OK: " & WebReqResult.m_szData & " CODE: " & WebReqResult.m_iStatusCode)
        End If

        Return WebReqResult

    End Function

    ''' <summary>
    ''' Tags every log line from this class as REST API traffic. Field initialisers run at the start
    ''' of the constructor, so the field is set before any method uses it, even though it is
    ''' declared last.
    ''' </summary>
    Private ReadOnly m_eLogID As cLog.eLogType = cLog.eLogType.RESTAPI

End Class
