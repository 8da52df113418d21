' Looks up room balances and guests, posts charges and records settlements against a room. It uses
' either a SOAP proxy or a REST API with bearer tokens, and the constructor picks one for good
' depending on whether the URL ends in ".asmx". Each public operation checks that mode first. On
' the REST path it builds the address with MakeURL, sends through DoGETRequest or DoPostRequest
' (which get a token from GetToken2) and maps the JSON reply, or a decoded error text, into the
' result object. On the SOAP path it configures the proxy lazily in SetupService and then calls
' it. Tokens are cached in one shared field for all instances, and Dispose releases the SOAP
' proxy.
Option Explicit On

Imports SoapApis
Imports EposDatabase
Imports EposComms
Imports SoapApis.SoapApis
Imports Newtonsoft.Json.Linq
Imports SoapApis.TelvoLio

Public Class cTelvoLioRooms
    Inherits cSoapServiceBase
    Implements IDisposable

    Public Enum RoomBillingErrorCode
        NoError = 0
        InvalidRoom = 1
        PostingNotAllowed = 2
        Failed = 3
    End Enum

    ''' <summary>
    ''' Result of a token request. User name, password and URL are copied in only when the server
    ''' returned a body, and together with m_dtExpireDate they form the cache key that GetToken2
    ''' checks before reusing a token.
    ''' </summary>
    Public Class cTokenResult
        Public m_szUserName As String = ""
        Public m_szPassWord As String = ""
        Public m_szUrl As String = ""
        Public m_dtExpireDate As Date
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szToken As String = ""
    End Class

    ''' <summary>
    ''' Shared across every instance, so a token fetched by one object is reused by any other with
    ''' the same user name, password and token URL. Only a successful fetch replaces it; failed
    ''' fetches leave the previous entry in place.
    ''' </summary>
    Private Shared m_objCacheTokenResult As cTokenResult = Nothing

    ''' <summary>
    ''' Created on first use by SetupService and released by CloseService; it stays Nothing on the
    ''' REST path, which never calls SetupService.
    ''' </summary>
    Private m_objService As cTelvoLioSoapRequests = Nothing
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_bdisposedValue As Boolean = False ' To detect redundant calls

    Private m_szPassword As String = ""
    Private m_szUserName As String = ""

    ''' <summary>
    ''' Carries every REST call and the token request itself; it is built in the constructor before
    ''' GetToken2 is first called.
    ''' </summary>
    Private m_objWebRequests As EposWebComms.cWebRequest
    ''' <summary>
    ''' Set once in the constructor and read by each public operation to choose between the REST
    ''' branch and the SOAP branch.
    ''' </summary>
    Private m_bRestApi As Boolean = False

    Public Sub New(objThisEcr As EposDatabase.cECRRec, szAppPath As String, szURL As String, iRoomsWebServiceTimeout As Integer,
                   szCompanyCode As String, szLocation As String, szUserName As String, szPassword As String, objProxy As cProxy.cGetProxyResult)
        MyBase.New()

        m_eLogId = cLog.eLogType.RM
        m_objThisEcr = objThisEcr

        AppPath = szAppPath
        URL = szURL
        WebServiceTimeout = iRoomsWebServiceTimeout

        m_objProxy = objProxy
        ' A supplied proxy result overrides the global option flags for keep-alive and chunking;
        ' both values are later copied onto the SOAP proxy in SetupService.
        If (objProxy IsNot Nothing) Then
            KeepAliveService = Not objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableKeepAliveWebservices)
            SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendDataInChunksOnWebservices)
        End If


        ' Must exist before the GetToken2 call at the end of the constructor, since the token
        ' request is sent through this object.
        m_objWebRequests = New EposWebComms.cWebRequest(szAppPath, m_szVersionString)
        m_objWebRequests.Location = szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = szCompanyCode
        m_objWebRequests.TimeOutSeconds = iRoomsWebServiceTimeout

        m_szUserName = szUserName
        m_szPassword = szPassword

        If URL.ToLower.EndsWith(".asmx") = False Then
            m_bRestApi = True
            GetToken2()
        End If

    End Sub

    ''' <summary>
    ''' Creates the proxy only when none exists, but reapplies URL, timeout, proxy, keep-alive and
    ''' chunking on every call, so changes to those base properties take effect on the next request.
    ''' A False m_bResult comes with LastException set and m_szError holding the translated heading
    ''' plus that message.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty

        ClearExceptions()

        If (m_objService Is Nothing) Then
            Try
                m_objService = New cTelvoLioSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If

        If (m_objService IsNot Nothing) Then

            ' A URL of five characters or fewer is treated as not configured, and the proxy is
            ' left unconfigured.
            If (URL.Length > 5) Then
                Try
                    m_objService.Url = URL
                Catch ex As Exception
                    LastException = ex.Message
                    objResult.m_bResult = False
                End Try

                If objResult.m_bResult Then
                    ' WebServiceTimeout is in seconds while the proxy timeout is in milliseconds,
                    ' e.g. 30 becomes 30000.
                    m_objService.Timeout = WebServiceTimeout * 1000
                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If
            Else
                LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If

        If (objResult.m_bResult = False) Then
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' On the REST path it calls the same getroominfo endpoint as GetRoomInfo and additionally
    ''' reads the transactions array. The result is never Nothing: errorCode is Failed on a
    ''' transport error or an empty body. On the SOAP path it returns whatever the proxy returns, or
    ''' Nothing if setup fails or the call throws.
    ''' </summary>
    Public Function GetRoomAccounts(iRoomNo As Integer, iSiteID As Integer) As TelvoLio.RoomAccount
        Dim objRoomAccount As TelvoLio.RoomAccount = Nothing

        If m_bRestApi Then

            objRoomAccount = New TelvoLio.RoomAccount

            Dim szURL As String = MakeURL("api/v2/roombilling/getroominfo/" & iSiteID & "/" & iRoomNo)
            Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = DoGETRequest(szURL)

            If (objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                If (objResult.m_szData.Length > 0) Then
                    Dim objCard As cSimpleJSONRead = New cSimpleJSONRead(objResult.m_szData)

                    objRoomAccount.errorCode = objCard.GetInteger("errorcode")
                    objRoomAccount.errorDescription = objCard.GetString("errorDescription")

                    ' Balance, guest name and transactions are read only when the service reports
                    ' AllOK; otherwise just the code and description are kept.
                    If objRoomAccount.errorCode = TelvoLio.ErrorCode.AllOK Then
                        objRoomAccount.balance = objCard.GetDouble("balance")
                        objRoomAccount.guestName = objCard.GetString("guestName")

                        Dim objTransactions = objCard.GetArray("transactions")
                        If objTransactions IsNot Nothing Then
                            Dim iIndex As Integer = 0

                            ' The array grows by one slot per element, so three transactions end
                            ' up at indices 0 to 2; a missing array leaves transactions as the new
                            ' RoomAccount set it.
                            For Each szTransaction As String In objTransactions
                                ReDim Preserve objRoomAccount.transactions(iIndex)
                                objRoomAccount.transactions(iIndex) = szTransaction
                                iIndex += 1
                            Next
                        End If
                    End If
                Else
                    objRoomAccount.errorCode = TelvoLio.ErrorCode.Failed
                    objRoomAccount.errorDescription = cUsrTxt.Txt("No Response")
                End If
            Else
                objRoomAccount.errorCode = TelvoLio.ErrorCode.Failed
                ' m_szError holds either the server's error body or the token error text from
                ' DoGETRequest, and DecodeError reduces both to one message.
                objRoomAccount.errorDescription = DecodeError(objResult.m_szError)
            End If

            Return objRoomAccount

        End If

        If (SetupService().m_bResult) Then
            Try
                objRoomAccount = m_objService.GetRoomAccounts(iRoomNo, iSiteID)
            Catch ex As Exception
                HandleException(ex, 6856)
            End Try
        End If

        Return objRoomAccount
    End Function

    ''' <summary>
    ''' Gets a token, cached or fresh, before every request and sends it as a Bearer header. If no
    ''' token can be had it returns a built eError result carrying the token error, so callers
    ''' handle both failures through the same error-code check.
    ''' </summary>
    Private Function DoGETRequest(szURL As String) As EposWebComms.cWebRequest.cWebRequestResult
        Dim objToken As cTokenResult = GetToken2()
        If Not objToken.m_bError Then
            Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo
            objHeaders.AddHeader("Authorization", "Bearer " & objToken.m_szToken)
            Return m_objWebRequests.DoGETRequest(szURL, objHeaders, "", "application/json")
        End If

        Dim objResult As New EposWebComms.cWebRequest.cWebRequestResult
        objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
        objResult.m_szError = objToken.m_szError
        Return objResult
    End Function

    ''' <summary>
    ''' Same token handling as DoGETRequest, with JSON sent as both the content type and the
    ''' accepted type.
    ''' </summary>
    Private Function DoPostRequest(szURL As String, szDataToPost As String) As EposWebComms.cWebRequest.cWebRequestResult
        Dim objToken As cTokenResult = GetToken2()
        If Not objToken.m_bError Then

            Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo
            objHeaders.AddHeader("Authorization", "Bearer " & objToken.m_szToken)
            Return m_objWebRequests.DoPostRequest(szURL, objHeaders, szDataToPost, "application/json", "application/json")
        End If

        Dim objResult As New EposWebComms.cWebRequest.cWebRequestResult
        objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
        objResult.m_szError = objToken.m_szError
        Return objResult
    End Function

    ''' <summary>
    ''' Same REST and SOAP split as GetRoomAccounts. On the REST path it returns a non-Nothing
    ''' RoomInfo whose balance and guestName are filled only on AllOK; on the SOAP path it may
    ''' return Nothing.
    ''' </summary>
    Public Function GetRoomInfo(iRoomNo As Integer, iSiteID As Integer) As TelvoLio.RoomInfo
        Dim objRoomInfo As TelvoLio.RoomInfo = Nothing

        If m_bRestApi Then

            objRoomInfo = New TelvoLio.RoomInfo

            Dim szURL As String = MakeURL("api/v2/roombilling/getroominfo/" & iSiteID & "/" & iRoomNo)
            Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = DoGETRequest(szURL)

            If (objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                If (objResult.m_szData.Length > 0) Then
                    Dim objCard As cSimpleJSONRead = New cSimpleJSONRead(objResult.m_szData)

                    objRoomInfo.errorCode = objCard.GetInteger("errorcode")
                    objRoomInfo.errorDescription = objCard.GetString("errorDescription")

                    If objRoomInfo.errorCode = TelvoLio.ErrorCode.AllOK Then
                        objRoomInfo.balance = objCard.GetDouble("balance")
                        objRoomInfo.guestName = objCard.GetString("guestName")
                    End If
                Else
                    objRoomInfo.errorCode = TelvoLio.ErrorCode.Failed
                    objRoomInfo.errorDescription = cUsrTxt.Txt("No Response")
                End If
            Else
                objRoomInfo.errorCode = TelvoLio.ErrorCode.Failed
                objRoomInfo.errorDescription = DecodeError(objResult.m_szError)
            End If

            Return objRoomInfo

        End If

        If (SetupService().m_bResult) Then
            Try
                objRoomInfo = m_objService.GetRoomInfo(iRoomNo, iSiteID)
            Catch ex As Exception
                HandleException(ex, 6872)
            End Try
        End If

        Return objRoomInfo
    End Function

    ''' <summary>
    ''' Unlike the lookups it never returns Nothing. After a SOAP setup failure or exception it
    ''' substitutes a RoomInfo with errorCode 3 and LastException as the description. The REST reply
    ''' is read only for its code and description.
    ''' </summary>
    Public Function PostToRoom(iRoomNo As Integer, iSiteID As Integer, szDescription As String, dValue As Double) As TelvoLio.RoomInfo
        Dim objRoomInfo As TelvoLio.RoomInfo = Nothing

        If m_bRestApi Then
            objRoomInfo = New TelvoLio.RoomInfo

            Dim szURL As String = MakeURL("/api/v2/roombilling/PostToRoom")
            Dim szDataToPost As String = ""

            ' The JSON body is built by hand. The third AddJSONField argument is True only for the
            ' text field description, and the fourth is False only for value, the last field; new
            ' fields should follow the same pattern and keep value last.
            szDataToPost &= "{"
            szDataToPost &= cUtilities.AddJSONField("roomNumber", iRoomNo, False, True)
            szDataToPost &= cUtilities.AddJSONField("siteId", iSiteID, False, True)
            szDataToPost &= cUtilities.AddJSONField("description", szDescription, True, True)
            szDataToPost &= cUtilities.AddJSONField("value", dValue, False, False)
            szDataToPost &= "}"

            Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = DoPostRequest(szURL, szDataToPost)

            If (objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                If (objResult.m_szData.Length > 0) Then
                    Dim objCard As cSimpleJSONRead = New cSimpleJSONRead(objResult.m_szData)

                    objRoomInfo.errorCode = objCard.GetInteger("errorcode")
                    objRoomInfo.errorDescription = objCard.GetString("errorDescription")
                Else
                    objRoomInfo.errorCode = TelvoLio.ErrorCode.Failed
                    objRoomInfo.errorDescription = cUsrTxt.Txt("No Response")
                End If
            Else
                objRoomInfo.errorCode = TelvoLio.ErrorCode.Failed
                objRoomInfo.errorDescription = DecodeError(objResult.m_szError)
            End If

            Return objRoomInfo

        End If

        If (SetupService().m_bResult) Then
            Try
                objRoomInfo = m_objService.PostToRoom(iRoomNo, iSiteID, szDescription, dValue)
            Catch ex As Exception
                HandleException(ex, 6888)
            End Try
        End If

        ' Covers both SetupService failing (no call made) and the proxy throwing or returning
        ' Nothing.
        If (objRoomInfo Is Nothing) Then
            objRoomInfo = New TelvoLio.RoomInfo
            objRoomInfo.errorCode = 3
            objRoomInfo.errorDescription = LastException
        End If

        Return objRoomInfo
    End Function

    Public Function MakeURL(szPart As String) As String
        Dim szURL As String = URL
        If szURL.Length > 0 Then
            If szURL.EndsWith("/") = False Then
                szURL &= "/"
            End If
            szURL &= szPart
        End If

        Return szURL
    End Function

    ''' <summary>
    ''' Returns the shared cached result while user name, password and token URL all match and
    ''' Date.Now is before its expiry. Otherwise it posts an OAuth password-grant form to the token
    ''' URL and reads access_token from the JSON reply. Failures come back as a new object with
    ''' m_bError True and a translated or decoded message.
    ''' </summary>
    Public Function GetToken2() As cTokenResult
        Dim objResult As New cTokenResult
        Dim szDataToPost As String = String.Empty
        Dim szURL As String = MakeURL("token")

        If m_objCacheTokenResult IsNot Nothing AndAlso
                m_objCacheTokenResult.m_szUserName = m_szUserName AndAlso
                m_objCacheTokenResult.m_szPassWord = m_szPassword AndAlso
                m_objCacheTokenResult.m_szUrl = szURL AndAlso
                Date.Now < m_objCacheTokenResult.m_dtExpireDate Then

            Return m_objCacheTokenResult

        End If

        objResult.m_szError = String.Empty
        objResult.m_szToken = String.Empty

        ' Both credentials are URL-encoded so characters such as & or = in a password cannot split
        ' the form fields.
        szDataToPost = "grant_type=password&username=" & cUtilities.UrlEncode2(m_szUserName) &
                            "&password=" & cUtilities.UrlEncode2(m_szPassword)

        ' No Authorization header is sent, since this request is the one that obtains the token.
        Dim objGetResult As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(szURL,
                                                                                              Nothing, szDataToPost,
                                                                                              "application/x-www-form-urlencoded", String.Empty)

        If (objGetResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
            If (objGetResult.m_szData.Length > 0) Then
                objResult.m_szUserName = m_szUserName
                objResult.m_szPassWord = m_szPassword
                objResult.m_szUrl = szURL
                'Decode the json
                Dim objJson As New cSimpleJSONRead(objGetResult.m_szData)
                Dim objToken = objJson.GetValue("access_token")
                If objToken IsNot Nothing Then
                    objResult.m_szToken = objToken.StringValue
                End If

                ' A 200 reply without access_token, or with an empty one, counts as an error and
                ' is not cached.
                If (objResult.m_szToken.Length = 0) Then
                    objResult.m_bError = True
                    objResult.m_szError = cUsrTxt.Txt("No Token")
                Else
                    ' The lifetime is fixed locally at two hours from receipt, e.g. a token
                    ' fetched at 09:00 is reused until 11:00; no expiry field in the reply is
                    ' read.
                    objResult.m_dtExpireDate = Date.Now.AddHours(2)
                End If

                If Not objResult.m_bError Then
                    m_objCacheTokenResult = objResult
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = cUsrTxt.Txt("No Response")
            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = DecodeError(objGetResult.m_szError)
        End If

        Return objResult
    End Function


    ''' <summary>
    ''' Extracts a readable message from an error body that may be JSON or an HTML page. It tries
    ''' JSON errors.message, then JSON error, then an h1 with the exception-message class, then any
    ''' h1, then the title. The classed h1 is checked before the plain h1 so the more specific text
    ''' wins. If none match it returns the input unchanged.
    ''' </summary>
    Private Function DecodeError(szJSON As String) As String
        Dim objJson As New cSimpleJSONRead(szJSON)
        Dim szLastError As String = String.Empty
        Dim szTitle As String = String.Empty
        Dim objField = objJson.GetValue("errors.message")

        If objField IsNot Nothing Then
            szLastError = objField.StringValue
        End If

        If szLastError.Length = 0 Then
            objField = objJson.GetValue("error")

            If objField IsNot Nothing Then
                szLastError = objField.StringValue
            End If
        End If

        If szLastError.Length = 0 Then
            Dim szTagValue As String = cUtilities.GetXMLValue(szJSON, "h1 class=""break-long-words exception-message""")
            If (szTagValue.Length > 0) Then
                szLastError = szTagValue
            End If
        End If

        If szLastError.Length = 0 Then
            Dim szTagValue As String = cUtilities.GetXMLValue(szJSON, "h1")
            If (szTagValue.Length > 0) Then
                szLastError = szTagValue
            End If
        End If

        If szLastError.Length = 0 Then
            Dim szTagValue As String = cUtilities.GetXMLValue(szJSON, "title")
            If (szTagValue.Length > 0) Then
                szLastError = szTagValue
            End If
        End If

        If szLastError.Length = 0 Then szLastError = szJSON

        Return szLastError

    End Function

    ''' <summary>
    ''' The REST path sends room, site, media number, description and value. The SOAP call passes
    ''' value and media number in that order and no description. Like PostToRoom it never returns
    ''' Nothing, falling back to errorCode 3 with LastException.
    ''' </summary>
    Public Function AddRoomSettleMent(iRoomNo As Integer, iSiteID As Integer, lMediaNo As Long, dValue As Double, szDescription As String) As TelvoLio.RoomInfo
        Dim objRoomInfo As TelvoLio.RoomInfo = Nothing

        If m_bRestApi Then
            objRoomInfo = New TelvoLio.RoomInfo

            Dim szURL As String = MakeURL("/api/v2/roombilling/RoomSettlement")
            Dim szDataToPost As String = ""

            szDataToPost &= "{"
            szDataToPost &= cUtilities.AddJSONField("roomNumber", iRoomNo, False, True)
            szDataToPost &= cUtilities.AddJSONField("siteId", iSiteID, False, True)
            szDataToPost &= cUtilities.AddJSONField("mediaNumber", lMediaNo, False, True)
            szDataToPost &= cUtilities.AddJSONField("description", szDescription, True, True)
            szDataToPost &= cUtilities.AddJSONField("value", dValue, False, False)
            szDataToPost &= "}"

            Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = DoPostRequest(szURL, szDataToPost)

            If (objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                If (objResult.m_szData.Length > 0) Then
                    Dim objCard As cSimpleJSONRead = New cSimpleJSONRead(objResult.m_szData)

                    objRoomInfo.errorCode = objCard.GetInteger("errorcode")
                    objRoomInfo.errorDescription = objCard.GetString("errorDescription")
                Else
                    objRoomInfo.errorCode = TelvoLio.ErrorCode.Failed
                    objRoomInfo.errorDescription = cUsrTxt.Txt("No Response")
                End If
            Else
                objRoomInfo.errorCode = TelvoLio.ErrorCode.Failed
                objRoomInfo.errorDescription = DecodeError(objResult.m_szError)
            End If


            Return objRoomInfo
        End If

        If (SetupService().m_bResult) Then
            Try
                objRoomInfo = m_objService.RoomSettlement(iRoomNo, iSiteID, dValue, lMediaNo)
            Catch ex As Exception
                HandleException(ex, 6909)
            End Try
        End If

        If (objRoomInfo Is Nothing) Then
            objRoomInfo = New TelvoLio.RoomInfo
            objRoomInfo.errorCode = 3
            objRoomInfo.errorDescription = LastException
        End If

        Return objRoomInfo
    End Function

    ''' <summary>
    ''' Clearing the field after disposing means a later SetupService would build a fresh proxy
    ''' rather than reuse a disposed one.
    ''' </summary>
    Private Sub CloseService()
        If (m_objService IsNot Nothing) Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls close the proxy only once. The disposing argument
        ' is not consulted, so cleanup is the same on either path.
        If Not Me.m_bdisposedValue Then
            CloseService()
        End If
        Me.m_bdisposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


End Class
