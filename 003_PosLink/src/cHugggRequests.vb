' Talks to a remote voucher service over JSON HTTP for a point-of-sale terminal. It checks a
' voucher's product and adjustment codes, redeems a voucher at a configured location, reverses a
' redemption and lists redemption points. Each public voucher call first gets a user access token
' from GetAccessToken, which in turn needs a client-credentials token from GetToken. Both tokens
' sit in Shared fields, so every instance in the process reuses them until they expire or
' DecodeError clears them. All requests go through one cWebRequest built in the constructor, URLs
' come from MakeURL, and failure text is passed through DecodeError.
Imports EposDatabase
Imports EposWebComms
Imports System.Net.Mail
Imports EposWebComms.cWebRequest
Public Class cHugggRequests
  Implements IDisposable

  ''' <summary>
  ''' Holds one redemption point read by GetLocations: m_szID comes from the entry's "id" and
  ''' m_szDescription from its "name".
  ''' </summary>
  Public Class cHuggLocation

    Public m_szID As String
    Public m_szDescription As String

  End Class



  ''' <summary>
  ''' Result of GetLocations. m_arrLocations stays Nothing when no entries were read, so callers
  ''' must test for Nothing before reading Length.
  ''' </summary>
  Public Class cGetLocationsResult

    Public m_bError As Boolean
    Public m_szError As String = String.Empty

    Public m_arrLocations() As cHuggLocation

  End Class

  ''' <summary>
  ''' Result of UseVoucher. The data fields are copied from the response's "data" object even when
  ''' m_bError ends up True.
  ''' </summary>
  Public Class cUseVoucherResult

    Public m_bError As Boolean
    Public m_szError As String = String.Empty

    ''' <summary>
    ''' data.id of the created redemption; ReverseVoucher places an ID of this kind after
    ''' /redemptions/ to address the redemption.
    ''' </summary>
    Public m_szID As String = String.Empty
    Public m_szHugggID As String = String.Empty
    Public m_bredeemed As Boolean
    Public m_dtcreated_at As Date
    Public m_dtupdated_at As Date
    Public m_szlocation_id As String = String.Empty

  End Class

  ''' <summary>
  ''' Result of ReverseVoucher. m_bRedeemed holds the state the server returned, so it is False
  ''' after a successful reversal. m_szError starts as Nothing here, but ReverseVoucher sets it to
  ''' empty.
  ''' </summary>
  Public Class cReverseVoucherResult

    Public m_bError As Boolean
    Public m_szError As String

    Public m_bRedeemed As Boolean

  End Class

  ''' <summary>
  ''' Result of CheckVoucher. m_szHuggID echoes the code passed in and is set before any request, so
  ''' it is filled even on failure.
  ''' </summary>
  Public Class cCheckVoucherResult

    Public m_bError As Boolean
    Public m_szError As String
    Public m_szProductID As String
    Public m_arrAdjustmentCodes As ArrayList
    Public m_szHuggID As String = String.Empty

  End Class


  ''' <summary>
  ''' Password-grant token, stored with the user name, password and client bearer token used to get
  ''' it. GetAccessToken compares those three to decide whether the cached copy still applies.
  ''' </summary>
  Public Class cUserLogonToken

    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_szBearerToken As String = String.Empty
    Public m_szUserName As String = String.Empty
    Public m_szPassword As String = String.Empty

    Public m_szTokenType As String = String.Empty
    Public m_szAccessToken As String = String.Empty
    Public m_szRefreshToken As String = String.Empty
    ''' <summary>
    ''' Stays at Date's default value when expires_in is missing or not positive, so Date.Now is
    ''' never earlier than it and the cached token is never reused.
    ''' </summary>
    Public m_dtExpireDate As Date

  End Class

  ''' <summary>
  ''' Client-credentials token. m_szClientID and m_szClientSecret record which credentials produced
  ''' it, so GetToken can tell whether the cache matches this instance.
  ''' </summary>
  Public Class cTokenResult

    Public m_bError As Boolean
    Public m_szError As String

    Public m_szTokenType As String = String.Empty
    Public m_szToken As String = String.Empty

    Public m_szClientID As String = String.Empty
    Public m_szClientSecret As String = String.Empty

    Public m_dtExpireDate As Date

  End Class

  ''' <summary>
  ''' Shared across all instances, so two instances with the same client ID and secret reuse one
  ''' token. DecodeError sets it to Nothing on "Unauthorized" or "Token has expired".
  ''' </summary>
  Private Shared m_objCacheTokenResult As cTokenResult = Nothing
  ''' <summary>
  ''' Shared user-token cache; DecodeError clears it together with the client-token cache.
  ''' </summary>
  Private Shared m_objCachecUserLogonToken As cUserLogonToken = Nothing
  Private m_objThisEcr As cECRRec
  Private m_szAppPath As String
  Private m_szBaseURL As String
  Private m_iTimeOut As Integer
  Private m_szLocation As String
  Private m_szCompanyCode As String
  Private m_objWebRequests As cWebRequest = Nothing
  Private m_szClientID As String
  Private m_szClientSecret As String
  ''' <summary>
  ''' Sent as location_id in the UseVoucher body. It is separate from m_szLocation, which is given
  ''' to cWebRequest.
  ''' </summary>
  Private m_szHugggLoctionID As String
  Private m_szUserName As String
  Private m_szPassword As String
  Private m_szVersionString As String = String.Empty
  Private m_bKeepAliveService As Boolean
  Private m_bSendChunked As Boolean

  ''' <summary>
  ''' Log type under which every cLog.Log call in this class writes.
  ''' </summary>
  Private m_eLogID As cLog.eLogType = cLog.eLogType.Huuugg

  ' IDisposable
  Private disposedValue As Boolean = False

  ''' <summary>
  ''' Only records that disposal has run; disposedValue is the only state changed here.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' Returns the Shared cached token when it was issued for this instance's client ID and secret
  ''' and has not expired. Otherwise it posts client_id, client_secret and grant_type as JSON to
  ''' oauth/token under the base URL. Only a result with a non-empty token is cached, so failures
  ''' are retried on the next call. Callers receive the cached object itself, since cTokenResult is
  ''' a reference type.
  ''' </summary>
  Public Function GetToken() As cTokenResult

    Dim objTokenResult As New cTokenResult
    Dim objWebResult As cWebRequest.cWebRequestResult
    Dim szPostData As String = String.Empty
    Dim szURL As String = MakeURL("oauth/token")

    ' If we have a valid token then just return that
    If m_objCacheTokenResult IsNot Nothing Then
      If m_objCacheTokenResult.m_szClientID = m_szClientID AndAlso m_objCacheTokenResult.m_szClientSecret = m_szClientSecret Then
        ' Example: with expires_in 3600, calls within the hour after the fetch return the cache,
        ' and the first call after that posts again.
        If Date.Now < m_objCacheTokenResult.m_dtExpireDate Then
          Return m_objCacheTokenResult
        End If
      End If
    End If

    objTokenResult.m_szError = String.Empty
    objTokenResult.m_szToken = String.Empty

    szPostData = szPostData & "{"
    szPostData = szPostData & cUtilities.AddJSONField("client_id", m_szClientID, True)
    szPostData = szPostData & cUtilities.AddJSONField("client_secret", m_szClientSecret, True)
    szPostData = szPostData & cUtilities.AddJSONField("grant_type", "client_credentials", True, False)
    szPostData = szPostData & "}"

    objWebResult = m_objWebRequests.DoPostRequest(szURL, Nothing, szPostData, "application/json")

    If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
      If objWebResult.m_szData.Length > 0 Then
        objTokenResult.m_szClientID = m_szClientID
        objTokenResult.m_szClientSecret = m_szClientSecret

        Dim objReadJSON As cSimpleJSONRead = New cSimpleJSONRead(objWebResult.m_szData)
        Dim objVal As cSimpleJSONRead.cFieldRec

        objVal = objReadJSON.GetValue("token_type")
        If objVal IsNot Nothing Then
          objTokenResult.m_szTokenType = objVal.StringValue
        End If

        objVal = objReadJSON.GetValue("access_token")
        If objVal IsNot Nothing Then
          objTokenResult.m_szToken = objVal.StringValue
        End If

        objVal = objReadJSON.GetValue("expires_in")
        If objVal IsNot Nothing Then
          If objVal.LongValue > 0 Then
            ' Counted from when the response is read, not from when the request was sent. A zero,
            ' negative or missing expires_in leaves the default date, which turns off reuse.
            objTokenResult.m_dtExpireDate = Date.Now.AddSeconds(objVal.LongValue)
          End If
        End If

        ' A response without access_token is reported as an error and is not cached.
        If objTokenResult.m_szToken.Length = 0 Then
          objTokenResult.m_bError = True
          objTokenResult.m_szError = cUsrTxt.Txt("No Token")
        End If

        If objTokenResult.m_bError = False Then
          m_objCacheTokenResult = objTokenResult
        End If

      Else
        objTokenResult.m_bError = True
        objTokenResult.m_szError = cUsrTxt.Txt("No Response")
      End If

    Else
      objTokenResult.m_bError = True
      ' Transport or server error text goes through DecodeError, which may also clear both caches.
      objTokenResult.m_szError = DecodeError(objWebResult.m_szError)
    End If

    GetToken = objTokenResult

  End Function

  ''' <summary>
  ''' Gets the client token first, then posts grant_type password with the configured user name and
  ''' password to the same oauth/token URL, using the client token as Bearer authorisation. An empty
  ''' base URL stops before any request with "No URL Configured".
  ''' </summary>
  Public Function GetAccessToken() As cUserLogonToken

    Dim objReturn As New cUserLogonToken
    Dim objWebResult As cWebRequest.cWebRequestResult
    Dim szURL As String

    szURL = MakeURL("oauth/token")
    objReturn.m_szError = String.Empty

    If szURL.Length > 0 Then

      Dim objToken As cTokenResult

      objToken = GetToken()

      If objToken.m_bError = False Then

        ' The cache is used only when user name, password and client token all match. A newly
        ' fetched client token therefore forces a new user login even if the old user token has
        ' not expired.
        If m_objCachecUserLogonToken IsNot Nothing Then
          If m_objCachecUserLogonToken.m_szUserName = m_szUserName AndAlso
            m_objCachecUserLogonToken.m_szPassword = m_szPassword AndAlso
            m_objCachecUserLogonToken.m_szBearerToken = objToken.m_szToken Then

            If Date.Now < m_objCachecUserLogonToken.m_dtExpireDate Then
              Return m_objCachecUserLogonToken
            End If
          End If
        End If

        Dim szPostData As String = String.Empty

        szPostData = szPostData & "{"
        szPostData = szPostData & cUtilities.AddJSONField("grant_type", "password", True)
        szPostData = szPostData & cUtilities.AddJSONField("username", m_szUserName, True)
        szPostData = szPostData & cUtilities.AddJSONField("password", m_szPassword, True, False)
        szPostData = szPostData & "}"

        Dim objHeaderInfo As New cWebRequest.cHeaderInfo()

        objHeaderInfo.AddHeader("Authorization", "Bearer " & objToken.m_szToken)

        objWebResult = m_objWebRequests.DoPostRequest(szURL, objHeaderInfo, szPostData, "application/json")

        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
          If objWebResult.m_szData.Length > 0 Then
            ' Stored with the result so that the next call can compare it against the current
            ' client token.
            objReturn.m_szBearerToken = objToken.m_szToken
            objReturn.m_szUserName = m_szUserName
            objReturn.m_szPassword = m_szPassword

            Dim objJSON As New cSimpleJSONRead(objWebResult.m_szData)
            Dim objRec As cSimpleJSONRead.cFieldRec

            objRec = objJSON.GetValue("token_type")
            If objRec IsNot Nothing Then
              objReturn.m_szTokenType = objRec.StringValue
            End If

            objRec = objJSON.GetValue("expires_in")
            If objRec IsNot Nothing Then
              If objRec.LongValue > 0 Then
                objReturn.m_dtExpireDate = Date.Now.AddSeconds(objRec.LongValue)
              End If
            End If

            objRec = objJSON.GetValue("access_token")
            If objRec IsNot Nothing Then
              objReturn.m_szAccessToken = objRec.StringValue
            End If
            objRec = objJSON.GetValue("refresh_token")
            If objRec IsNot Nothing Then
              objReturn.m_szRefreshToken = objRec.StringValue
            End If

            ' Only access_token decides success; token_type, expires_in and refresh_token may be
            ' missing.
            If objReturn.m_szAccessToken.Length = 0 Then
              objReturn.m_bError = True
              objReturn.m_szError = cUsrTxt.Txt("No Token")
            End If

            If objReturn.m_bError = False Then
              m_objCachecUserLogonToken = objReturn
            End If
          Else
            objReturn.m_bError = True
            objReturn.m_szError = cUsrTxt.Txt("No Response")
          End If
        Else
          objReturn.m_bError = True
          objReturn.m_szError = DecodeError(objWebResult.m_szError)
        End If

      Else
        objReturn.m_bError = True
        ' The client-token error text is passed on unchanged, because GetToken already ran it
        ' through DecodeError.
        objReturn.m_szError = objToken.m_szError
      End If
    Else
      objReturn.m_bError = True
      objReturn.m_szError = cUsrTxt.Txt("No URL Configured")
    End If

    GetAccessToken = objReturn

  End Function

  ''' <summary>
  ''' Joins the base URL and a path, adding one "/" only when the base lacks it: base "host" or
  ''' "host/" with "oauth/token" both give "host/oauth/token". An empty base returns an empty string
  ''' whatever szPart is, and GetAccessToken treats that as not configured.
  ''' </summary>
  Public Function MakeURL(ByVal szPart As String) As String

    Dim szStart As String

    szStart = m_szBaseURL

    If szStart.Length > 0 Then
      If szStart.EndsWith("/") = False Then
        szStart = szStart & "/"
      End If
      szStart = szStart & szPart
    End If

    MakeURL = szStart

  End Function

  ''' <summary>
  ''' Appends each non-empty string in the field's array values to szErrorRet, separated by spaces,
  ''' and sets bError only if at least one string was appended. A Nothing field, a Nothing array or
  ''' all-empty entries leave both arguments unchanged. Example: ["a", "", "b"] with an empty
  ''' szErrorRet gives "a b". szErrorRet must not be Nothing, because its Length is read.
  ''' </summary>
  Private Sub GetError(
                      ByVal objField As cSimpleJSONRead.cFieldRec,
                      ByRef bError As Boolean,
                      ByRef szErrorRet As String)

    Dim szError As String

    If objField IsNot Nothing Then
      If objField.m_arrArrayVals IsNot Nothing Then
        For Each szError In objField.m_arrArrayVals
          If szError IsNot Nothing Then
            If szError.Length > 0 Then
              bError = True
              If szErrorRet.Length > 0 Then
                szErrorRet = szErrorRet & " "
              End If
              szErrorRet = szErrorRet & szError
            End If
          End If
        Next
      End If
    End If

  End Sub

  ''' <summary>
  ''' Redeems the voucher by posting location_id to api/v2/hugggs/{code}/redemptions with the user
  ''' access token; the code is placed into the path as given. Success needs no errors entry and
  ''' data.redeemed True.
  ''' </summary>
  Public Function UseVoucher(szVoucherCode As String) As cUseVoucherResult

    Dim objRet As New cUseVoucherResult

    objRet.m_szError = String.Empty
    objRet.m_bError = False

    Dim objAuth As cUserLogonToken
    Dim szURL As String
    Dim szPostData As String
    Dim objHeaders As cWebRequest.cHeaderInfo
    Dim objWebResult As cWebRequest.cWebRequestResult

    objAuth = GetAccessToken()

    If objAuth.m_bError = False Then

      objHeaders = New cWebRequest.cHeaderInfo

      objHeaders.AddHeader("Authorization", "Bearer " & objAuth.m_szAccessToken)

      szURL = MakeURL("api/v2/hugggs/" & szVoucherCode & "/redemptions")

      szPostData = ""
      szPostData = szPostData & "{"
      szPostData = szPostData & cUtilities.AddJSONField("location_id", m_szHugggLoctionID, True, False)
      szPostData = szPostData & "}"

      cLog.Log(m_szAppPath, m_eLogID, "Sending: To: " & szURL)

      objWebResult = m_objWebRequests.DoPostRequest(szURL, objHeaders, szPostData, "application/json", "application/json")

      If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then

        Dim objReadJSON As cSimpleJSONRead = New cSimpleJSONRead(objWebResult.m_szData)

        objRet.m_szID = objReadJSON.GetString("data.id")
        objRet.m_szHugggID = objReadJSON.GetString("data.huggg_id")
        objRet.m_bredeemed = objReadJSON.GetBool("data.redeemed")
        objRet.m_dtcreated_at = objReadJSON.GetDate("data.created_at")
        objRet.m_dtupdated_at = objReadJSON.GetDate("data.updated_at")
        objRet.m_szlocation_id = objReadJSON.GetString("data.location_id")

        Dim objVal As cSimpleJSONRead.cFieldRec

        ' The first entry of an "errors" array becomes the message, and any later entries are
        ' ignored.
        objVal = objReadJSON.GetValue("errors")

        If objVal IsNot Nothing Then
          If objVal.m_arrArrayVals IsNot Nothing Then
            If objVal.m_arrArrayVals.Count >= 1 Then
              objRet.m_bError = True
              objRet.m_szError = objVal.m_arrArrayVals(0)
            End If
          End If
        End If

        ' Tests the message rather than m_bError. An errors array whose first entry is empty
        ' therefore still gets the redeemed check and its message.
        If objRet.m_szError.Length = 0 Then
          If objRet.m_bredeemed = False Then
            objRet.m_bError = True
            objRet.m_szError = "Failed To Use Voucher"
          End If
        End If

      Else
        objRet.m_bError = True
        objRet.m_szError = DecodeError(objWebResult.m_szError)
      End If
    Else
      objRet.m_bError = True
      ' The token error text goes through DecodeError again, so an "Unauthorized" message here
      ' also clears the caches.
      objRet.m_szError = DecodeError(objAuth.m_szError)
    End If

    UseVoucher = objRet

  End Function

  ''' <summary>
  ''' Undoes a redemption by sending a PATCH with redeemed false to the redemption named by
  ''' szVoucherCode and szID. Success is the reverse of UseVoucher: the server must report
  ''' data.redeemed False.
  ''' </summary>
  Public Function ReverseVoucher(szVoucherCode As String, szID As String) As cReverseVoucherResult

    Dim objRet As New cReverseVoucherResult

    objRet.m_szError = String.Empty
    objRet.m_bError = False

    Dim objAuth As cUserLogonToken
    Dim szURL As String
    Dim szPostData As String
    Dim objHeaders As cWebRequest.cHeaderInfo
    Dim objWebResult As cWebRequest.cWebRequestResult

    objAuth = GetAccessToken()

    If objAuth.m_bError = False Then

      objHeaders = New cWebRequest.cHeaderInfo

      objHeaders.AddHeader("Authorization", "Bearer " & objAuth.m_szAccessToken)

      szURL = MakeURL("api/v2/hugggs/" & szVoucherCode & "/redemptions/" & szID)


      szPostData = ""
      szPostData = szPostData & "{"
      szPostData = szPostData & cUtilities.AddJSONField("redeemed", False, False, False)
      szPostData = szPostData & "}"

      cLog.Log(m_szAppPath, m_eLogID, "Sending: To: " & szURL)

      objWebResult = m_objWebRequests.DoPATCHRequest(szURL, objHeaders, szPostData, "application/json", "application/json")

      If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then

        Dim objReadJSON As cSimpleJSONRead = New cSimpleJSONRead(objWebResult.m_szData)

        objRet.m_bRedeemed = objReadJSON.GetBool("data.redeemed")
        Dim objVal As cSimpleJSONRead.cFieldRec

        objVal = objReadJSON.GetValue("errors")

        If objVal IsNot Nothing Then
          If objVal.m_arrArrayVals IsNot Nothing Then
            If objVal.m_arrArrayVals.Count >= 1 Then
              objRet.m_bError = True
              objRet.m_szError = objVal.m_arrArrayVals(0)
            End If
          End If
        End If

        If objRet.m_szError.Length = 0 Then
          ' If the voucher is still redeemed after the PATCH and there is no error text, the
          ' reversal did not take effect.
          If objRet.m_bRedeemed = True Then
            objRet.m_bError = True
            objRet.m_szError = "Failed To Reverse Voucher"
          End If
        End If

      Else
        objRet.m_bError = True
        objRet.m_szError = DecodeError(objWebResult.m_szError)
      End If
    Else
      objRet.m_bError = True
      objRet.m_szError = DecodeError(objAuth.m_szError)
    End If

    ReverseVoucher = objRet

  End Function

  ''' <summary>
  ''' Fetches the voucher's product ID and adjustment codes with a GET. It logs the raw response and
  ''' sets m_bError only from an "errors" array or a failed request. It does not check that
  ''' product_id or adjustment_codes were present.
  ''' </summary>
  Public Function CheckVoucher(szVoucherCode As String) As cCheckVoucherResult

    Dim objRet As New cCheckVoucherResult

    objRet.m_szError = String.Empty
    objRet.m_bError = False
    ' Set first so the result identifies the voucher on every path.
    objRet.m_szHuggID = szVoucherCode

    Dim objAuth As cUserLogonToken
    Dim szURL As String
    Dim objHeaders As cWebRequest.cHeaderInfo
    Dim objWebResult As cWebRequest.cWebRequestResult
    Dim dtStart As Date = Date.Now

    objAuth = GetAccessToken()

    If objAuth.m_bError = False Then

      objHeaders = New cWebRequest.cHeaderInfo

      objHeaders.AddHeader("Authorization", "Bearer " & objAuth.m_szAccessToken)

      szURL = MakeURL("api/v2/hugggs/" & szVoucherCode & "/product/adjustment-codes")

      cLog.Log(m_szAppPath, m_eLogID, "Sending: To: " & szURL)

      objWebResult = m_objWebRequests.DoGETRequest(szURL, objHeaders, "application/json", "application/json")

      If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then

        cLog.Log(m_szAppPath, m_eLogID, "Response: " & objWebResult.m_szData)

        Dim objReadJSON As cSimpleJSONRead = New cSimpleJSONRead(objWebResult.m_szData)
        Dim objError As cSimpleJSONRead.cFieldRec

        objRet.m_szProductID = objReadJSON.GetString("data.product_id")
        objRet.m_arrAdjustmentCodes = objReadJSON.GetArray("data.adjustment_codes")

        objError = objReadJSON.GetValue("errors")

        If objError IsNot Nothing Then
          If objError.m_arrArrayVals IsNot Nothing Then
            If objError.m_arrArrayVals.Count >= 1 Then
              objRet.m_bError = True
              objRet.m_szError = objError.m_arrArrayVals(0)
            End If
          End If
        End If

      Else
        cLog.Log(m_szAppPath, m_eLogID, "Error: " & objWebResult.m_szError)
        objRet.m_bError = True
        objRet.m_szError = DecodeError(objWebResult.m_szError)
      End If
    Else
      objRet.m_bError = True
      objRet.m_szError = DecodeError(objAuth.m_szError)
    End If

    CheckVoucher = objRet

  End Function

  ''' <summary>
  ''' Reads api/v2/redemption-points and builds one cHuggLocation for each element of the data
  ''' array.
  ''' </summary>
  Public Function GetLocations() As cGetLocationsResult

    Dim objRet As New cGetLocationsResult

    objRet.m_szError = String.Empty
    objRet.m_bError = False
    Dim objAuth As cUserLogonToken
    Dim szURL As String
    Dim objHeaders As cWebRequest.cHeaderInfo
    Dim objWebResult As cWebRequest.cWebRequestResult
    Dim dtStart As Date = Date.Now

    objAuth = GetAccessToken()

    If objAuth.m_bError = False Then

      objHeaders = New cWebRequest.cHeaderInfo

      objHeaders.AddHeader("Authorization", "Bearer " & objAuth.m_szAccessToken)

      szURL = MakeURL("api/v2/redemption-points")

      cLog.Log(m_szAppPath, m_eLogID, "Sending: To: " & szURL)

      objWebResult = m_objWebRequests.DoGETRequest(szURL, objHeaders, "application/json", "application/json")

      If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then

        cLog.Log(m_szAppPath, m_eLogID, "Data: " & objWebResult.m_szData)

        Dim objReadJSON As cSimpleJSONRead = New cSimpleJSONRead(objWebResult.m_szData)
        Dim objJSON As cSimpleJSONRead.cFieldRec

        ' If "data" is missing altogether, neither branch runs: the result carries no error and
        ' m_arrLocations stays Nothing.
        objJSON = objReadJSON.GetValue("data")
        If objJSON IsNot Nothing Then
          ' m_iMaxArray is the highest index. A value of -1 is treated as no elements and reported
          ' as "No Locations".
          If objJSON.m_iMaxArray > -1 Then

            Dim objLoc As cHuggLocation
            Dim iSize As Integer
            Dim iCnt As Integer

            ' The upper bound is inclusive: m_iMaxArray 2 reads entries 0, 1 and 2.
            For iCnt = 0 To objJSON.m_iMaxArray

              objLoc = New cHuggLocation

              objLoc.m_szID = objReadJSON.GetString("data", iCnt, "id")
              objLoc.m_szDescription = objReadJSON.GetString("data", iCnt, "name")

              If objRet.m_arrLocations Is Nothing Then
                iSize = 0
              Else
                iSize = objRet.m_arrLocations.Length
              End If

              ' Grows the array by one for each entry, so with three entries its length goes 1, 2,
              ' 3. Each ReDim Preserve copies the existing elements.
              ReDim Preserve objRet.m_arrLocations(iSize)

              objRet.m_arrLocations(iSize) = objLoc

            Next

          Else
            objRet.m_bError = True
            objRet.m_szError = "No Locations"
          End If
        End If


      Else
        cLog.Log(m_szAppPath, m_eLogID, "Error: " & objWebResult.m_szError)
        objRet.m_bError = True
        objRet.m_szError = DecodeError(objWebResult.m_szError)
      End If
    Else
      objRet.m_bError = True
      objRet.m_szError = DecodeError(objAuth.m_szError)
    End If

    GetLocations = objRet

  End Function

  ''' <summary>
  ''' Turns an error body into one message by trying these sources in order: errors.message, error,
  ''' the first entry of vouchers.error, the text of an h1 with the exception-message class, any h1,
  ''' the title element, and finally the raw text itself. The first non-empty result wins, so HTML
  ''' error pages are handled as well as JSON.
  ''' </summary>
  Private Function DecodeError(ByVal szJSON As String) As String

    'String: {"message":"Unauthorized","errors":{"message":["Unauthorized"]}}

    Dim objReadJSON As New cSimpleJSONRead(szJSON)
    Dim szRet As String = String.Empty
    Dim szSubCode As String = String.Empty
    Dim objVal As cSimpleJSONRead.cFieldRec

    objVal = objReadJSON.GetValue("errors.message")
    If objVal IsNot Nothing Then
      szRet = objVal.StringValue
    End If

    If szRet.Length = 0 Then
      objVal = objReadJSON.GetValue("error")
      If objVal IsNot Nothing Then
        szRet = objVal.StringValue
      End If
    End If

    If szRet.Length = 0 Then
      objVal = objReadJSON.GetValue("vouchers.error")
      If objVal IsNot Nothing Then
        If objVal.m_arrArrayVals IsNot Nothing Then
          If objVal.m_arrArrayVals.Count >= 1 Then
            szRet = objVal.m_arrArrayVals(0)
          End If
        End If
      End If
    End If

    If szRet.Length = 0 Then
      Dim szOrg As String = String.Empty
      szOrg = cUtilities.GetXMLValue(szJSON, "h1 class=""break-long-words exception-message""")
      If szOrg.Length > 0 Then
        szRet = szOrg
      End If
    End If

    If szRet.Length = 0 Then
      Dim szcode As String = String.Empty
      szcode = cUtilities.GetXMLValue(szJSON, "h1")
      If szcode.Length > 0 Then
        szRet = szcode
      End If
    End If


    If szRet.Length = 0 Then
      Dim szTitle As String = String.Empty
      szTitle = cUtilities.GetXMLValue(szJSON, "title")
      If szTitle.Length > 0 Then
        szRet = szTitle
      End If
    End If

    If szRet.Length = 0 Then
      szRet = szJSON
    End If

    ' IndexOf is case-sensitive, so only this exact casing clears both Shared caches. The next
    ' call to GetToken or GetAccessToken then requests new tokens.
    If szRet.IndexOf("Unauthorized") > -1 Then
      If m_objCachecUserLogonToken IsNot Nothing Then
        m_objCachecUserLogonToken = Nothing
      End If
      If m_objCacheTokenResult IsNot Nothing Then
        m_objCacheTokenResult = Nothing
      End If
    End If

    ' Expired tokens get the same clearing: the failing call still returns an error, but the
    ' following call logs in again.
    If szRet.IndexOf("Token has expired") > -1 Then
      If m_objCachecUserLogonToken IsNot Nothing Then
        m_objCachecUserLogonToken = Nothing
      End If
      If m_objCacheTokenResult IsNot Nothing Then
        m_objCacheTokenResult = Nothing
      End If
    End If


    DecodeError = szRet

  End Function

  ''' <summary>
  ''' Stores the configuration and builds the single cWebRequest used by every request method.
  ''' objThisEcr must not be Nothing, because its EcrNo is read for the terminal setting.
  ''' </summary>
  Public Sub New(
                ByVal objThisEcr As cECRRec,
                ByVal szAppPath As String,
                ByVal szURL As String,
                ByVal iTimeout As Integer,
                ByVal szLocation As String,
                ByVal szCompanyCode As String,
                ByVal szClientID As String,
                ByVal szClientSecret As String,
                ByVal szHugggLoctionID As String,
                ByVal szUserName As String,
                ByVal szPassword As String,
                ByVal szVersionString As String)

    m_objThisEcr = objThisEcr
    m_szAppPath = szAppPath
    m_szBaseURL = szURL
    m_iTimeOut = iTimeout
    m_szLocation = szLocation
    m_szCompanyCode = szCompanyCode
    m_szClientID = szClientID
    m_szClientSecret = szClientSecret
    m_szHugggLoctionID = szHugggLoctionID
    m_szUserName = szUserName
    m_szPassword = szPassword
    m_szVersionString = szVersionString

    ' The option turns keep-alive off, so it is inverted: keep-alive is True unless that flag is
    ' set.
    m_bKeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DISABLEKEEPALIVEWEBSERVICE)
    m_bSendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ENABLECHUNKING)

    m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersionString)
    m_objWebRequests.Location = m_szLocation
    m_objWebRequests.Terminal = m_objThisEcr.EcrNo
    m_objWebRequests.CompanyCode = m_szCompanyCode
    ' The timeout is passed in seconds.
    m_objWebRequests.TimeOutSeconds = m_iTimeOut
  End Sub


End Class
