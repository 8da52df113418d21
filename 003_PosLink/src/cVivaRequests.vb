' Talks to a voucher and money-card service for a point-of-sale terminal by posting SOAP-style XML
' envelopes, so it can check a card's balance, charge it and credit it back. Each operation first
' calls GetUserLogin. That method reuses a session token cached in a Shared field, or logs in
' again and caches the new token. The request is then posted with the token in the query string
' and as a bearer header. Service, XML and transport failures are reported through the m_bError
' and m_szError fields of small result classes. Transport failures pass through
' DecodeErrorResponse, which also expires the cached token on a 401 so the next call logs in
' afresh.
Imports System.Text
Imports System.Net
Imports System.Security
Imports EposDatabase
Imports EposWebComms

Public Class cVivaRequests
    Implements IDisposable

    ''' <summary>
    ''' Shared by every instance in the process, so one successful login serves all of them.
    ''' GetUserLogin reuses it only while it is unexpired and its URL, user name and password match
    ''' the calling instance's settings.
    ''' </summary>
    Private Shared m_objCurrentToken As cGetUserLoginResult = Nothing
    Private ReadOnly m_objThisEcr As cECRRec
    Private ReadOnly m_szAppPath As String
    ''' <summary>
    ''' Timeout in seconds, handed to the web request object in the constructor as TimeOutSeconds.
    ''' </summary>
    Private ReadOnly m_iTimeOut As Integer
    Private ReadOnly m_szLocation As String
    Private ReadOnly m_szCompanyCode As String
    ''' <summary>
    ''' Created once in the constructor and used for every POST this class makes.
    ''' </summary>
    Private ReadOnly m_objWebRequests As cWebRequest = Nothing
    Private ReadOnly m_szVersionString As String = String.Empty
    Private disposedValue As Boolean
    ''' <summary>
    ''' Log category passed to every cLog.Log call here, so all traffic for this service lands in
    ''' one log.
    ''' </summary>
    Private ReadOnly m_eLogID As cLog.eLogType = cLog.eLogType.VivaWallet
    ''' <summary>
    ''' Root for every request URL built by MakeURL; it is also part of the cache match for the
    ''' shared token.
    ''' </summary>
    Private ReadOnly m_szBaseURL As String
    ''' <summary>
    ''' The user name and password are both sent in the login body and compared against the cached
    ''' token. The constructor has already passed them through cUtilities.RemoveVBCRLf.
    ''' </summary>
    Private ReadOnly m_szUserName As String = String.Empty
    Private ReadOnly m_szPassword As String = String.Empty
    ''' <summary>
    ''' Sent as AWorkstationAK in the login envelope only.
    ''' </summary>
    Private ReadOnly m_szWorkstationAK As String = String.Empty


    ''' <summary>
    ''' No resources are released; the method only records that the instance was disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Joins the base URL and a path, adding a slash only when the base lacks one: base "svc" or
    ''' "svc/" with "IWsAPIUser" both give "svc/IWsAPIUser". An empty base returns an empty string
    ''' whatever szBit is.
    ''' </summary>
    Public Function MakeURL(szBit As String) As String
        Dim szReturn As String = m_szBaseURL

        If szReturn.Length > 0 Then
            If Not szReturn.EndsWith("/") Then szReturn &= "/"
            szReturn &= szBit
        End If
        Return szReturn
    End Function

    ''' <summary>
    ''' Returned by UseVoucher. On success m_dBalance holds the BALANCE the service reports after
    ''' the charge.
    ''' </summary>
    Public Class cUseVouchersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_dBalance As Decimal
        Public m_szCurrency As String = String.Empty
        Public m_szRef As String = String.Empty
    End Class

    ''' <summary>
    ''' Holds only an error flag and message.
    ''' </summary>
    Public Class cReverseVoucherResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Returned by CreditVoucher. Apart from the error fields, the shown code fills only
    ''' m_dBalance, from the service's reply.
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
    ''' Returned by CheckBalance, which fills the error fields, m_dBalance and m_szVoucherName (set
    ''' to the code that was looked up).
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
        ''' Amount already spent from the card: issued value minus current balance, clamped so it is
        ''' never negative.
        ''' </summary>
        Public ReadOnly Property ValueUsed As Decimal
            Get
                ' Issued 50 with balance 30 gives 20; a balance of 60 would give -10, which the
                ' next line turns into 0.
                Dim dReturn As Decimal = m_dIssuedValue - m_dBalance
                If dReturn < 0 Then dReturn = 0
                Return dReturn
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One login session. It is the value held in the shared cache, and its URL, user name and
    ''' password fields are compared to decide whether it can be reused.
    ''' </summary>
    Public Class cGetUserLoginResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szToken As String = String.Empty
        Public m_dtIssued As Date
        Public m_szURL As String
        Public m_iExpiresIn As Integer
        Public m_dtExpires As Date
        Public m_szUserName As String
        Public m_szPassWord As String
        Public m_szAWorkstationAK As String
        ''' <summary>
        ''' Carries the Authorization bearer header that every later money-card request sends.
        ''' </summary>
        Public m_objHeaders As cWebRequest.cHeaderInfo
    End Class

    ''' <summary>
    ''' Backdates the cached token's expiry by ten minutes rather than discarding it. The next
    ''' GetUserLogin then fails its Date.Now &lt; m_dtExpires test and logs in again.
    ''' </summary>
    Public Sub ResetToken()
        If m_objCurrentToken IsNot Nothing Then m_objCurrentToken.m_dtExpires = DateTime.Now.AddMinutes(-10)
    End Sub

    ''' <summary>
    ''' Returns the cached token when it is still valid for this URL and these credentials.
    ''' Otherwise it posts a UserLogin envelope, reads SESSIONID and the PRICELIST validity from the
    ''' reply, builds the bearer header and caches the result. Failures come back as a result with
    ''' m_bError set, never as a cached token.
    ''' </summary>
    Public Function GetUserLogin() As cGetUserLoginResult
        ' ===================================================================================
        '   If a valid user token already exists then return it
        ' ===================================================================================
        If m_objCurrentToken IsNot Nothing _
            AndAlso Date.Now < m_objCurrentToken.m_dtExpires _
            AndAlso m_objCurrentToken.m_szURL = m_szBaseURL _
            AndAlso m_objCurrentToken.m_szUserName = m_szUserName _
            AndAlso m_objCurrentToken.m_szPassWord = m_szPassword Then Return m_objCurrentToken

        ' ===================================================================================
        '   Somehow we need a new token, get one
        ' ===================================================================================
        Dim objResult As New cGetUserLoginResult With {.m_szError = String.Empty, .m_bError = False}

        ' ===================================================================================
        '   Get user login
        ' ===================================================================================
        Dim szURL As String = MakeURL("IWsAPIUser")

        Dim objStringBuilder As New StringBuilder
        objStringBuilder.Append("<soapenv:Envelope xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xmlns:xsd='http://www.w3.org/2001/XMLSchema' xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:urn='urn:WsAPIUserIntf-IWsAPIUser'>")
        objStringBuilder.Append("<soapenv:Header/>")
        objStringBuilder.Append("<soapenv:Body>")
        objStringBuilder.Append("<urn:UserLogin soapenv:encodingStyle='http://schemas.xmlsoap.org/soap/encoding/'>")
        ' The escaped password is kept in a variable so the log line can find that exact text and
        ' replace it with ***.
        Dim szPasswordXml As String = SecurityElement.Escape(m_szPassword)
        objStringBuilder.Append("<AWorkstationAK>" & SecurityElement.Escape(m_szWorkstationAK) & "</AWorkstationAK>")
        objStringBuilder.Append("<AUserName>" & SecurityElement.Escape(m_szUserName) & "</AUserName>")
        objStringBuilder.Append("<APassword>" & szPasswordXml & "</APassword>")
        objStringBuilder.Append("</urn:UserLogin>")
        objStringBuilder.Append("</soapenv:Body>")
        objStringBuilder.Append("</soapenv:Envelope>")

        Dim dtNow As Date = DateTime.Now
        ' Logs the full login envelope with the password masked and the key shown only as ***.
        cLog.Log(m_szAppPath, m_eLogID, "URL: " & szURL & " POST -> " & objStringBuilder.ToString.Replace("<APassword>" & szPasswordXml & "</APassword>", "<APassword>***</APassword>") & " ID " & m_szUserName & " Key ***")
        ' No header info is sent because no session exists yet; the credentials travel in the
        ' envelope body.
        Dim objWebRequestResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(sURL:=szURL, objHeaderInfo:=Nothing, szDataToPost:=objStringBuilder.ToString, szContentType:="application/xml")

        ' Any transport-level failure takes the Else branch, which clears the shared cache.
        If objWebRequestResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            ' The session id the login returns is masked, as the calls that use it mask it.
            cLog.Log(m_szAppPath, m_eLogID, "RESPONSE OK-> " & objWebRequestResult.m_iStatusCode & " Data: " & RegularExpressions.Regex.Replace(objWebRequestResult.m_szData, "(<SESSIONID[^>]*>)[^<]*", "$1***"))

            ' An empty body skips all parsing. The result then comes back unflagged with an empty
            ' token and is not cached.
            If objWebRequestResult.m_szData.Length > 0 Then
                Dim objDoc As New Xml.XmlDocument
                ' A parse failure sets m_bError, and both the ERROR scan and the token read below
                ' test that flag, so nothing more is read from the document.
                Try
                    objDoc.LoadXml(objWebRequestResult.m_szData)
                Catch ex As Exception
                    objResult.m_bError = True
                    objResult.m_szError = cUsrTxt.Txt("XML Error") & ": " & ex.Message
                End Try

                If Not objResult.m_bError AndAlso objDoc.GetElementsByTagName("ERROR") IsNot Nothing Then
                    For Each objNode As Xml.XmlNode In objDoc.GetElementsByTagName("ERROR")
                        ' An ERROR node counts as a failure only when its CODE is not "200" and
                        ' its TEXT is not "Success"; either marker alone passes. When several
                        ' nodes fail, the last one's TEXT becomes the message.
                        If cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="CODE") <> "200" AndAlso cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="TEXT") <> "Success" Then
                            objResult.m_szError = "Viva Response: " & cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="TEXT")
                            objResult.m_bError = True
                        End If
                    Next
                End If

                If Not objResult.m_bError Then
                    Dim objNode As Xml.XmlNodeList = objDoc.GetElementsByTagName("SESSIONID")
                    ' The token is the text of the first SESSIONID element.
                    If objNode IsNot Nothing Then objResult.m_szToken = objNode.Item(0).InnerText

                    objNode = objDoc.GetElementsByTagName("PRICELIST")
                    If objNode IsNot Nothing Then
                        ' Each PRICELIST overwrites the previous values, so the last one in the
                        ' reply decides the expiry and the AK.
                        For Each objNode2 As Xml.XmlNode In objNode
                            objResult.m_dtExpires = cUtilities.GetXMLValue(childNodes:=objNode2.ChildNodes, szFieldName:="VALIDTO")
                            objResult.m_dtIssued = cUtilities.GetXMLValue(childNodes:=objNode2.ChildNodes, szFieldName:="VALIDFROM")
                            objResult.m_szAWorkstationAK = cUtilities.GetXMLValue(childNodes:=objNode2.ChildNodes, szFieldName:="AK")
                        Next
                    End If
                    ' The issue time becomes the local time taken just before the POST, replacing
                    ' the VALIDFROM read above.
                    objResult.m_dtIssued = dtNow
                    ' Only the year difference counts. If the last VALIDTO falls three calendar
                    ' years after now, m_iExpiresIn is 3 and the token is held until now plus
                    ' three years, whatever the month and day of VALIDTO.
                    objResult.m_iExpiresIn = objResult.m_dtExpires.Year - dtNow.Year
                    objResult.m_dtExpires = dtNow.AddYears(objResult.m_iExpiresIn)
                    objResult.m_szUserName = m_szUserName
                    objResult.m_szPassWord = m_szPassword
                    objResult.m_szURL = m_szBaseURL
                    If objResult.m_objHeaders Is Nothing Then
                        objResult.m_objHeaders = New cWebRequest.cHeaderInfo
                    Else
                        objResult.m_objHeaders.ClearHeaders()
                    End If
                    ' The session id goes out both as this bearer header and as OvwSessionId in
                    ' the query string built by the calling methods.
                    objResult.m_objHeaders.AddHeader("Authorization", "Bearer " & objResult.m_szToken)

                    ' ===================================================================================
                    '      Save a copy for later access
                    ' ===================================================================================
                    m_objCurrentToken = objResult
                End If
            End If
        Else
            cLog.Log(m_szAppPath, m_eLogID, "RESPONSE ERROR-> " & objWebRequestResult.m_szError & " Stat: " & objWebRequestResult.m_iStatusCode & " Sec: " & objWebRequestResult.m_dSeconds)
            ' A failed login also drops any cached token, so every instance logs in again next
            ' time.
            m_objCurrentToken = Nothing
            objResult.m_bError = True
            ' The credentials are blanked so this failed result can never match the cache test at
            ' the top.
            objResult.m_szUserName = String.Empty
            objResult.m_szPassWord = String.Empty
            ' An empty voucher code is passed so that a 404 here gives the generic "Error (404)
            ' Not Found" text.
            DecodeErrorResponse(objWebRequestResult, objResult.m_bError, objResult.m_szError, "")
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Builds, without sending, the money-card envelope for szAction. "Payment" produces a
    ''' RecordMoneyCardUsage request and "Refund" a RecordMoneyCardRecharge request, each with the
    ''' amount and the card's MEDIACODE. Any other action yields an envelope whose Body is empty.
    ''' </summary>
    Public Function CreateRequest(szAction As String, dValue As Double, szSwipeCode As String) As String
        ' The swipe code is escaped once for XML and reused by both branches.
        Dim szMediaCodeXml As String = SecurityElement.Escape(szSwipeCode)
        Dim objStringBuilder As New StringBuilder
        objStringBuilder.Append("<soapenv:Envelope xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xmlns:xsd='http://www.w3.org/2001/XMLSchema' xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:urn='urn:WsAPIMoneyCardIntf-IWsAPIMoneyCard' xmlns:ovw7='http://omniticket.network/ovw7'>")
        objStringBuilder.Append("<soapenv:Header/>")
        objStringBuilder.Append("<soapenv:Body>")

        If szAction = "Payment" Then
            objStringBuilder.Append("<urn:RecordMoneyCardUsage soapenv:encodingStyle='http://schemas.xmlsoap.org/soap/encoding/'>")
            objStringBuilder.Append("<ovw7:RECORDMONEYCARDUSAGEREQ>")
            ' The Double is turned into text with invariant formatting, so 12.5 is always
            ' written as "12.5" whatever the current culture.
            objStringBuilder.Append("<AMOUNT>" & dValue.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</AMOUNT>")
            objStringBuilder.Append("<SEARCH>")
            objStringBuilder.Append("<MEDIACODE>" & szMediaCodeXml & "</MEDIACODE>")
            objStringBuilder.Append("</SEARCH>")
            objStringBuilder.Append("</ovw7:RECORDMONEYCARDUSAGEREQ>")
            objStringBuilder.Append("</urn:RecordMoneyCardUsage>")
        ElseIf szAction = "Refund" Then
            objStringBuilder.Append("<urn:RecordMoneyCardRecharge soapenv:encodingStyle='http://schemas.xmlsoap.org/soap/encoding/'>")
            objStringBuilder.Append("<ovw7:RECORDMONEYCARDRECHARGEREQ>")
            ' Uses the same invariant formatting as the Payment branch, so a decimal comma from
            ' the local culture never reaches the service.
            objStringBuilder.Append("<AMOUNT>" & dValue.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</AMOUNT>")
            objStringBuilder.Append("<SEARCH>")
            objStringBuilder.Append("<MEDIACODE>" & szMediaCodeXml & "</MEDIACODE>")
            objStringBuilder.Append("</SEARCH>")
            objStringBuilder.Append("</ovw7:RECORDMONEYCARDRECHARGEREQ>")
            objStringBuilder.Append("</urn:RecordMoneyCardRecharge>")
        End If

        objStringBuilder.Append("</soapenv:Body>")
        objStringBuilder.Append("</soapenv:Envelope>")
        Return objStringBuilder.ToString
    End Function

    ''' <summary>
    ''' Reads the card's current balance with a ReadMoneyCardOperation request. It needs a valid
    ''' token first; a login failure is copied into the result and nothing is posted.
    ''' </summary>
    Public Function CheckBalance(szVoucherCode As String) As cCheckVouchersResult
        Dim objResult As New cCheckVouchersResult With {.m_szError = String.Empty, .m_bError = False}

        ' ===================================================================================
        '    Get token
        ' ===================================================================================
        Dim objToken As cGetUserLoginResult = GetUserLogin()
        If objToken.m_bError Then
            objResult.m_bError = True
            objResult.m_szError = objToken.m_szError
            Return objResult
        End If

        ' The session id is part of the query string. The log line below rebuilds the URL with ***
        ' in its place, so the id is never written to the log.
        Dim szURL As String = MakeURL("IWsAPIMoneyCard?OvwSessionId=" & objToken.m_szToken)
        cLog.Log(m_szAppPath, m_eLogID, "URL: " & MakeURL("IWsAPIMoneyCard?OvwSessionId=***") & " GET Bearer ***")

        Dim objStringBuilder As New StringBuilder
        objStringBuilder.Append("<soapenv:Envelope xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xmlns:xsd='http://www.w3.org/2001/XMLSchema' xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:urn='urn:WsAPIMoneyCardIntf-IWsAPIMoneyCard'>")
        objStringBuilder.Append("<soapenv:Header/>")
        objStringBuilder.Append("<soapenv:Body>")
        objStringBuilder.Append("<urn:ReadMoneyCardOperation soapenv:encodingStyle='http://schemas.xmlsoap.org/soap/encoding/'>")
        objStringBuilder.Append("<ReadMoneyCardOperationReq xsi:type='ovw7:READMONEYCARDOPERATIONREQ' xmlns:ovw7='http://omniticket.network/ovw7'>")
        objStringBuilder.Append("<SEARCH xsi:type='ovw7:TICKETINPUTSEARCH'>")
        objStringBuilder.Append("<MEDIACODE xsi:type='xsd:string'>" & SecurityElement.Escape(szVoucherCode) & "</MEDIACODE>")
        objStringBuilder.Append("</SEARCH>")
        objStringBuilder.Append("</ReadMoneyCardOperationReq>")
        objStringBuilder.Append("</urn:ReadMoneyCardOperation>")
        objStringBuilder.Append("</soapenv:Body>")
        objStringBuilder.Append("</soapenv:Envelope>")

        ' ===================================================================================
        '    Request balance
        ' ===================================================================================
        Dim objWebRequestResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(sURL:=szURL, objHeaderInfo:=objToken.m_objHeaders, szDataToPost:=objStringBuilder.ToString, szContentType:="application/xml")

        If objWebRequestResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, m_eLogID, "RESPONSE OK-> " & objWebRequestResult.m_iStatusCode & " Data: " & objWebRequestResult.m_szData)
            If objWebRequestResult.m_szData.Length > 0 Then
                Dim objDoc As New Xml.XmlDocument
                Try
                    objDoc.LoadXml(objWebRequestResult.m_szData)
                Catch ex As Exception
                    objResult.m_bError = True
                    objResult.m_szError = cUsrTxt.Txt("XML Error") & ": " & ex.Message
                End Try
                '=====================================================================================
                '    Check error code
                '=====================================================================================
                If Not objResult.m_bError AndAlso objDoc.GetElementsByTagName("ERROR") IsNot Nothing Then
                    ' The same ERROR rule as at login applies: a node fails only when CODE is not
                    ' "200" and TEXT is not "Success".
                    For Each objNode As Xml.XmlNode In objDoc.GetElementsByTagName("ERROR")
                        If cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="CODE") <> "200" AndAlso cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="TEXT") <> "Success" Then
                            objResult.m_szError = "Viva Response: " & cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="TEXT")
                            objResult.m_bError = True
                        End If
                    Next
                End If
                '=====================================================================================
                '    Get balance 
                '=====================================================================================
                If Not objResult.m_bError AndAlso objDoc.GetElementsByTagName("MONEYCARD") IsNot Nothing Then
                    ' When the reply holds several MONEYCARD elements, the last one's BALANCE is
                    ' kept.
                    For Each objNode As Xml.XmlNode In objDoc.GetElementsByTagName("MONEYCARD")
                        objResult.m_dBalance = cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="BALANCE")
                    Next
                End If
            End If
            ' Set whenever the transport succeeded, even when the service reported an error or the
            ' body was empty.
            objResult.m_szVoucherName = szVoucherCode
        Else
            ' The voucher code is passed so that a 404 names the code that was looked up.
            DecodeErrorResponse(objWebRequestResult, objResult.m_bError, objResult.m_szError, szVoucherCode)
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Charges dValue to the card through the "Payment" envelope from CreateRequest and returns the
    ''' BALANCE the service reports afterwards. Like CheckBalance, it returns the login error
    ''' without posting when no token can be had.
    ''' </summary>
    Public Function UseVoucher(szVoucherCode As String, dValue As Double) As cUseVouchersResult
        Dim objResult As New cUseVouchersResult With {.m_szError = String.Empty, .m_bError = False}

        ' ===================================================================================
        '    Get token
        ' ===================================================================================
        Dim objToken As cGetUserLoginResult = GetUserLogin()
        If objToken.m_bError Then
            objResult.m_bError = True
            objResult.m_szError = objToken.m_szError
            Return objResult
        End If

        ' ===================================================================================
        '    Record voucher usage
        ' ===================================================================================
        Dim szURL As String = MakeURL("IWsAPIMoneyCard?OvwSessionId=" & objToken.m_szToken)
        Dim szRequest As String = CreateRequest(szAction:="Payment", dValue:=dValue, szSwipeCode:=szVoucherCode)

        ' The request body, including the voucher code, is logged in full; only the session id and
        ' bearer value are masked.
        cLog.Log(m_szAppPath, m_eLogID, "URL: " & MakeURL("IWsAPIMoneyCard?OvwSessionId=***") & " POST -> " & szRequest & " Bearer ***")
        Dim objWebRequestResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(sURL:=szURL, objHeaderInfo:=objToken.m_objHeaders, szDataToPost:=szRequest, szContentType:="application/xml")

        If objWebRequestResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, m_eLogID, "RESPONSE OK-> " & objWebRequestResult.m_iStatusCode & " Data: " & objWebRequestResult.m_szData)
            If objWebRequestResult.m_szData.Length > 0 Then
                Dim objDoc As New Xml.XmlDocument
                Try
                    objDoc.LoadXml(objWebRequestResult.m_szData)
                Catch ex As Exception
                    objResult.m_bError = True
                    objResult.m_szError = cUsrTxt.Txt("XML Error") & ": " & ex.Message
                End Try
                '=====================================================================================
                '    Check error code
                '=====================================================================================
                If Not objResult.m_bError AndAlso objDoc.GetElementsByTagName("ERROR") IsNot Nothing Then
                    For Each objNode As Xml.XmlNode In objDoc.GetElementsByTagName("ERROR")
                        If cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="CODE") <> "200" AndAlso cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="TEXT") <> "Success" Then
                            objResult.m_szError = "Viva Response: " & cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="TEXT")
                            objResult.m_bError = True
                        End If
                    Next
                End If

                If Not objResult.m_bError Then
                    Dim objNode As Xml.XmlNodeList = objDoc.GetElementsByTagName("MONEYCARD")
                    If objNode IsNot Nothing Then
                        For Each objNode2 As Xml.XmlNode In objNode
                            ' The remaining balance is read from the last MONEYCARD element in the
                            ' reply.
                            objResult.m_dBalance = cUtilities.GetXMLValue(childNodes:=objNode2.ChildNodes, szFieldName:="BALANCE")
                        Next
                    End If
                End If
            End If
        Else
            DecodeErrorResponse(objWebRequestResult, objResult.m_bError, objResult.m_szError, szVoucherCode)
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Credits dValue back to the card through the "Refund" envelope, which the service receives as
    ''' a recharge. The method follows the same token, post, error-scan and balance-read steps as
    ''' UseVoucher.
    ''' </summary>
    Public Function CreditVoucher(szVoucherCode As String, dValue As Double) As cCreditVouchersResult
        Dim objResult As New cCreditVouchersResult With {.m_szError = String.Empty, .m_bError = False}

        ' ===================================================================================
        '    Get token
        ' ===================================================================================
        Dim objToken As cGetUserLoginResult = GetUserLogin()
        If objToken.m_bError Then
            objResult.m_bError = True
            objResult.m_szError = objToken.m_szError
            Return objResult
        End If

        ' ===================================================================================
        '    Issue credit
        ' ===================================================================================
        Dim szURL As String = MakeURL("IWsAPIMoneyCard?OvwSessionId=" & objToken.m_szToken)
        ' A credit reuses CreateRequest with the "Refund" action.
        Dim szRequest As String = CreateRequest(szAction:="Refund", dValue:=dValue, szSwipeCode:=szVoucherCode)

        cLog.Log(m_szAppPath, m_eLogID, "URL: " & MakeURL("IWsAPIMoneyCard?OvwSessionId=***") & " POST -> " & szRequest & " Bearer ***")
        Dim objWebRequestResult As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(sURL:=szURL, objHeaderInfo:=objToken.m_objHeaders, szDataToPost:=szRequest, szContentType:="application/xml")

        If objWebRequestResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, m_eLogID, "RESPONSE OK-> " & objWebRequestResult.m_iStatusCode & " Data: " & objWebRequestResult.m_szData)
            If objWebRequestResult.m_szData.Length > 0 Then
                Dim objDoc As New Xml.XmlDocument
                Try
                    objDoc.LoadXml(objWebRequestResult.m_szData)
                Catch ex As Exception
                    objResult.m_bError = True
                    objResult.m_szError = cUsrTxt.Txt("XML Error") & ": " & ex.Message
                End Try
                '=====================================================================================
                '    Check error code
                '=====================================================================================
                If Not objResult.m_bError AndAlso objDoc.GetElementsByTagName("ERROR") IsNot Nothing Then
                    For Each objNode As Xml.XmlNode In objDoc.GetElementsByTagName("ERROR")
                        If cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="CODE") <> "200" AndAlso cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="TEXT") <> "Success" Then
                            objResult.m_szError = "Viva Response: " & cUtilities.GetXMLValue(childNodes:=objNode.ChildNodes, szFieldName:="TEXT")
                            objResult.m_bError = True
                        End If
                    Next
                End If

                If Not objResult.m_bError Then
                    Dim objNode As Xml.XmlNodeList = objDoc.GetElementsByTagName("MONEYCARD")
                    If objNode IsNot Nothing Then
                        For Each objNode2 As Xml.XmlNode In objNode
                            ' After the recharge, the balance is taken from the last MONEYCARD
                            ' element.
                            objResult.m_dBalance = cUtilities.GetXMLValue(childNodes:=objNode2.ChildNodes, szFieldName:="BALANCE")
                        Next
                    End If
                End If
            End If
        Else
            DecodeErrorResponse(objWebRequestResult, objResult.m_bError, objResult.m_szError, szVoucherCode)
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Turns a failed transport result into the caller's error flag and text through its ByRef
    ''' parameters, and logs the status and elapsed seconds. A 401 expires the shared token by way
    ''' of ResetToken. A 404 with code "ABC" reports "Voucher Code ABC Not Found", and a 404 with an
    ''' empty code gives the generic message; any other status passes the transport's own error text
    ''' through.
    ''' </summary>
    Private Sub DecodeErrorResponse(objRes As cWebRequest.cWebRequestResult, ByRef bError As Boolean, ByRef szError As String, szVoucherCode As String)
        cLog.Log(m_szAppPath, m_eLogID, "RESPONSE ERROR-> " & objRes.m_szError & " Stat: " & objRes.m_iStatusCode & " Sec: " & objRes.m_dSeconds)
        bError = True
        If objRes.m_iStatusCode = HttpStatusCode.Unauthorized Then ResetToken()
        If objRes.m_iStatusCode = HttpStatusCode.NotFound Then
            If szVoucherCode.Length > 0 Then
                szError = "Voucher Code " & szVoucherCode & " Not Found"
            Else
                szError = "Error (404) Not Found"
            End If
        Else
            szError = objRes.m_szError
        End If
    End Sub

    ''' <summary>
    ''' Copies the settings into read-only fields and builds the one web request object every call
    ''' uses. objThisEcr must not be Nothing, because its EcrNo is read for the Terminal setting.
    ''' </summary>
    Public Sub New(objThisEcr As cECRRec, szAppPath As String, iTimeout As Integer, szLocation As String, szCompanyCode As String, szUserName As String, szPassword As String, szURL As String, szVersionString As String, szAWorkstationAK As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_iTimeOut = iTimeout
        ' The user name, password and workstation AK are passed through cUtilities.RemoveVBCRLf
        ' before they are stored, so the values compared with the cache and written into the login
        ' envelope are the processed ones.
        m_szUserName = cUtilities.RemoveVBCRLf(szUserName)
        m_szPassword = cUtilities.RemoveVBCRLf(szPassword)
        m_szWorkstationAK = cUtilities.RemoveVBCRLf(szAWorkstationAK)
        m_szLocation = szLocation

        m_szBaseURL = szURL
        m_szCompanyCode = szCompanyCode
        m_szVersionString = szVersionString

        ' ===================================================================================
        '    Create a web request object
        ' ===================================================================================
        m_objWebRequests = New cWebRequest(szAppPath:=m_szAppPath, szVersionString:=m_szVersionString) With {.DisableRedirect = False, .Location = m_szLocation, .Terminal = m_objThisEcr.EcrNo, .CompanyCode = m_szCompanyCode, .TimeOutSeconds = m_iTimeOut}

    End Sub

End Class
