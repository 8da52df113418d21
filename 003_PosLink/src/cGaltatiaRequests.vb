' Sends voucher operations as a JSON POST to a token processing web service and turns the reply
' into a result object holding per-token details and a summary. The constructor stores trimmed
' settings and builds one web request helper, which every later call reuses. ProcessVoucher checks
' the app key, builds the headers and body, and posts. If the post failed with a TLS error,
' FallBackToProxy retries it through a proxy before the reply is decoded. Token status strings are
' mapped to an enum so that each operation can decide whether the returned status counts as
' success.
Imports EposDatabase
Imports EposWebComms

Public Class cGaltatiaRequests
    Implements IDisposable

    ''' <summary>
    ''' No case in ProcessVoucher maps eNONE, so for it the RequestType field is built from an empty
    ''' string and no status rule is applied afterwards.
    ''' </summary>
    Public Enum enumOperation
        eNONE = 0
        eValidate = 1
        eRedeem = 2
        eUnRedeem = 3
        eCancel = 4
    End Enum

    Private m_szAppPath As String
    ''' <summary>
    ''' Trimmed in the constructor; MakeURL appends endpoints to it after making sure it ends in
    ''' exactly one added slash.
    ''' </summary>
    Private m_szBaseURL As String
    ''' <summary>
    ''' Handed to the web request helper as TimeOutSeconds, so it is in seconds.
    ''' </summary>
    Private m_iTimeout As Integer
    ''' <summary>
    ''' Each non-empty key becomes one part of the Authorization header, and m_szAppKey must also
    ''' contain at least four hyphens before ProcessVoucher sends anything.
    ''' </summary>
    Private m_szAppKey_Token As String
    Private m_szAppKey As String
    Private m_objThisEcr As cECRRec

    ''' <summary>
    ''' Created once in the constructor with this instance's location, terminal, timeout and company
    ''' code, then reused by every ProcessVoucher call.
    ''' </summary>
    Private m_objWebRequests As cWebRequest = Nothing
    Private m_szLocation As String
    Private m_szCompanyCode As String
    ''' <summary>
    ''' Sent as SupplierCode only when non-empty after trimming.
    ''' </summary>
    Private m_szSupplierCode As String
    Private m_szVersionString As String = String.Empty

    ''' <summary>
    ''' Returned by ProcessVoucher; callers must test m_bError, because m_lTransactionResponseCode
    ''' stays 0 when the call fails before any reply is decoded.
    ''' </summary>
    Public Class cProcessVoucherResult
        Public m_bError As Boolean
        Private m_szError As String
        Public m_szTransID As String
        Public m_szLastName As String
        Public m_szReferenceNo As String
        ''' <summary>
        ''' Local time as day/month/four-digit year and 24-hour time, with every field but the year
        ''' zero-padded to two digits.
        ''' </summary>
        Public m_szTransDateTime As String

        Public m_lTransactionResponseCode As Long
        ''' <summary>
        ''' Stays Nothing when the reply has no RequestId entries or when an error stops decoding.
        ''' </summary>
        Public m_arrTokens() As cTokenDetails
        ''' <summary>
        ''' Holds the single token's value, or the sum of all token values when the reply has
        ''' several.
        ''' </summary>
        Public m_dTotalValue As Double = 0.0
        Public m_szTokenStatus As String = String.Empty

        ''' <summary>
        ''' Returns an empty string in place of Nothing, so callers can test Length without a null
        ''' check.
        ''' </summary>
        Public Property ErrorString() As String
            Get
                If m_szError Is Nothing Then Return String.Empty
                Return m_szError
            End Get
            Set(ByVal value As String)
                m_szError = value
            End Set
        End Property
        Public Class cTokenDetails
            Public m_szRequestId As String
            Public m_szTokenCode As String
            Public m_szProductCode As String
            Public m_szResponseCode As String
            Public m_szReferenceNo As String
            Public m_szTokenStatus As String
            Public m_szTokenStatusDate As String
            Public m_szTokenExpiryDate As String
            Public m_dTokenValue As Double
            Public m_szLastname As String
            Public m_szPostcode As String

            Public Enum eTokenStatus
                eUnknown = 0
                eRedeemed = 1
                eCancelled = 2
                eActive = 3
                eExpired = 4
                eNotFound = 5
            End Enum
            ''' <summary>
            ''' Matching ignores case, and any text not listed, Nothing or empty all give eUnknown;
            ''' for example "ACTIVE" gives eActive, but "not found" with a space gives eUnknown.
            ''' </summary>
            Public ReadOnly Property TokenStatus() As eTokenStatus
                Get
                    Dim eStatus As eTokenStatus = eTokenStatus.eUnknown

                    If Not m_szTokenStatus Is Nothing Then
                        Select Case m_szTokenStatus.ToLower
                            Case "redeemed" : eStatus = eTokenStatus.eRedeemed
                            Case "cancelled" : eStatus = eTokenStatus.eCancelled
                            Case "active" : eStatus = eTokenStatus.eActive
                            Case "expired" : eStatus = eTokenStatus.eExpired
                            Case "notfound" : eStatus = eTokenStatus.eNotFound
                            Case "" : eStatus = eTokenStatus.eUnknown
                        End Select
                    End If

                    Return eStatus

                End Get
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Replaces the caller's result only when the first attempt failed with a TLS error. It resends
    ''' the same method, URL, headers, body, content type and accept value recorded by that attempt
    ''' through ProxyRequest, using the global web service credentials and proxy details. A Nothing
    ''' result or any other failure is returned unchanged.
    ''' </summary>
    Private Sub FallBackToProxy(ByRef objRes As cWebRequest.cWebRequestResult)
        If objRes Is Nothing Then Return
        If objRes.m_bTLSError = False Then Return
        'fallback to a proxy request
        Call cLog.Log(m_szAppPath, cLog.eLogType.Galtatia, "Falling Back To Proxy")
        Dim objFW As New cEPOSFileImportRequests(m_szCompanyCode, m_szLocation, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, m_objThisEcr, m_szAppPath, m_szVersionString, gblOptions.objProxyDetails)
        objRes = objFW.ProxyRequest(objRes.m_szMethodUsed, objRes.m_szURLUsed, objRes.m_objHeaders, objRes.m_szDataToPostUsed, objRes.m_szContentTypeUsed, objRes.m_szAccecptUsed)
        ' The helper is needed only for this one call; its reply has already replaced objRes.
        objFW.Dispose()
        objFW = Nothing
        If objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            Call cLog.Log(m_szAppPath, cLog.eLogType.Galtatia, "Falling Back OK")
        Else
            Call cLog.Log(m_szAppPath, cLog.eLogType.Galtatia, "Falling Back Error " & objRes.m_szError)
        End If
    End Sub
    ''' <summary>
    ''' Builds a single Authorization header from query-style pairs joined by "&amp;", with the
    ''' token first: token "T" and key "K" give "appKeyToken=T&amp;appKey=K". When both are empty it
    ''' returns Nothing, and the request is sent with no extra headers.
    ''' </summary>
    Private Function MakeRequestHeaders() As cWebRequest.cHeaderInfo
        Dim szAuth As String = String.Empty
        Dim objHeaders As cWebRequest.cHeaderInfo = Nothing
        If m_szAppKey_Token.Length > 0 Then
            If szAuth.Length > 0 Then szAuth &= "&"
            szAuth &= "appKeyToken=" & m_szAppKey_Token
        End If
        If m_szAppKey.Length > 0 Then
            If szAuth.Length > 0 Then szAuth &= "&"
            szAuth &= "appKey=" & m_szAppKey
        End If
        If szAuth.Length > 0 Then
            objHeaders = New cWebRequest.cHeaderInfo
            objHeaders.AddHeader("Authorization", szAuth)
        End If

        Return objHeaders

    End Function

    ''' <summary>
    ''' For example, base "svc/api" and endpoint "v1.0/X" give "svc/api/v1.0/X", and a base that
    ''' already ends in "/" gets no second slash; a leading slash on the endpoint is not checked.
    ''' </summary>
    Private Function MakeURL(ByVal szEndPoint As String) As String
        Dim szBase As String = m_szBaseURL
        If Not szBase.EndsWith("/") Then szBase &= "/"
        szBase &= szEndPoint
        Return szBase
    End Function
    ''' <summary>
    ''' Key checks that fail return before any network call. An HTTP or transport failure sets the
    ''' error from the H1 text of the error body. Otherwise the JSON reply is decoded, and a
    ''' per-operation status rule runs when exactly one token came back.
    ''' </summary>
    Public Function ProcessVoucher(ByVal eOperation As cGaltatiaRequests.enumOperation, ByVal szVoucherCode As String) As cProcessVoucherResult


        Dim dtNow As DateTime = DateTime.Now()
        Dim objResult As New cProcessVoucherResult
        objResult.ErrorString = String.Empty

        ' The same upper-cased GUID is sent as TransactionID and as the RequestId of the single
        ' token entry.
        objResult.m_szTransID = Guid.NewGuid.ToString().ToUpper
        objResult.m_szTransDateTime = dtNow.Day.ToString.PadLeft(2, "0"c) & "/" & dtNow.Month.ToString.PadLeft(2, "0"c) & "/" & dtNow.Year & " " &
           dtNow.Hour.ToString.PadLeft(2, "0"c) & ":" & dtNow.Minute.ToString.PadLeft(2, "0"c) & ":" & dtNow.Second.ToString.PadLeft(2, "0"c)

        ' Only the count of hyphens is checked, not their positions or the key length; a
        ' GUID-shaped key has four and passes, while "abc-def" has one and fails.
        If Not m_szAppKey Is Nothing Then
            If m_szAppKey.Length > 0 Then
                Dim iLastPart As Integer = 0
                For Each c As String In m_szAppKey
                    If c = "-" Then iLastPart += 1
                Next
                If iLastPart < 4 Then
                    objResult.m_bError = True
                    objResult.ErrorString = "AppKey Should Be In The Format Of 7FXXXXX-CXXX-4XXX-RXXX-FXXXXXXXXXXX"
                End If
            Else
                objResult.m_bError = True
                objResult.ErrorString = "No AppKey"
            End If
        Else
            objResult.m_bError = True
            objResult.ErrorString = "No AppKey"
        End If


        ' Returning here skips headers and the network, leaving the token array Nothing.
        If objResult.m_bError = True Then Return objResult
        Dim objResp As cWebRequest.cWebRequestResult

        Dim objHeaders As cWebRequest.cHeaderInfo = MakeRequestHeaders()

        ' This local shadows the Visual Basic constant of the same name within this method, so the
        ' JSON body is built with bare line feeds.
        Dim vbCRLF As Char = Chr(10)

        Dim szOperation As String = String.Empty
        Select Case eOperation
            Case cGaltatiaRequests.enumOperation.eValidate : szOperation = "Validate"
            Case cGaltatiaRequests.enumOperation.eRedeem : szOperation = "Redeem"
            Case cGaltatiaRequests.enumOperation.eUnRedeem : szOperation = "UnRedeem"
            Case cGaltatiaRequests.enumOperation.eCancel : szOperation = "Cancel"
        End Select

        ' The body is assembled by hand as an object with TransactionID, TransactionDateTime,
        ' RequestType, an optional SupplierCode and a TokenDetailsList array holding one object
        ' with RequestId and TokenCode. Every field line before the list ends with a comma because
        ' TokenDetailsList always follows.
        Dim szData As String = String.Empty
        szData &= "{" & vbCRLF
        szData &= cUtilities.OutPutJsonLine("TransactionID", objResult.m_szTransID, True) & "," & vbCRLF
        szData &= cUtilities.OutPutJsonLine("TransactionDateTime", objResult.m_szTransDateTime, True) & "," & vbCRLF
        szData &= cUtilities.OutPutJsonLine("RequestType", szOperation, True) & "," & vbCRLF
        If m_szSupplierCode.Length > 0 Then
            szData &= cUtilities.OutPutJsonLine("SupplierCode", m_szSupplierCode, True) & "," & vbCRLF
        End If


        szData &= """TokenDetailsList"": ["
        szData &= "{" & vbCRLF
        szData &= cUtilities.OutPutJsonLine("RequestId", objResult.m_szTransID, True) & "," & vbCRLF
        szData &= cUtilities.OutPutJsonLine("TokenCode", szVoucherCode, True) & vbCRLF
        szData &= "}" & vbCRLF
        szData &= "]"
        szData &= "}"


        ' The URL is built again for the post below from the same endpoint, so the logged address
        ' matches the one used.
        Dim szReq As String = MakeURL("v1.0/TokenProcessorService/ManageToken")
        Call cLog.Log(m_szAppPath, cLog.eLogType.Galtatia, "Send To: " & szReq)
        Call cLog.Log(m_szAppPath, cLog.eLogType.Galtatia, "Data: " & szData)
        ' The header value is kept out of the log because it carries the app key and token.
        Call cLog.Log(m_szAppPath, cLog.eLogType.Galtatia, "Authorization: (hidden)")

        objResp = m_objWebRequests.DoPostRequest(MakeURL("v1.0/TokenProcessorService/ManageToken"), objHeaders, szData, "application/json", "application/json")
        ' This must run before the error check below because it can replace objResp; the check
        ' then applies to whichever attempt was kept.
        FallBackToProxy(objResp)
        ' Only eError counts as failure here; any other code falls through to JSON decoding.
        If objResp.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            Call cLog.Log(m_szAppPath, cLog.eLogType.Galtatia, "Response Error: " & objResp.m_szError & " Status: " & objResp.m_iStatusCode)
            objResult.m_bError = True
            objResult.ErrorString = cUtilities.getHTTPElement("H1", objResp.m_szError, True)
        Else
            Call cLog.Log(m_szAppPath, cLog.eLogType.Galtatia, "Response OK: " & objResp.m_szData & " Status: " & objResp.m_iStatusCode)

            Dim objJSON As New cJSONDecoderEx(objResp.m_szData)
            objJSON.Decode()
            ' An absent or empty TransactionResponseCode leads to -99 with "No Response Code". A
            ' code of 0 means success, and any other value is treated as a service error.
            If objJSON.GetString("TransactionResponseCode", "").Length > 0 Then
                objResult.m_lTransactionResponseCode = objJSON.GetLong("TransactionResponseCode", "")
                If objResult.m_lTransactionResponseCode = 0 Then
                    ' The count of RequestId entries decides how tokens are read. With one entry,
                    ' fields come from the path "TokenDetailsList". With several, they come from
                    ' "TokenDetailsList.1", "TokenDetailsList.2" and so on; for example, 3 entries
                    ' fill array slots 0 to 2 from paths .1 to .3.
                    Dim l As Integer = objJSON.MaxObjects("RequestId")
                    If l > 0 Then
                        If l = 1 Then
                            ReDim Preserve objResult.m_arrTokens(0)
                            objResult.m_arrTokens(0) = New cProcessVoucherResult.cTokenDetails
                            objResult.m_arrTokens(0).m_dTokenValue = objJSON.GetDouble("TokenValue", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szLastname = objJSON.GetString("Lastname", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szPostcode = objJSON.GetString("Postcode", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szProductCode = objJSON.GetString("ProductCode", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szReferenceNo = objJSON.GetString("ReferenceNo", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szRequestId = objJSON.GetString("RequestId", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szResponseCode = objJSON.GetString("ResponseCode", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szTokenCode = objJSON.GetString("TokenCode", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szTokenExpiryDate = objJSON.GetString("TokenExpiryDate", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szTokenStatus = objJSON.GetString("TokenStatus", "TokenDetailsList")
                            objResult.m_arrTokens(0).m_szTokenStatusDate = objJSON.GetString("TokenStatusDate", "TokenDetailsList")

                        Else

                            For iToken As Integer = 1 To l
                                ' ReDim Preserve grows the array by one slot on each pass and
                                ' keeps the entries already read.
                                ReDim Preserve objResult.m_arrTokens(iToken - 1)
                                objResult.m_arrTokens(iToken - 1) = New cProcessVoucherResult.cTokenDetails
                                objResult.m_arrTokens(iToken - 1).m_dTokenValue = objJSON.GetDouble("TokenValue", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szLastname = objJSON.GetString("Lastname", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szPostcode = objJSON.GetString("Postcode", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szProductCode = objJSON.GetString("ProductCode", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szReferenceNo = objJSON.GetString("ReferenceNo", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szRequestId = objJSON.GetString("RequestId", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szResponseCode = objJSON.GetString("ResponseCode", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szTokenCode = objJSON.GetString("TokenCode", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szTokenExpiryDate = objJSON.GetString("TokenExpiryDate", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szTokenStatus = objJSON.GetString("TokenStatus", "TokenDetailsList." & iToken)
                                objResult.m_arrTokens(iToken - 1).m_szTokenStatusDate = objJSON.GetString("TokenStatusDate", "TokenDetailsList." & iToken)
                            Next

                        End If
                    End If
                Else
                    ' The message is looked up first as ErrorMessage under ErrorDetails, then as a
                    ' top-level ErrorMessage, and finally falls back to the whole raw reply text.
                    objResult.m_bError = True
                    objResult.ErrorString = objJSON.GetString("ErrorMessage", "ErrorDetails")
                    If objResult.ErrorString.Length = 0 Then
                        objResult.ErrorString = objJSON.GetString("ErrorMessage", "")
                        If objResult.ErrorString.Length = 0 Then
                            objResult.ErrorString = objResp.m_szData
                        End If
                    End If
                End If
            Else
                objResult.m_lTransactionResponseCode = -99
                objResult.m_bError = True
                objResult.ErrorString = "No Response Code"
            End If

            ' These checks run only when decoding found no error; a Nothing or empty token array
            ' becomes "No Result".
            If objResult.m_bError = False Then
                If Not objResult.m_arrTokens Is Nothing Then
                    If objResult.m_arrTokens.Length > 0 Then
                        ' With exactly one token, the summary fields are copied from it. Validate
                        ' succeeds only on Active, Redeem only on Redeemed and UnRedeem only on
                        ' Active. Cancel and eNONE have no rule, so any status succeeds for them.
                        If objResult.m_arrTokens.Length = 1 Then
                            objResult.m_dTotalValue = objResult.m_arrTokens(0).m_dTokenValue
                            objResult.m_szTokenStatus = objResult.m_arrTokens(0).m_szTokenStatus
                            objResult.m_szLastName = objResult.m_arrTokens(0).m_szLastname
                            objResult.m_szReferenceNo = objResult.m_arrTokens(0).m_szReferenceNo

                            Select Case eOperation
                                Case cGaltatiaRequests.enumOperation.eValidate
                                    Select Case objResult.m_arrTokens(0).TokenStatus
                                        Case cGaltatiaRequests.cProcessVoucherResult.cTokenDetails.eTokenStatus.eActive
                                        Case cGaltatiaRequests.cProcessVoucherResult.cTokenDetails.eTokenStatus.eRedeemed
                                            objResult.m_bError = True
                                            objResult.ErrorString = "Voucher Already Redeemed"
                                        Case cGaltatiaRequests.cProcessVoucherResult.cTokenDetails.eTokenStatus.eNotFound
                                            objResult.m_bError = True
                                            objResult.ErrorString = "Invalid Voucher Code"
                                        Case Else
                                            objResult.m_bError = True
                                            ' Here ErrorString is the raw status text, which can
                                            ' be empty, whereas the Redeem and UnRedeem branches
                                            ' substitute a fixed message when it is empty.
                                            objResult.ErrorString = objResult.m_szTokenStatus
                                    End Select
                                Case cGaltatiaRequests.enumOperation.eRedeem
                                    Select Case objResult.m_arrTokens(0).TokenStatus
                                        Case cGaltatiaRequests.cProcessVoucherResult.cTokenDetails.eTokenStatus.eRedeemed
                                        Case Else
                                            objResult.m_bError = True
                                            objResult.ErrorString = objResult.m_szTokenStatus
                                            If objResult.ErrorString.Length = 0 Then
                                                objResult.ErrorString = "Failed To Redeem Voucher Unknown Error"
                                            End If
                                    End Select
                                Case cGaltatiaRequests.enumOperation.eUnRedeem
                                    Select Case objResult.m_arrTokens(0).TokenStatus
                                        Case cGaltatiaRequests.cProcessVoucherResult.cTokenDetails.eTokenStatus.eActive
                                        Case Else
                                            objResult.m_bError = True
                                            objResult.ErrorString = objResult.m_szTokenStatus
                                            If objResult.ErrorString.Length = 0 Then
                                                objResult.ErrorString = "Failed To Unredeem Voucher Unknown Error"
                                            End If
                                    End Select
                            End Select
                        Else
                            'total values
                            For Each objToken As cProcessVoucherResult.cTokenDetails In objResult.m_arrTokens
                                ' With several tokens, only the values are summed, so 5.0 and 2.5
                                ' give 7.5. No status rule runs, and the status, last name and
                                ' reference summary fields stay unset.
                                objResult.m_dTotalValue += objToken.m_dTokenValue
                            Next
                        End If
                    Else
                        objResult.ErrorString = "No Result"
                        objResult.m_bError = True
                    End If
                Else
                    objResult.ErrorString = "No Result"
                    objResult.m_bError = True
                End If
            End If
        End If

        Return objResult

    End Function
    ''' <summary>
    ''' The URL, keys, supplier code and location are trimmed, while the company code and version
    ''' string are kept as given. objEcrRec is read for EcrNo here and is later passed to the proxy
    ''' fallback, so it must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal objEcrRec As cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal szAPIKey As String, ByVal szAppkeyToken As String,
                   ByVal szSupplierCode As String, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersionString As String)

        m_szAppPath = szAppPath
        ' Trim from Microsoft.VisualBasic returns an empty string for Nothing, so the later Length
        ' and EndsWith calls on these trimmed fields work even when the caller passes Nothing.
        m_szBaseURL = Trim(szURL)
        m_szAppKey_Token = Trim(szAppkeyToken)
        m_szAppKey = Trim(szAPIKey)
        m_iTimeout = iTimeout
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode
        m_szSupplierCode = Trim(szSupplierCode)
        m_szVersionString = szVersionString

        m_objThisEcr = objEcrRec

        ' These settings are applied once, and every request from this instance carries the same
        ' location, terminal, timeout and company code.
        m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = objEcrRec.EcrNo
        m_objWebRequests.TimeOutSeconds = m_iTimeout
        m_objWebRequests.CompanyCode = m_szCompanyCode


    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose call; disposing releases nothing beyond setting this flag.
    ''' </summary>
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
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
#End Region

End Class
