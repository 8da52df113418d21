' Wraps a gift-card and booking web API for the point of sale. It covers checking a card, a
' purchase call, and redeeming a card by saving a booking that carries a gift-card payment. Every
' request goes through one shared cWebRequest object. MakeGetCall and MakePutCall always attach a
' bearer token, and MakePostCall does so when asked; the token comes from a token cache shared by
' all instances and is refreshed on demand by GetAuthTokenProc. HandleWebResponse turns each raw
' result into an error flag and a short message. The public functions copy that flag and message
' into small result objects, together with fields parsed from the JSON reply.
Imports EposDatabase
Imports EposDatabase.cLog
Imports EposDatabase.cUtilities
Imports EposWebComms.cWebRequest
Imports EposWebComms.cWebRequest.cHeaderInfo
Imports Newtonsoft.Json
Imports PosLink.cCollinsRequests


Public Class cGammaRequests

    Implements IDisposable

    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szAppPath As String = String.Empty
    ''' <summary>
    ''' One request object serves every call from this instance, so each Make*Call sets its
    ''' TimeOutSeconds again just before sending.
    ''' </summary>
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing

#Region "Web Services Stuff"

    Private m_szWebServiceURL As String = String.Empty
    Private m_iTimeOutSeconds As Integer
    Private m_bDisableKeepAliveOnWebServices As Boolean
    Private m_bSendDataInChunksOnWebServices As Boolean

    Private m_szUserName As String
    Private m_szPassword As String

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

#End Region

    Private m_bdisposedValue As Boolean = False

#Region "Properties for Network and Web Services comms"

    Public ReadOnly Property ResolveException As Boolean
        Get
            Return m_bResolveException
        End Get
    End Property

    Public ReadOnly Property TLSError As Boolean
        Get
            Return m_bTLSError
        End Get
    End Property

    Public ReadOnly Property SSLError As Boolean
        Get
            Return m_bSSLError
        End Get
    End Property

    Public ReadOnly Property LastException As String
        Get
            If (m_szLastException Is Nothing) Then
                Return String.Empty
            Else
                Return m_szLastException
            End If
        End Get
    End Property

    Public ReadOnly Property TimeOutException As Boolean
        Get
            Return m_bTimeoutExcepton
        End Get
    End Property

    Public ReadOnly Property ConnectionClosedException As Boolean
        Get
            Return m_bConnectionClosedExcepton
        End Get
    End Property

    Public ReadOnly Property MethodNotFoundException As Boolean
        Get
            Return m_bMethodNotFoundException
        End Get
    End Property

    Public ReadOnly Property ConnectException As Boolean
        Get
            Return m_bConnectException
        End Get
    End Property

    Public ReadOnly Property ExceptionOccured As Boolean
        Get
            Return m_bExceptionOccured
        End Get
    End Property

    Public ReadOnly Property KeepAliveException As Boolean
        Get
            Return m_bKeepAliveException
        End Get
    End Property

    ''' <summary>
    ''' A stored value of zero or less reads back as 10 seconds. The Make*Call functions pass the
    ''' raw field, so this default only applies to code that reads the property.
    ''' </summary>
    Public Property WebServiceTimeout As Integer
        Get
            If (m_iTimeOutSeconds > 0) Then
                Return m_iTimeOutSeconds
            Else
                Return 10
            End If
        End Get
        Set(ByVal value As Integer)
            m_iTimeOutSeconds = value
        End Set
    End Property

    Public ReadOnly Property DisableKeepAliveOnWebServices As Boolean
        Get
            Return m_bDisableKeepAliveOnWebServices
        End Get
    End Property

    Public ReadOnly Property WebServiceURL As String
        Get
            If (m_szWebServiceURL Is Nothing) Then
                Return String.Empty
            Else
                Return m_szWebServiceURL
            End If
        End Get
    End Property

    Public ReadOnly Property SendDataInChunksOnWebServices As Boolean
        Get
            Return m_bSendDataInChunksOnWebServices
        End Get
    End Property

#End Region

#Region "Logging Stuff"

    ''' <summary>
    ''' Every request, reply and error line from this class is written to this log type under
    ''' m_szAppPath.
    ''' </summary>
    Private ReadOnly m_eLogID As cLog.eLogType = cLog.eLogType.CollinsJSON

#End Region

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_bdisposedValue Then
        End If
        m_bdisposedValue = True
    End Sub

    'Closing the class
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only stores configuration and creates the request object; no network call happens until a
    ''' public function runs. The token is fetched lazily on the first request that needs it.
    ''' </summary>
    Public Sub New(objThisEcr As EposDatabase.cECRRec, szAppPath As String, szWebServiceURL As String, iWebServiceTimeout As Integer, bDisableKeepAliveOnWebServices As Boolean, bSendDataInChunksOnWebServices As Boolean, szUserName As String, szPassword As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szWebServiceURL = szWebServiceURL

        ' Goes through the property setter, which stores the value unchanged; the fallback to 10
        ' happens only when the property is read.
        Me.WebServiceTimeout = iWebServiceTimeout

        m_bDisableKeepAliveOnWebServices = bDisableKeepAliveOnWebServices
        m_bSendDataInChunksOnWebServices = bSendDataInChunksOnWebServices

        m_szUserName = szUserName
        m_szPassword = szPassword

        m_bSendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AzureSendChunked)

        m_objWebRequests = New EposWebComms.cWebRequest(szAppPath, gblOptions.szVersionString)
    End Sub

    ''' <summary>
    ''' Has three outcomes. No error code gives bError False and an empty message. An error with an
    ''' empty body gives a short message derived from timeout or status. An error with a body
    ''' returns the body itself as the message, because the service reports its own failures as
    ''' text.
    ''' </summary>
    Private Sub HandleWebResponse(ByVal objWebRes As EposWebComms.cWebRequest.cWebRequestResult, ByRef bError As Boolean, ByRef szErrorVal As String)
        If objWebRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            bError = False
            szErrorVal = ""
        ElseIf objWebRes.m_szData.Length = 0 Then
            bError = True
            szErrorVal = objWebRes.m_szError
            If objWebRes.m_bTimeOut Then
                szErrorVal = "Timeout"
            ElseIf objWebRes.m_iStatusCode <> 0 Then
                ' Cases in a Visual Basic Select do not fall through. PaymentRequired and
                ' Forbidden run their own empty bodies and keep the transport text. Only 401
                ' becomes "Unauthorized". For example, a 404 with no body yields "Not Found".
                Select Case objWebRes.m_iStatusCode
                    Case System.Net.HttpStatusCode.PaymentRequired
                    Case System.Net.HttpStatusCode.Forbidden
                    Case System.Net.HttpStatusCode.Unauthorized
                        szErrorVal = "Unauthorized"
                    Case System.Net.HttpStatusCode.NotFound
                        szErrorVal = "Not Found"
                    Case System.Net.HttpStatusCode.BadRequest
                        szErrorVal = "Invalid Request"
                    Case System.Net.HttpStatusCode.InternalServerError
                        szErrorVal = "Internal Server Error"
                    Case System.Net.HttpStatusCode.ServiceUnavailable
                        szErrorVal = "Service Unavailable"
                    Case Else
                        ''Just pass through the error string 
                        ''(probably a string but with a number code -- depends on the API implementation...)
                End Select
            End If
            ' Guarantees that a failed call never reports an empty message. A 403 whose transport
            ' text is also empty ends up here.
            If szErrorVal.Length = 0 Then
                szErrorVal = "No Data Receieved"
            End If
        Else
            ' An error code with a non-empty body, such as a 400 with a validation message, passes
            ' the body through verbatim.
            bError = True
            szErrorVal = objWebRes.m_szData
        End If
    End Sub

    ''' <summary>
    ''' All four strings must be non-empty after the getters run; the user name and password are
    ''' trimmed first. Each public call checks this before touching the network and reports "No
    ''' Credentials" otherwise.
    ''' </summary>
    Public ReadOnly Property HasCredentials As Boolean
        Get
            If (m_szWebServiceURL.Length = 0) Then
                Return False
            ElseIf (Me.UserName.Length = 0) Then
                Return False
            ElseIf (Me.Password.Length = 0) Then
                Return False
            ElseIf (m_szAppPath.Length = 0) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Filled by CheckGiftCard. m_dtValidTo is left at its default because the reply parsing does
    ''' not read it.
    ''' </summary>
    Public Class cCheckGiftCardResult
        Public m_bError As Boolean

        Public m_szError As String = ""

        Public m_szCardNumber As String = ""
        Public m_szCardName As String = ""
        Public m_dCardAllowance As Decimal = 0
        Public m_dtValidTo As DateTime

    End Class

    Public Class cPurchaseGiftCardResult
        Public m_bError As Boolean

        Public m_szError As String = ""

    End Class

    ''' <summary>
    ''' m_lBookingRef is the first BookingID in the save reply; m_dRedemptionValue echoes the amount
    ''' sent.
    ''' </summary>
    Public Class cRedeemGiftCardResult
        Public m_bError As Boolean

        Public m_szError As String = ""

        Public m_lBookingRef As Long
        Public m_dRedemptionValue As Decimal = 0

    End Class

    ''' <summary>
    ''' Fails locally on missing credentials or an empty trimmed card number. Otherwise it issues a
    ''' GET with the card number appended to the path and reads the card fields from the JSON reply.
    ''' </summary>
    Public Function CheckGiftCard(szCardNo As String) As cCheckGiftCardResult
        Dim objRes As New cCheckGiftCardResult

        If HasCredentials Then

            szCardNo = Trim(szCardNo)

            If szCardNo.Length > 0 Then

                ' The card number goes into the URL path as typed, after trimming, with no
                ' encoding step in this function.
                Dim objWebRes As EposWebComms.cWebRequest.cWebRequestResult = MakeGetCall("/api/GiftCards/CheckGiftCard/" & szCardNo)

                HandleWebResponse(objWebRes, objRes.m_bError, objRes.m_szError)

                If (Not objRes.m_bError) Then

                    ' Parsing only happens after HandleWebResponse reports success, so m_szData is
                    ' expected to be the card JSON.
                    Dim jsnRes As New EposDatabase.cSimpleJSONRead(objWebRes.m_szData)

                    objRes.m_szCardNumber = jsnRes.GetString("CardNumber")
                    objRes.m_szCardName = jsnRes.GetString("CardName")
                    ' GetDouble's result is converted to Decimal on assignment.
                    objRes.m_dCardAllowance = jsnRes.GetDouble("CardAllowance")

                    ' Treats the reply as valid only if it echoes the requested number, ignoring
                    ' case: "ab12" matches "AB12". On a mismatch, the returned CardNumber text
                    ' becomes the error message. The number is reset to the requested one and the
                    ' allowance to zero.
                    If (Not objRes.m_szCardNumber.ToLower = szCardNo.ToLower()) Then
                        ''error in reply
                        objRes.m_bError = True
                        objRes.m_szError = objRes.m_szCardNumber
                        objRes.m_szCardNumber = szCardNo
                        objRes.m_dCardAllowance = 0
                    End If

                End If

            Else
                objRes.m_bError = True
                objRes.m_szError = "No Card Number"
            End If

        Else
            objRes.m_bError = True
            objRes.m_szError = "No Credentials"
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Sends an empty JSON object to the SaveBooking endpoint with a bearer token. The result
    ''' carries only the error flag and message from HandleWebResponse; lPluNo and the parsed reply
    ''' are not copied into it.
    ''' </summary>
    Public Function PurchaseGiftCard(szCardNo As String, lPluNo As Long) As cPurchaseGiftCardResult
        Dim objRes As New cPurchaseGiftCardResult
        Dim objWebRes As EposWebComms.cWebRequest.cWebRequestResult

        If HasCredentials Then

            szCardNo = Trim(szCardNo)

            If szCardNo.Length > 0 Then

                ''ok, fairly easy as we never create a card number on purchase
                ''if only a simple post 

                Dim szCheckId As String = "{}"

                ''"Bookings/SaveBooking/{check_comment}/{source}/{method_type}/{close_scans}"

                objWebRes = MakePutCall("/api/Bookings/SaveBooking/false/Advance/Cash/false", szCheckId, True)

                ' Because MakePutCall does not stop when the token is missing, an authentication
                ' failure shows up here as the server's status, for example "Unauthorized".
                HandleWebResponse(objWebRes, objRes.m_bError, objRes.m_szError)

                If (Not objRes.m_bError) Then

                    Dim jsnRes As New EposDatabase.cSimpleJSONRead(objWebRes.m_szData)

                    ''actually there may be no numbers given out 
                    ''as in theory this transaction creates the giftcard 
                    ''so we may need to return something to the ECR in TF60
                    ''say "Reference : G123456"


                End If

            Else
                objRes.m_bError = True
                objRes.m_szError = "No Card Number"
            End If

        Else
            objRes.m_bError = True
            objRes.m_szError = "No Credentials"
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Builds a one-element JSON array holding a confirmed booking for lCustomerNo, with a single
    ''' "Gift Card" payment of dValue against szCardNo. It saves it with a PUT and reports success
    ''' only when the reply contains a positive booking ID.
    ''' </summary>
    Public Function RedeemGiftCard(szCardNo As String, lCustomerNo As Long, dValue As Decimal) As cRedeemGiftCardResult
        Dim objRes As New cRedeemGiftCardResult
        Dim objWebRes As EposWebComms.cWebRequest.cWebRequestResult

        ' Captured once, so VisitDate and EndDate carry the same timestamp.
        Dim dtNow As DateTime = Date.Now

        If HasCredentials Then

            szCardNo = Trim(szCardNo)

            If szCardNo.Length > 0 Then

                ''ok, to redeem this, we now need to do a deposit into the 
                ''customers account to offset the cost 
                Dim strTemplate As String = "" ''your basic template here
                ' Carriage returns only separate the fields for readability in the log; JSON
                ' parsers treat them as whitespace.
                Dim cr As String = vbCr

                strTemplate = strTemplate & "[" & cr

                ''start 

                strTemplate = strTemplate & "{" & cr

                ' In these calls, string values pass True as the third argument and numbers pass
                ' False. The last field in each object passes False as the fourth argument, as
                ' with Lastname, EndTime and GiftCardNumber.
                strTemplate = strTemplate & AddJSONField("id", 0, False, True) & cr

                strTemplate = strTemplate & AddJSONStartObject("Customer") & cr
                strTemplate = strTemplate & AddJSONField("ID", lCustomerNo, False, True) & cr
                strTemplate = strTemplate & AddJSONField("Firstname", "Anon", True, True) & cr
                strTemplate = strTemplate & AddJSONField("Lastname", "Anon", True, False) & cr
                strTemplate = strTemplate & AddJSONEndObject(True) & cr

                strTemplate = strTemplate & AddJSONStartArray("Products") & cr
                strTemplate = strTemplate & AddJSONEndArray(True) & cr

                ''docs say this is  class EECustomerModel but other bookings seem 
                ''to want a Resource 
                strTemplate = strTemplate & AddJSONStartObject("Resource") & cr
                strTemplate = strTemplate & AddJSONField("ID", 20, False, True) & cr
                strTemplate = strTemplate & AddJSONField("StartTime", "", True, True) & cr
                strTemplate = strTemplate & AddJSONField("EndTime", "", True, False) & cr
                strTemplate = strTemplate & AddJSONEndObject(True) & cr

                ' Dates use a three-argument form with no fourth flag, and the next field still
                ' follows on the next line.
                strTemplate = strTemplate & AddJSONField("VisitDate", dtNow, True) & cr
                strTemplate = strTemplate & AddJSONField("EndDate", dtNow, True) & cr
                strTemplate = strTemplate & AddJSONField("Source", "ePos", True, True) & cr
                strTemplate = strTemplate & AddJSONField("Category", "ePos Sale", True, True) & cr
                ''other options are "Unconfirmed" and "Enquiry" both of which produce gid values
                strTemplate = strTemplate & AddJSONField("Status", "Confirmed", True, True) & cr
                strTemplate = strTemplate & AddJSONField("Notes", "", True, True) & cr
                strTemplate = strTemplate & AddJSONField("GiftAid", "false", False, True) & cr
                strTemplate = strTemplate & AddJSONField("LeaderName", "", True, True) & cr
                strTemplate = strTemplate & AddJSONField("LeaderTeleNo", "", True, True) & cr
                strTemplate = strTemplate & AddJSONField("BookedBy", "", True, True) & cr
                strTemplate = strTemplate & AddJSONField("ReservationReference", "", True, True) & cr

                ''next part is the payments for this "reservation" so "give him dValue"
                ''ie the reverse of the actual payment they made
                ''so that the full transaction will be sale then refund (in the portal)
                strTemplate = strTemplate & AddJSONStartArray("BookingPayments") & cr

                strTemplate = strTemplate & "{" & cr
                strTemplate = strTemplate & AddJSONField("PaymentMethod", "Gift Card", True, True) & cr
                ' The amount is sent unquoted as a number and is the value later echoed in
                ' m_dRedemptionValue.
                strTemplate = strTemplate & AddJSONField("Amount", dValue, False, True) & cr
                strTemplate = strTemplate & AddJSONField("GiftCardNumber", szCardNo, True, False) & cr
                strTemplate = strTemplate & "}" & cr

                strTemplate = strTemplate & AddJSONEndArray(False) & cr

                strTemplate = strTemplate & "}" & cr

                ''end

                strTemplate = strTemplate & "]"

                ' Uses the same endpoint and path flags as PurchaseGiftCard; only the body
                ' differs.
                objWebRes = MakePutCall("/api/Bookings/SaveBooking/false/Advance/Cash/false", strTemplate, True)

                HandleWebResponse(objWebRes, objRes.m_bError, objRes.m_szError)

                If (Not objRes.m_bError) Then

                    Dim objRead As New EposDatabase.cSimpleJSONRead(objWebRes.m_szData)

                    ' The reply is read as an array, and only its first element is inspected.
                    objRes.m_lBookingRef = objRead.GetLong("[0].BookingID")
                    objRes.m_dRedemptionValue = dValue

                    ' A reply that parses but has no positive BookingID counts as a failure, with
                    ' the first element's SaveStatus text as the message.
                    If (objRes.m_lBookingRef > 0) Then
                        objRes.m_bError = False
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = objRead.GetString("[0].SaveStatus")
                    End If

                End If

            Else
                objRes.m_bError = True
                objRes.m_szError = "No Card Number"
            End If

        Else
            objRes.m_bError = True
            objRes.m_szError = "No Credentials"
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Returns the trimmed value and an empty string for Nothing. The token cache compares against
    ''' this form, so surrounding spaces do not force a refresh.
    ''' </summary>
    Private Property UserName As String
        Get
            If (m_szUserName Is Nothing) Then
                Return String.Empty
            Else
                Return Trim(m_szUserName)
            End If
        End Get
        Set(value As String)
            m_szUserName = value
        End Set
    End Property

    Private Property Password As String
        Get
            If (m_szPassword Is Nothing) Then
                Return String.Empty
            Else
                Return Trim(m_szPassword)
            End If
        End Get
        Set(value As String)
            m_szPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Shared across all instances, so one token serves every cGammaRequests object until it
    ''' expires or the credentials it was issued for change. It is replaced after every GetAuthToken
    ''' call, including failed ones.
    ''' </summary>
    Private Shared m_objAuthTokenResult As cGetAuthTokenResult = Nothing

    Public Class cGetAuthTokenResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szAccessToken As String = ""
        Public m_dtExpiry As DateTime
        Public m_szUserName As String = ""
        Public m_szPassWord As String = ""
    End Class

    ''' <summary>
    ''' Posts a password grant to "token" as form data without a bearer header, trying up to three
    ''' times. A 401 stops the retries at once, since the same credentials would fail again. The
    ''' result is stored in the shared cache as well as returned.
    ''' </summary>
    Public Function GetAuthToken() As cGetAuthTokenResult
        Dim objRes As New cGetAuthTokenResult
        Dim iRetryCount As Integer = 3

        If HasCredentials Then


            '' should be 
            ''grant_type=password&username=[username]&password=[password]

            For iCntr As Integer = 1 To iRetryCount

                ' The user name and password are passed through cUtilities.UrlEncode2 before being
                ' joined with & and =.
                Dim szPostData As String = "grant_type=password&username=" & cUtilities.UrlEncode2(UserName) & "&password=" & cUtilities.UrlEncode2(m_szPassword)

                ' Taken before sending, so the computed expiry falls slightly before the server's.
                ' The token is therefore refreshed early rather than used after it lapses.
                Dim dtStart As DateTime = DateTime.Now

                Dim objWebRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall("token", szPostData, False)

                HandleWebResponse(objWebRes, objRes.m_bError, objRes.m_szError)


                If (Not objRes.m_bError) Then

                    Dim jsnRes As New EposDatabase.cSimpleJSONRead(objWebRes.m_szData)

                    objRes.m_szAccessToken = jsnRes.GetString("access_token")
                    objRes.m_szUserName = UserName
                    objRes.m_szPassWord = Password
                    objRes.m_bError = False
                    objRes.m_szError = ""
                    ' Expiry is the start time plus expires_in seconds: a reply of 3600 makes the
                    ' token expire one hour after the request began.
                    objRes.m_dtExpiry = dtStart.AddSeconds(jsnRes.GetLong("expires_in"))
                    Exit For

                Else

                    ' Tested against the status of this attempt; the loop ends with the error flag
                    ' and message from HandleWebResponse left in place.
                    If objWebRes.m_iStatusCode = System.Net.HttpStatusCode.Unauthorized Then
                        ''if we have wrong u/p then these are wrong so dont try again
                        Exit For

                    Else
                        ' Clears the error on attempts 1 and 2 before the next try. After the
                        ' third failure, its error is what the caller and the cache see.
                        If (iCntr <> iRetryCount) Then
                            objRes.m_bError = False
                            objRes.m_szError = ""
                        End If
                    End If

                End If

            Next
        Else
            objRes.m_bError = True
            objRes.m_szError = "No Credentials"
        End If

        ' Stored even on failure, with an empty token. GetAuthTokenProc treats the empty token as
        ' a reason to try again on the next request.
        m_objAuthTokenResult = objRes

        Return objRes

    End Function

    Public Function MakeURL(ByVal szPart As String) As String
        Dim szRet As String = Me.m_szWebServiceURL

        If (szRet.Length > 0) Then
            If (Not szRet.EndsWith("/")) Then
                szRet = szRet & "/"
            End If
            szRet = szRet & szPart
        End If

        Return szRet

    End Function

    ''' <summary>
    ''' Posts szRequest to the path under the service URL, as JSON when bIncludeToken is set and
    ''' as form data otherwise. When bIncludeToken is set, a bearer token is fetched first.
    ''' </summary>
    Private Function MakePostCall(ByVal szURLPart As String, ByVal szRequest As String, ByVal bIncludeToken As Boolean) As EposWebComms.cWebRequest.cWebRequestResult

        ' Writes the raw field, not the WebServiceTimeout property.
        m_objWebRequests.TimeOutSeconds = m_iTimeOutSeconds

        Dim objOtherHeaders As New EposWebComms.cWebRequest.cHeaderInfo

        If bIncludeToken Then
            Me.GetAuthTokenProc(objOtherHeaders)
        End If

        Dim objWebRes As EposWebComms.cWebRequest.cWebRequestResult

        Dim szURL As String = MakeURL(szURLPart)

        ''requests without a token carry the credentials, replies carry the token
        Dim szLogRequest As String = If(bIncludeToken, szRequest, "(credentials hidden)")

        cLog.Log(m_szAppPath, m_eLogID, "POST: " & szURL & " DATA: " & szLogRequest & " TimeOut: " & m_iTimeOutSeconds)
        ' With a token the body is sent as JSON; without one it is sent as a URL-encoded form,
        ' which is the shape the token request uses.
        objWebRes = m_objWebRequests.DoPostRequest(szURL, objOtherHeaders, szRequest, If(bIncludeToken, "application/json", "application/x-www-form-urlencoded"),
                                                       String.Empty)

        If objWebRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            cLog.Log(m_szAppPath, m_eLogID, "POST ERROR: " & objWebRes.m_szError & " CODE: " & objWebRes.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogID, "POST OK: " & If(bIncludeToken, objWebRes.m_szData, "(token hidden)") & " CODE: " & objWebRes.m_iStatusCode)
        End If

        Return objWebRes

    End Function

    ''' <summary>
    ''' Always attaches the bearer token and sends JSON. It sends the request even if the token
    ''' fetch failed, in which case no Authorization header is present. Request and reply bodies are
    ''' logged in full.
    ''' </summary>
    Private Function MakePutCall(ByVal szURLPart As String, ByVal szRequest As String, ByVal bIncludeToken As Boolean) As EposWebComms.cWebRequest.cWebRequestResult

        m_objWebRequests.TimeOutSeconds = m_iTimeOutSeconds

        Dim objOtherHeaders As New EposWebComms.cWebRequest.cHeaderInfo

        If bIncludeToken Then
            Me.GetAuthTokenProc(objOtherHeaders)
        End If

        Dim objWebRes As EposWebComms.cWebRequest.cWebRequestResult

        Dim szURL As String = MakeURL(szURLPart)

        cLog.Log(m_szAppPath, m_eLogID, "PUT: " & szURL & " DATA: " & szRequest & " TimeOut: " & m_iTimeOutSeconds)

        objWebRes = m_objWebRequests.DoPUTRequest(szURL, objOtherHeaders, szRequest, "application/json",
                                                       String.Empty)

        If objWebRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            cLog.Log(m_szAppPath, m_eLogID, "PUT ERROR: " & objWebRes.m_szError & " CODE: " & objWebRes.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogID, "PUT OK: " & objWebRes.m_szData & " CODE: " & objWebRes.m_iStatusCode)
        End If

        Return objWebRes

    End Function


    ''' <summary>
    ''' Decides whether the cached token can be reused, refreshes it if not, and then adds an
    ''' Authorization header when a token exists. After this runs the shared cache is never Nothing,
    ''' because GetAuthToken always stores a result.
    ''' </summary>
    Private Sub GetAuthTokenProc(ByRef objHeaders As EposWebComms.cWebRequest.cHeaderInfo)

        Dim bGetNewToken As Boolean

        ''if needed get an auth token 
        ''if we already have a token and it has expired 
        ''fetch a new one

        If (m_objAuthTokenResult Is Nothing) Then
            bGetNewToken = True
        Else
            If (m_objAuthTokenResult.m_szAccessToken.Length = 0) Then
                ''we ALWAYS need a token 
                ''if we dont have one then fetch one 
                bGetNewToken = True
            End If

            ' A token issued for different trimmed credentials is discarded, so changing the user
            ' name or password takes effect on the next call.
            If (Not (m_objAuthTokenResult.m_szUserName = UserName)) Then bGetNewToken = True
            If (Not (m_objAuthTokenResult.m_szPassWord = Password)) Then bGetNewToken = True

            ' Compares local time against the expiry computed in GetAuthToken; reaching the expiry
            ' exactly also triggers a refresh.
            If (Date.Now >= m_objAuthTokenResult.m_dtExpiry) Then
                bGetNewToken = True
            End If
        End If

        If bGetNewToken Then
            Me.GetAuthToken()
        End If

        ' If the refresh failed the token is empty and no header is added. The caller decides what
        ' to do; only MakeGetCall checks.
        If Not objHeaders Is Nothing Then
            If (m_objAuthTokenResult.m_szAccessToken.Length > 0) Then
                ''add on the headers here 
                objHeaders.AddHeader("Authorization", "Bearer " & m_objAuthTokenResult.m_szAccessToken)
            End If
        End If

        ''done
    End Sub


    ''' <summary>
    ''' Unlike the POST and PUT helpers, it refuses to send without a token. It returns a locally
    ''' built error result whose message is the token failure text, so CheckGiftCard reports that
    ''' text through HandleWebResponse.
    ''' </summary>
    Private Function MakeGetCall(ByVal szURLPart As String) As EposWebComms.cWebRequest.cWebRequestResult

        m_objWebRequests.TimeOutSeconds = m_iTimeOutSeconds

        Dim objOtherHeaders As New EposWebComms.cWebRequest.cHeaderInfo

        Me.GetAuthTokenProc(objOtherHeaders)

        ' Reached only after GetAuthTokenProc has run, so the shared cache is set here.
        If (m_objAuthTokenResult.m_szAccessToken.Length = 0) Then

            ' This result has an error code but an empty body. HandleWebResponse therefore takes
            ' its no-data branch and uses the token error text, or "No Data Receieved" if that is
            ' empty.
            Dim objWebRes As New EposWebComms.cWebRequest.cWebRequestResult

            objWebRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objWebRes.m_szError = m_objAuthTokenResult.m_szError

            Return objWebRes

        Else

            Dim objWebRes As EposWebComms.cWebRequest.cWebRequestResult

            Dim szURL As String = MakeURL(szURLPart)

            cLog.Log(m_szAppPath, m_eLogID, "GET: " & szURL & " TimeOut: " & m_iTimeOutSeconds)

            ' Asks for a JSON reply and accepts any type in the Accept header; the body is logged
            ' in full on success.
            objWebRes = m_objWebRequests.DoGETRequest(szURL, objOtherHeaders, "application/json",
                                                   "*/*")

            If objWebRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                cLog.Log(m_szAppPath, m_eLogID, "GET ERROR: " & objWebRes.m_szError & " CODE: " & objWebRes.m_iStatusCode)
            Else
                cLog.Log(m_szAppPath, m_eLogID, "GET OK: " & objWebRes.m_szData & " CODE: " & objWebRes.m_iStatusCode)
            End If

            Return objWebRes

        End If

    End Function

End Class
