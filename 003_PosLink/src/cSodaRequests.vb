' Talks to a voucher service's REST API for the till, to check, redeem, credit and reverse
' vouchers by code over HTTP with a bearer token. Each public voucher method normalises the code
' with MakeVoucherCode, builds its address with MakeURL, gets a token from GetToken and sends one
' request through the cWebRequest set up in the constructor. The token is cached in a Shared
' field, so every instance reuses it until it expires or the auth URL, credentials or environment
' change. Any failed request goes through DecodeErrorResponse, which fills the result's error flag
' and text and backdates the cached token on a 401. Callers get small nested result classes with
' public fields rather than exceptions.
Imports System.Text
Imports EposWebComms
Imports EposDatabase

Public Class cSodaRequests
    Implements IDisposable

    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szAppPath As String
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szCompanyCode As String
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
    Private m_bKeepAliveService As Boolean
    Private m_bSendChunked As Boolean
    Private m_szVersionString As String = String.Empty
    Private m_eLogID As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.SodaVouchers
    ''' <summary>
    ''' Shared by every instance in the process. GetToken reads and replaces it, ResetToken
    ''' backdates its expiry, and a failed token request sets it to Nothing, so a stale or broken
    ''' token is never handed out twice.
    ''' </summary>
    Private Shared m_objCurrentToken As cSodaRequests.cGetTokenResult = Nothing

    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    ''' <summary>
    ''' Chooses the base and auth addresses and the client credentials that GetToken sends. A value
    ''' outside the three handled cases gives empty URLs.
    ''' </summary>
    Private m_eEnviroment As EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' An environment matching none of the cases returns an empty string. MakeURL passes that
    ''' through unchanged, so requests then go to an empty address.
    ''' </summary>
    Public ReadOnly Property BaseURL As String
        Get
            Select Case Me.m_eEnviroment
                Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.Playpen
                    Return "https://api-soda-playpen.designmynight.com/integrations"
                Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.Live
                    Return "https://api-soda.designmynight.com/integrations"
                Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.QA
                    Return "https://api-qa-soda.designmynight.com/integrations"
            End Select
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property AuthURL As String
        Get
            Select Case Me.m_eEnviroment
                Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.Playpen
                    Return "https://api-auth-playpen.designmynight.com/oauth/token"
                Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.Live
                    Return "https://api-auth.designmynight.com/oauth/token"
                Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.QA
                    Return "https://api-auth-qa.designmynight.com/oauth/token"
            End Select
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Adds a slash only when the base lacks one. For example, a base ending "/integrations" with
    ''' "voucher-code/ABC" gives ".../integrations/voucher-code/ABC". An empty base returns empty
    ''' without appending anything.
    ''' </summary>
    Public Function MakeURL(szBit As String) As String

        Dim szURL As String = Me.BaseURL

        If szURL.Length > 0 Then
            If Not szURL.EndsWith("/") Then
                szURL &= "/"
            End If
            szURL &= szBit
        End If
        Return szURL
    End Function

    ''' <summary>
    ''' Sets the cached expiry ten minutes in the past rather than dropping the object, so the next
    ''' GetToken fails its Date.Now &lt; m_dtExpires test and requests a fresh token. Does nothing
    ''' when no token is cached.
    ''' </summary>
    Public Sub ResetToken()
        If cSodaRequests.m_objCurrentToken IsNot Nothing Then
            cSodaRequests.m_objCurrentToken.m_dtExpires = Date.Now.AddMinutes(-10)
        End If
    End Sub

    ''' <summary>
    ''' Returns the cached token when it is still usable; otherwise it posts a password-grant JSON
    ''' body to AuthURL. On success it builds the Authorization header that every voucher call
    ''' sends, and on failure it clears the cache and returns an error result. Callers must check
    ''' m_bError before using m_objHeaders, because a failed result carries no headers.
    ''' </summary>
    Public Function GetToken() As cGetTokenResult

        ' All five conditions must hold. A credential or environment change on any instance
        ' therefore forces a new token, even though the cache is shared.
        If cSodaRequests.m_objCurrentToken IsNot Nothing _
        AndAlso Date.Now < m_objCurrentToken.m_dtExpires _
        AndAlso m_objCurrentToken.m_szURL = Me.AuthURL _
        AndAlso m_objCurrentToken.m_szUserName = Me.m_szUserName _
        AndAlso m_objCurrentToken.m_szPassWord = Me.m_szPassword _
        AndAlso m_objCurrentToken.m_eEnviroment = Me.m_eEnviroment _
        Then
            Return cSodaRequests.m_objCurrentToken            'Use cached token
        End If

        'Get new token
        Dim objRes As New cGetTokenResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False

        Dim objReq As EposWebComms.cWebRequest.cWebRequestResult

        Dim szURL As String = Me.AuthURL
        Dim szJSON As String = String.Empty
        Dim szClientID As String = String.Empty
        Dim szClientSecret As String = String.Empty

        Select Case Me.m_eEnviroment
            Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.Playpen
                szClientID = "YOUR_PLAYPEN_CLIENT_ID"
                szClientSecret = "YOUR_PLAYPEN_CLIENT_SECRET"
            Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.Live
                szClientID = "YOUR_LIVE_CLIENT_ID"
                szClientSecret = "YOUR_LIVE_CLIENT_SECRET"
            Case EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment.QA
                szClientID = "YOUR_QA_CLIENT_ID"
                szClientSecret = "YOUR_QA_CLIENT_SECRET"
        End Select

        szJSON &= "{"
        szJSON &= EposDatabase.cUtilities.AddJSONField("grant_type", "password", True, True)
        szJSON &= EposDatabase.cUtilities.AddJSONField("client_id", szClientID, True, True)
        szJSON &= EposDatabase.cUtilities.AddJSONField("client_secret", szClientSecret, True, True)
        szJSON &= EposDatabase.cUtilities.AddJSONField("username", Me.m_szUserName, True, True)
        szJSON &= EposDatabase.cUtilities.AddJSONField("password", Me.m_szPassword, True, True)
        szJSON &= EposDatabase.cUtilities.AddJSONField("scope", "soda/redemptions", True, False)
        szJSON &= "}"

        ' Captured before the request, so the expiry counts from send time and falls slightly
        ' before the server's. For example, sent at 10:00:00 with expires_in 3600, it expires at
        ' 11:00:00.
        Dim dtSent As Date = Date.Now

        EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "URL: " & szURL & " POST ID " & Me.m_szUserName)

        objReq = Me.m_objWebRequests.DoPostRequest(szURL, Nothing, szJSON, "application/json", "application/json")

        ' Only a transport-level success reaches here. A response missing access_token or
        ' expires_in is still cached, with whatever the JSON reader returns for those keys.
        If objReq.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "RESPONSE OK-> " & CType(objReq.m_iStatusCode, Integer))
            Dim szAnswer As String = objReq.m_szData

            Dim objDecode As New EposDatabase.cSimpleJSONRead(szAnswer)

            objRes.m_szToken = objDecode.GetString("access_token")

            objRes.m_iExpiresIn = objDecode.GetInteger("expires_in")
            objRes.m_dtIssued = dtSent
            objRes.m_dtExpires = dtSent.AddSeconds(objRes.m_iExpiresIn)

            objRes.m_szUserName = Me.m_szUserName
            objRes.m_szPassWord = Me.m_szPassword
            objRes.m_szURL = Me.AuthURL
            objRes.m_eEnviroment = Me.m_eEnviroment

            If objRes.m_objHeaders Is Nothing Then
                objRes.m_objHeaders = New cWebRequest.cHeaderInfo
            Else
                objRes.m_objHeaders.ClearHeaders()
            End If
            ' The header holds "Bearer " plus the token. CheckVoucher, ReverseVoucher, UseVoucher
            ' and CreditVoucher pass this header object unchanged on their requests.
            objRes.m_objHeaders.AddHeader("Authorization", "Bearer " & objRes.m_szToken)

            Dim iCompare As Integer = DateTime.Compare(objRes.m_dtExpires, Date.Now)

            ' Publishes the new token to every instance. Later calls return this same object until
            ' it expires or is reset.
            cSodaRequests.m_objCurrentToken = objRes
        Else
            EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "RESPONSE ERROR-> " & objReq.m_szError & " Stat: " & CStr(CInt(objReq.m_iStatusCode)) & " Sec: " & CStr(objReq.m_dSeconds))

            ' Clears the cache so a later call retries authentication instead of reusing a token
            ' that may no longer be valid.
            cSodaRequests.m_objCurrentToken = Nothing

            objRes.m_bError = True
            objRes.m_szUserName = String.Empty
            objRes.m_szPassWord = String.Empty

            ' Passes an empty voucher code, so a 404 from the auth endpoint reports "Error (404)
            ' Not Found" rather than naming a voucher.
            Me.DecodeErrorResponse(objReq, objRes.m_bError, objRes.m_szError, "")
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Strips a leading "VR-" prefix in any letter case before the code is used in a URL. For
    ''' example, "vr-12345" passes the upper-case test and Mid from position 4 gives "12345"; a code
    ''' without the prefix is returned as is.
    ''' </summary>
    Private Function MakeVoucherCode(szVoucherCode As String) As String
        EposDatabase.cUtilities.FixField(szVoucherCode)
        Dim szCode As String = szVoucherCode
        If szCode.ToUpper().StartsWith("VR-") Then
            szCode = Mid(szCode, 4)
        End If
        Return szCode
    End Function

    ''' <summary>
    ''' Issues a GET for the voucher and copies its fields into the result. When bValidate is set,
    ''' it also turns an unusable voucher into an error, so callers can rely on m_bError alone to
    ''' decide whether to accept it.
    ''' </summary>
    Public Function CheckVoucher(szVoucherCode As String, bValidate As Boolean) As cCheckVouchersResult

        Dim objRes As New cCheckVouchersResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False

        szVoucherCode = Me.MakeVoucherCode(szVoucherCode)

        Dim objReq As EposWebComms.cWebRequest.cWebRequestResult

        ' The URL is built before the token is fetched. A token failure therefore still returns
        ' through the token branch below, and no request is sent.
        Dim szURL As String = Me.MakeURL("voucher-code/" & szVoucherCode)
        Dim objToken As cGetTokenResult = GetToken()

        If Not objToken.m_bError Then

            EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "URL: " & szURL & " GET")

            objReq = Me.m_objWebRequests.DoGETRequest(szURL, objToken.m_objHeaders, "application/json", "application/json")

            If objReq.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "RESPONSE OK-> " & CType(objReq.m_iStatusCode, Integer) & " Data: " & objReq.m_szData)
                Dim szAnswer As String = objReq.m_szData

                Dim objDecode As New EposDatabase.cSimpleJSONRead(szAnswer)

                objRes.m_bIsRedeemable = objDecode.GetBool("payload.voucher.is_redeemable")
                objRes.m_dtValidFrom = objDecode.GetDate("payload.voucher.valid_from")
                objRes.m_dtValidTo = objDecode.GetDate("payload.voucher.valid_until")
                objRes.m_szVoucherName = objDecode.GetString("payload.voucher.title")
                ' The JSON reader gives a Double, and CDec converts it to Decimal for money
                ' arithmetic such as ValueUsed.
                objRes.m_dBalance = CDec(objDecode.GetDouble("payload.voucher.value"))
                objRes.m_dIssuedValue = CDec(objDecode.GetDouble("payload.voucher.initial_value"))
                objRes.m_szNotRedeemableReason = objDecode.GetString("payload.voucher.not_redeemable_reason")
                objRes.m_bIsMonetary = objDecode.GetBool("payload.voucher.is_monetary")

                ' Checks run in a fixed order: dates first, then redeemability, then monetary
                ' type. Only the first failure is reported. For example, an expired non-redeemable
                ' voucher reports the date range, not the service's reason.
                If bValidate Then
                    If objRes.DatesValid(Date.Now) Then
                        If objRes.m_bIsRedeemable Then
                            If Not objRes.m_bIsMonetary Then
                                objRes.m_bError = True
                                objRes.m_szError = "Voucher Not Monetary Voucher Type"
                            End If
                        Else
                            objRes.m_bError = True
                            objRes.m_szError = objRes.m_szNotRedeemableReason
                        End If
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = "Voucher Only Valid Between " & cUtilities.FormatDateTime(objRes.m_dtValidFrom) & " And " & cUtilities.FormatDateTime(objRes.m_dtValidTo)
                    End If
                End If
            Else
                Me.DecodeErrorResponse(objReq, objRes.m_bError, objRes.m_szError, szVoucherCode)
            End If
        Else
            ' A failed token passes its own error text through, so the caller sees why
            ' authentication failed rather than a voucher error.
            objRes.m_bError = True
            objRes.m_szError = objToken.m_szError
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Sends a DELETE for one redemption, identified by voucher code and redemption id. This undoes
    ''' a redemption made by UseVoucher, whose m_szRef holds the payload id returned by that call.
    ''' </summary>
    Public Function ReverseVoucher(szVoucherCode As String, szRedemptionId As String) As cReverseVoucherResult

        Dim objRes As New cReverseVoucherResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False

        EposDatabase.cUtilities.FixField(szRedemptionId)

        szVoucherCode = Me.MakeVoucherCode(szVoucherCode)

        Dim objReq As EposWebComms.cWebRequest.cWebRequestResult

        Dim szURL As String = Me.MakeURL("voucher-code/" & szVoucherCode & "/redemption/" & szRedemptionId)
        Dim objToken As cGetTokenResult = GetToken()

        If Not objToken.m_bError Then

            EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "URL: " & szURL & " DELETE")

            objReq = Me.m_objWebRequests.DoDELETERequest(szURL, objToken.m_objHeaders, "application/json", "application/json")

            ' A successful reply body is only logged. The result carries just the error flag and
            ' text.
            If objReq.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "RESPONSE OK-> " & CType(objReq.m_iStatusCode, Integer) & " Data: " & objReq.m_szData)
            Else
                Me.DecodeErrorResponse(objReq, objRes.m_bError, objRes.m_szError, szVoucherCode)
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = objToken.m_szError
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Redeems dValue against the voucher with a POST, then reads back the currency, the redemption
    ''' id and the value from the response payload.
    ''' </summary>
    Public Function UseVoucher(szVoucherCode As String, dValue As Double) As cUseVouchersResult

        Dim objRes As New cUseVouchersResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False

        szVoucherCode = Me.MakeVoucherCode(szVoucherCode)

        Dim objReq As EposWebComms.cWebRequest.cWebRequestResult

        Dim szURL As String = Me.MakeURL("voucher-code/" & szVoucherCode & "/redemption")
        Dim objToken As cGetTokenResult = GetToken()

        If Not objToken.m_bError Then

            Dim szJSON As String = String.Empty

            szJSON &= "{"
            ' The value is written as the invariant-culture text of the Double, not as a quoted string.
            szJSON &= EposDatabase.cUtilities.AddJSONField("value", dValue.ToString(System.Globalization.CultureInfo.InvariantCulture), False, False)
            szJSON &= "}"

            EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "URL: " & szURL & " POST -> " & szJSON)

            objReq = Me.m_objWebRequests.DoPostRequest(szURL, objToken.m_objHeaders, szJSON, "application/json", "application/json")

            If objReq.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "RESPONSE OK-> " & CType(objReq.m_iStatusCode, Integer) & " Data: " & objReq.m_szData)

                Dim objDecode As New EposDatabase.cSimpleJSONRead(objReq.m_szData)

                ' m_szRef receives payload.id; keep it if the redemption may need to be reversed
                ' later.
                objRes.m_szCurrency = objDecode.GetString("payload.currency")
                objRes.m_szRef = objDecode.GetString("payload.id")
                objRes.m_dBalance = CDec(objDecode.GetDouble("payload.value"))
            Else
                Me.DecodeErrorResponse(objReq, objRes.m_bError, objRes.m_szError, szVoucherCode)
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = objToken.m_szError
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Posts an amount and a description to add value to the voucher. The reply is read into the
    ''' same voucher fields that CheckVoucher reads.
    ''' </summary>
    Public Function CreditVoucher(szVoucherCode As String, dValue As Double, szReasonDesc As String) As cCreditVouchersResult

        Dim objRes As New cCreditVouchersResult
        objRes.m_szError = String.Empty
        objRes.m_bError = False

        szVoucherCode = Me.MakeVoucherCode(szVoucherCode)

        Dim objReq As EposWebComms.cWebRequest.cWebRequestResult

        Dim szURL As String = Me.MakeURL("voucher-code/" & szVoucherCode & "/credit-voucher")
        Dim objToken As cGetTokenResult = GetToken()

        If Not objToken.m_bError Then

            Dim szJSON As String = String.Empty

            szJSON &= "{"
            ' Uses invariant culture for the same reason as in UseVoucher, so the amount always
            ' carries a dot decimal separator.
            szJSON &= EposDatabase.cUtilities.AddJSONField("amount", dValue.ToString(System.Globalization.CultureInfo.InvariantCulture), False, True)
            szJSON &= EposDatabase.cUtilities.AddJSONField("description", szReasonDesc, True, False)
            szJSON &= "}"

            EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "URL: " & szURL & " POST -> " & szJSON)

            objReq = Me.m_objWebRequests.DoPostRequest(szURL, objToken.m_objHeaders, szJSON, "application/json", "application/json")

            If objReq.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "RESPONSE OK-> " & CType(objReq.m_iStatusCode, Integer) & " Data: " & objReq.m_szData)

                ' Unlike CheckVoucher, no date, redeemable or monetary checks are applied.
                ' m_bError stays False whenever the request itself succeeded.
                Dim objDecode As New EposDatabase.cSimpleJSONRead(objReq.m_szData)

                objRes.m_bIsRedeemable = objDecode.GetBool("payload.voucher.is_redeemable")
                objRes.m_dtValidFrom = objDecode.GetDate("payload.voucher.valid_from")
                objRes.m_dtValidTo = objDecode.GetDate("payload.voucher.valid_until")
                objRes.m_szVoucherName = objDecode.GetString("payload.voucher.title")
                objRes.m_dBalance = CDec(objDecode.GetDouble("payload.voucher.value"))
                objRes.m_dIssuedValue = CDec(objDecode.GetDouble("payload.voucher.initial_value"))
                objRes.m_szNotRedeemableReason = objDecode.GetString("payload.voucher.not_redeemable_reason")
                objRes.m_bIsMonetary = objDecode.GetBool("payload.voucher.is_monetary")

            Else
                Me.DecodeErrorResponse(objReq, objRes.m_bError, objRes.m_szError, szVoucherCode)
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = objToken.m_szError
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Logs the failure, sets the caller's flag and text through ByRef, and then replaces the raw
    ''' error with a friendlier message where one can be found. szVoucherCode is used only to word a
    ''' 404.
    ''' </summary>
    Private Sub DecodeErrorResponse(objRes As EposWebComms.cWebRequest.cWebRequestResult, ByRef bError As Boolean, ByRef szError As String, szVoucherCode As String)
        EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "RESPONSE ERROR-> " & objRes.m_szError & " Stat: " & CStr(CInt(objRes.m_iStatusCode)) & " Sec: " & CStr(objRes.m_dSeconds))

        szError = objRes.m_szError
        bError = True

        ' On a 401 the cached token is backdated, so the next call re-authenticates. The current
        ' call still reports failure.
        If objRes.m_iStatusCode = System.Net.HttpStatusCode.Unauthorized Then
            Me.ResetToken()
        End If

        ' A 404 names the voucher when a code was given and otherwise gives a generic message. The
        ' body is not parsed in this branch.
        If objRes.m_iStatusCode = System.Net.HttpStatusCode.NotFound Then
            If szVoucherCode.Length > 0 Then
                szError = "Voucher Code " & szVoucherCode & " Not Found"
            Else
                szError = "Error (404) Not Found"
            End If
        Else
            szError = objRes.m_szError
            ' Parses the error text as JSON and takes the first non-empty key among "message",
            ' "error.message", "value" and "error". If none is found, the raw error text stays in
            ' szError.
            Dim objDecode As New cSimpleJSONRead(objRes.m_szError)

            Dim szMsg As String = objDecode.GetString("message")
            If szMsg.Length > 0 Then
                szError = szMsg
            Else
                szMsg = objDecode.GetString("error.message")
                If szMsg.Length > 0 Then
                    szError = szMsg
                Else
                    ' Only this key gets a prefix. For example, a value of "insufficient" becomes
                    ' "Error Value Is: insufficient".
                    szMsg = objDecode.GetString("value")
                    If szMsg.Length > 0 Then
                        szError = "Error Value Is: " & szMsg
                    Else
                        szMsg = objDecode.GetString("error")
                        If szMsg.Length > 0 Then
                            szError = szMsg
                        End If
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores the settings and builds the single cWebRequest used by every call, tagged with
    ''' location, terminal number and company code. Nothing is sent to the network until the first
    ''' GetToken.
    ''' </summary>
    Public Sub New(objThisEcr As EposDatabase.cECRRec, szAppPath As String, iTimeout As Integer, szLocation As String, szCompanyCode As String,
                   szUserName As String, szPassword As String,
                   eEnviroment As EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment,
                   szVersionString As String)


        Me.m_objThisEcr = objThisEcr
        Me.m_szAppPath = szAppPath
        Me.m_iTimeOut = iTimeout
        ' The credentials are stored after RemoveVBCRLf and are sent in that form. The same stored
        ' values are compared with the cached token, so the cache check and the request use
        ' identical strings.
        Me.m_szUserName = EposDatabase.cUtilities.RemoveVBCRLf(szUserName)
        Me.m_szPassword = EposDatabase.cUtilities.RemoveVBCRLf(szPassword)

        Me.m_szLocation = szLocation
        Me.m_eEnviroment = eEnviroment
        Me.m_szCompanyCode = szCompanyCode
        ' Keep-alive is the inverse of the DisableKeepAlive global option, so it is on unless that
        ' option is set.
        Me.m_bKeepAliveService = Not EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableKeepAlive)
        Me.m_bSendChunked = EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PostWithContentLength)
        Me.m_szVersionString = szVersionString

        ' The version string passed here is given to cWebRequest when it is created.
        Me.m_objWebRequests = New EposWebComms.cWebRequest(Me.m_szAppPath, Me.m_szVersionString)
        Me.m_objWebRequests.DisableRedirect = False
        Me.m_objWebRequests.Location = Me.m_szLocation
        Me.m_objWebRequests.Terminal = Me.m_objThisEcr.EcrNo
        Me.m_objWebRequests.CompanyCode = Me.m_szCompanyCode
        ' The timeout is given in seconds and applies to the token request and to every voucher
        ' request made through this object.
        Me.m_objWebRequests.TimeOutSeconds = Me.m_iTimeOut

    End Sub

    ''' <summary>
    ''' Returned by UseVoucher. m_dBalance holds payload.value from the redemption reply, and
    ''' m_szRef holds the id that ReverseVoucher needs.
    ''' </summary>
    Public Class cUseVouchersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty

        Public m_dBalance As Decimal

        Public m_szCurrency As String = String.Empty
        Public m_szRef As String = String.Empty

    End Class

    ''' <summary>
    ''' Returned by ReverseVoucher, which only reports whether the DELETE and the token fetch
    ''' succeeded.
    ''' </summary>
    Public Class cReverseVoucherResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty

    End Class

    ''' <summary>
    ''' Returned by CreditVoucher, with the voucher state after the credit as read from the reply.
    ''' </summary>
    Public Class cCreditVouchersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty

        Public m_bIsRedeemable As Boolean
        Public m_dtValidFrom As Date
        Public m_dtValidTo As Date
        Public m_dBalance As Decimal
        Public m_dIssuedValue As Decimal
        Public m_szVoucherName As String = String.Empty

        Public m_szNotRedeemableReason As String = String.Empty
        Public m_bIsMonetary As Boolean
    End Class

    ''' <summary>
    ''' Returned by CheckVoucher. The error fields also reflect the validation checks when bValidate
    ''' was set.
    ''' </summary>
    Public Class cCheckVouchersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_bIsRedeemable As Boolean
        Public m_dtValidFrom As Date
        Public m_dtValidTo As Date
        Public m_dBalance As Decimal
        Public m_szVoucherName As String = String.Empty
        Public m_szNotRedeemableReason As String = String.Empty
        Public m_bIsMonetary As Boolean
        Public m_dIssuedValue As Decimal

        ''' <summary>
        ''' Gives the amount already spent, floored at zero. For example, issued 50 with balance 20
        ''' gives 30; a balance of 60 after a credit gives 0, not -10.
        ''' </summary>
        Public ReadOnly Property ValueUsed As Decimal
            Get
                Dim dDiff As Decimal = m_dIssuedValue - m_dBalance
                If dDiff < 0 Then
                    Return 0
                Else
                    Return dDiff
                End If
            End Get
        End Property

        ''' <summary>
        ''' Both bounds are inclusive, and a date whose year is 1900 or earlier counts as an open
        ''' bound. For example, a from-date left at Date's default year 1 never blocks, while a
        ''' to-date of yesterday always fails.
        ''' </summary>
        Public Function DatesValid(dtNow As Date) As Boolean

            Dim bFromValid As Boolean = False
            Dim bToValid As Boolean = False

            ' A year of 1900 or earlier treats the from-date as unset, so the voucher is valid
            ' from any time.
            If Me.m_dtValidFrom.Year > 1900 Then
                If dtNow >= m_dtValidFrom Then
                    bFromValid = True
                End If
            Else
                bFromValid = True
            End If

            If Me.m_dtValidTo.Year > 1900 Then
                If dtNow <= m_dtValidTo Then
                    bToValid = True
                End If
            Else
                bToValid = True
            End If

            If bFromValid AndAlso bToValid Then
                Return True
            Else
                Return False
            End If

        End Function

    End Class

    ''' <summary>
    ''' Holds the token together with the URL, credentials and environment it was issued for.
    ''' GetToken compares these against the current instance before reusing the cached token.
    ''' </summary>
    Public Class cGetTokenResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty

        Public m_szToken As String = String.Empty
        Public m_dtIssued As Date
        Public m_szURL As String
        Public m_iExpiresIn As Integer
        ''' <summary>
        ''' Computed as issue time plus m_iExpiresIn seconds. ResetToken overwrites it to force a
        ''' refresh.
        ''' </summary>
        Public m_dtExpires As Date
        Public m_szUserName As String
        Public m_szPassWord As String
        Public m_eEnviroment As EposDatabase.cInterfaces.cSodaVouchersInterface.eEnviroment
        ''' <summary>
        ''' Holds the Authorization header built by GetToken. It stays Nothing on a failed token
        ''' result.
        ''' </summary>
        Public m_objHeaders As EposWebComms.cWebRequest.cHeaderInfo

    End Class
End Class
