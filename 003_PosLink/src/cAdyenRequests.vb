' Sends card payment, refund and abort requests to a payment terminal through a synchronous JSON
' web endpoint, and turns each reply into a result object for the till. DoTransaction takes the
' next sequence number from the control table and builds the SaleToPOIRequest text in FormatJson.
' It posts that text with headers from MakeRequestHeaders to the address from MakeURL, then reads
' the reply with cSimpleJSONRead, decoding the URL-encoded AdditionalResponse through
' cAdditionalResponse. On success, FormatReturnObject fills amounts and card details, and
' FormatReceipts with ProcessReceipts turns the receipt arrays into cReceiptLine lists;
' OnPrintData is then raised with the result. The sequence number kept in m_lSeqNum is what
' CancelTransaction's abort message refers back to, so it names whichever payment DoTransaction
' last numbered.
#Region "Imports"
Imports EposDatabase.cUtilities
Imports EposDatabase.cSimpleJSONRead
Imports System.Xml.XPath
Imports EposDatabase
Imports EposWebComms

#End Region

#Region "Class cAdyenRequests"

Public Class cAdyenRequests

#Region "Variable Declarations"
#Region "Private Member Variables"
    ''' <summary>
    ''' Till record; its EcrNo goes into SaleID and into the Terminal setting of each web request
    ''' object.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szAppPath As String
    Private m_szBaseURL As String
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szVersionString As String
    Private m_szAPIKey As String
    Private m_szCompanyCode As String
    ''' <summary>
    ''' Sequence number of the current payment, drawn from the control table by DoTransaction.
    ''' ServiceID and the TransactionID field are built from it, and CancelTransaction reuses it to
    ''' name the payment it aborts.
    ''' </summary>
    Private m_lSeqNum As Long
    ''' <summary>
    ''' Terminal identifier sent as POIID; it is set on each DoTransaction call and then reused by
    ''' CancelTransaction and copied into the result object.
    ''' </summary>
    Private m_szTID As String
    ''' <summary>
    ''' Created in the constructor with the location, terminal, company and timeout settings, and
    ''' used for payment posts; CancelTransaction builds a separate instance with the same settings.
    ''' </summary>
    Private m_objWebRequests As cWebRequest = Nothing
    ''' <summary>
    ''' The two flags are combined with Or, so every log line written by this class carries both the
    ''' Debug and Communication types.
    ''' </summary>
    Private m_eLogType As cLog.eLogType = cLog.eLogType.Debug Or cLog.eLogType.Communication
#End Region

#Region "Public Member Variables"
    ''' <summary>
    ''' False from the start of DoTransaction until its post returns, whether the post succeeded or
    ''' not; it is set before the reply is parsed or checked.
    ''' </summary>
    Public m_bTransactionResultReceived As Boolean = False
#End Region

#End Region

#Region "Public Events"

    ''' <summary>
    ''' Raised at the end of DoTransaction, with eTransactionResult for failures and eMerchant
    ''' otherwise, carrying the same result object the caller receives.
    ''' </summary>
    Public Event OnPrintData(ByVal sender As Object, ByRef e As PrintEventArgs)
#End Region

#Region "Private Properties"
    ''' <summary>
    ''' Joins company code, location and till number with hyphens; for example, company "ABC",
    ''' location "LON" and till 4 give "ABC-LON-4".
    ''' </summary>
    Private ReadOnly Property SaleID As String
        Get
            Return m_szCompanyCode & "-" & m_szLocation & "-" & m_objThisEcr.EcrNo
        End Get
    End Property

    ''' <summary>
    ''' Builds the day and month of the local date, each padded to two digits, followed by the
    ''' sequence number padded to six. On 5 March with m_lSeqNum 42 this gives "0503000042". PadLeft
    ''' never truncates, so a seven-digit sequence gives eleven characters. The value is recomputed
    ''' on every read from the current date and the current m_lSeqNum.
    ''' </summary>
    Private ReadOnly Property ServiceID As String
        Get
            Return DateTime.Now.Day.ToString.PadLeft(2, "0") & DateTime.Now.Month.ToString.PadLeft(2, "0") & m_lSeqNum.ToString.PadLeft(6, "0")
        End Get
    End Property
#End Region

#Region "Public Methods "

    ''' <summary>
    ''' Builds the payment request text by string concatenation, so brace placement and comma choice
    ''' carry the whole structure. Inside each object, every field followed by another passes True
    ''' as the fourth AddJSONField argument and the last one passes False; hand-written braces then
    ''' close the object. Adding or moving a field means updating both the arguments and the braces.
    ''' </summary>
    Private Function FormatJson(ByVal bIsRefund As Boolean, ByVal szCurrency As String, ByVal dValue As Double, ByVal objDevice As cEFTDeviceRec) As String
        Dim szLine As String = String.Empty

        szLine &= "{""SaleToPOIRequest"":{"
        szLine &= """MessageHeader"":{"
        szLine &= AddJSONField("ProtocolVersion", "3.0", True, True)
        szLine &= AddJSONField("MessageClass", "Service", True, True)
        szLine &= AddJSONField("MessageCategory", "Payment", True, True)
        szLine &= AddJSONField("MessageType", "Request", True, True)
        szLine &= AddJSONField("SaleID", SaleID, True, True)
        szLine &= AddJSONField("ServiceID", ServiceID, True, True)
        szLine &= AddJSONField("POIID", m_szTID, True, False)
        szLine &= "},"
        szLine &= """PaymentRequest"":{"
        szLine &= """SaleData"":{"
        szLine &= """SaleTransactionID"":{"
        szLine &= AddJSONField("TransactionID", m_lSeqNum, True, True)
        ' The timestamp is UTC, formatted as year-month-day, a literal T, hours-minutes-seconds
        ' and a literal Z.
        szLine &= AddJSONField("TimeStamp", DateTime.UtcNow.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'"), True, False)
        szLine &= "}"
        ' Only sales carry SaleToAcquirerData, so the comma separating it from SaleTransactionID
        ' is written inside this branch; for a refund, SaleTransactionID alone closes SaleData.
        If bIsRefund = False Then
            szLine &= ","
            Dim szSaleToAcquirerData As String = "ReceiptHandler"
            ' Gratuity is asked on the terminal only when a device record is passed and its flag
            ' is set; a Nothing device gives plain "tenderOption=ReceiptHandler".
            If objDevice IsNot Nothing AndAlso objDevice.m_bPromptForGratuityOnPED Then
                szSaleToAcquirerData = "AskGratuity,ReceiptHandler"
            End If
            szLine &= AddJSONField("SaleToAcquirerData", "tenderOption=" & szSaleToAcquirerData, True, False)
        End If
        szLine &= "},"

        szLine &= """PaymentTransaction"":{"
        szLine &= """AmountsReq"":{"
        szLine &= AddJSONField("Currency", szCurrency, True, True)
        ' The amount is the only field in this request passed with False as the third argument.
        szLine &= AddJSONField("RequestedAmount", dValue, False, False)
        szLine &= "}"

        ' Closes PaymentTransaction; the comma after it is written only when a refund's
        ' PaymentData follows.
        szLine &= "}"

        If bIsRefund Then
            szLine &= "," & """PaymentData"":{"
            szLine &= AddJSONField("PaymentType", "Refund", True, False)
            szLine &= "}"
        End If

        ' These three braces close PaymentRequest, SaleToPOIRequest and the outer object, in that
        ' order.
        szLine &= "}"
        szLine &= "}"
        szLine &= "}"

        Return szLine
    End Function

    Public Sub ResetTimeout()
    End Sub

    ''' <summary>
    ''' Runs one payment or refund as a single blocking post and returns the parsed outcome.
    ''' OnPrintData is raised before returning, so handlers see the same object the caller gets.
    ''' </summary>
    Public Function DoTransaction _
                    (ByVal szTID As String, _
                     ByVal dValue As Double, _
                     ByVal szCurrency As String,
                     ByVal bIsRefund As Boolean,
                     ByVal objDevice As cEFTDeviceRec) As cDoTransactionResult

        ' Cleared first, so code reading this flag while the post is under way sees False for the
        ' new payment.
        m_bTransactionResultReceived = False

        cLog.Log(m_szAppPath, Me.m_eLogType, "Adyen DoTransaction Start")

        Dim objCtrl As EposDatabase.cControl = New EposDatabase.cControl
        ' Every call takes a fresh number, so a repeated transaction gets a new ServiceID and
        ' TransactionID.
        m_lSeqNum = objCtrl.NextNumber(EposDatabase.cControl.ControlTypes.eAdyenTxSequence)

        m_szTID = szTID

        Dim szData As String = FormatJson(bIsRefund, szCurrency, dValue, objDevice)
        cLog.Log(m_szAppPath, m_eLogType, "Adyen DoTransaction JSON Paydload: " & szData)

        Dim objHeaders As cWebRequest.cHeaderInfo = MakeRequestHeaders()
        ' An empty endpoint and query make MakeURL return the base address followed by "sync/".
        Dim objRes As cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(MakeURL("", String.Empty), objHeaders,
                                                                                     szData,
                                                                                     "application/json",
                                                                                     "application/connect.v1+json")
        ' Set as soon as the post returns, before any check of its error code or body.
        m_bTransactionResultReceived = True

        Dim JSON As New cSimpleJSONRead(objRes.m_szData)
        cLog.Log(m_szAppPath, m_eLogType, "In DoTransaction Data: " & objRes.m_szData)

        Dim objRet As cDoTransactionResult = New cDoTransactionResult
        ' Result is read from the PaymentResponse path. A reply shaped as an event notification
        ' has no such path, which is why the error test below also looks at EventDetails.
        objRet.m_szTransactionResult = JSON.GetString("SaleToPOIResponse.PaymentResponse.Response.Result")
        cLog.Log(m_szAppPath, m_eLogType, "Adyen DoTransaction Response: " & objRet.m_szTransactionResult)

        Dim objAdditionalResponse As New cAdditionalResponse
        ' The AdditionalResponse string is URL-encoded key=value pairs, unescaped as a whole
        ' before Decode splits it on & and =. If this throws, the error is logged and
        ' objAdditionalResponse keeps its empty defaults, so the fallbacks below still have values
        ' to read.
        Try
            objAdditionalResponse.Decode(Uri.UnescapeDataString(JSON.GetString("SaleToPOIResponse.PaymentResponse.Response.AdditionalResponse")))
        Catch ex As Exception
            cLog.Log(m_szAppPath, m_eLogType, "Adyen DoTransaction UnescapeDataString: " & ex.Message, cLog.SeverityLevel.eError)
        End Try

        ' A reply shaped as an EventNotification rather than a PaymentResponse is treated as a
        ' failure whenever its EventDetails text is not empty.
        Dim szTransactionEndResponse As String = JSON.GetString("SaleToPOIRequest.EventNotification.EventDetails")
        ' Three independent triggers lead to the error branch: a transport error from cWebRequest,
        ' a Result of exactly "Failure", or any event details.
        If (objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError) _
            OrElse (objRet.m_szTransactionResult = "Failure") _
            OrElse (szTransactionEndResponse.Length > 0) Then

            ' Check for error
            objRet.m_bError = True
            ' The error text is chosen in priority order: Errors, then RefusalReason, then the
            ' event details, then the transport error, then the Message field, which may itself be
            ' empty.
            If objAdditionalResponse.m_szErrors.Length > 0 Then
                objRet.m_szError = objAdditionalResponse.m_szErrors
            ElseIf objAdditionalResponse.m_szRefusalReason.Length > 0 Then
                objRet.m_szError = objAdditionalResponse.m_szRefusalReason
            ElseIf szTransactionEndResponse.Length > 0 Then
                ' Replacing "+" with a space keeps the length, so the index of "=" found in the
                ' unreplaced text still lines up; "message=Card+removed" yields "Card removed".
                ' Without an "=", IndexOf returns -1 and the whole text is kept.
                objRet.m_szError = szTransactionEndResponse.Replace("+", " ").Substring(szTransactionEndResponse.IndexOf("=") + 1)
            ElseIf (objRes.m_szError.Length > 0) Then
                objRet.m_szError = objRes.m_szError
            Else
                objRet.m_szError = objAdditionalResponse.m_szMessage
            End If

            cLog.Log(m_szAppPath, m_eLogType, "In DoTransaction Error: " & objRet.m_szError)

            ' Failure results skip FormatReturnObject and FormatReceipts, so amounts, card details
            ' and receipt lines stay at their defaults.
            RaiseEvent OnPrintData(Me, New PrintEventArgs(objRet, cAdyenRequests.enumReceiptType.eTransactionResult))

        Else

            ' FormatReturnObject and FormatReceipts write separate fields of objRet, so their
            ' relative order does not change the result.
            FormatReturnObject(JSON, objRet, objAdditionalResponse)
            FormatReceipts(JSON, objRet)

            ' The cashier and customer lines are both on this result object, even though the event
            ' names only eMerchant.
            RaiseEvent OnPrintData(Me, New PrintEventArgs(objRet, cAdyenRequests.enumReceiptType.eMerchant))

        End If

        Return objRet

    End Function

    ''' <summary>
    ''' Walks the PaymentReceipt array and routes each entry by DocumentQualifier: CashierReceipt
    ''' fills the merchant lines, CustomerReceipt fills the customer lines, and any other qualifier
    ''' is skipped. If the array is absent or empty, both line arrays stay Nothing. If a qualifier
    ''' appears twice, the later entry replaces the earlier one, because ProcessReceipts starts each
    ''' list afresh.
    ''' </summary>
    Protected Sub FormatReceipts(ByVal objDecoder As cSimpleJSONRead, _
                                 ByRef objRet As cDoTransactionResult)

        ' Single level.

        Dim iDocQualifier As cSimpleJSONRead.cFieldRec

        iDocQualifier = objDecoder.GetValue("SaleToPOIResponse.PaymentResponse.PaymentReceipt")

        If iDocQualifier IsNot Nothing Then
            If iDocQualifier.ArrayFields.Count > 0 Then
                For x As Long = 0 To iDocQualifier.ArrayFields.Count - 1
                    Dim strParam As String
                    ' The loop index is written into the path in bracket form to address one
                    ' element of the receipt array.
                    strParam = objDecoder.GetString("SaleToPOIResponse.PaymentResponse.PaymentReceipt[" & x & "].DocumentQualifier")
                    Select Case strParam
                        Case "CashierReceipt"
                            ProcessReceipts(objDecoder, objRet.m_arrMerchantReceiptLines, x)

                        Case "CustomerReceipt"
                            ProcessReceipts(objDecoder, objRet.m_arrCustomerReceiptLines, x)

                    End Select
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Replaces arrReceiptLines with one cReceiptLine per OutputText entry of receipt number
    ''' arrPos, in JSON order; the array is passed ByRef so the caller's field receives the new
    ''' array.
    ''' </summary>
    Protected Sub ProcessReceipts(ByVal objDecoder As cSimpleJSONRead, _
                                  ByRef arrReceiptLines() As cReceiptLine, _
                                  ByVal arrPos As Long)

        Dim objLine As cReceiptLine
        Dim iIndex As Integer
        Dim strTestLine As cSimpleJSONRead.cFieldRec

        ' First pass OutputContent check
        strTestLine = objDecoder.GetValue("SaleToPOIResponse.PaymentResponse.PaymentReceipt[" & arrPos & "].OutputContent.OutputText")

        If strTestLine IsNot Nothing Then
            If strTestLine.ArrayFields.Count > -1 Then

                ' Reset array
                arrReceiptLines = Nothing

                ' The array is reset to Nothing just above, so a repeated call replaces rather
                ' than appends. With zero entries this loop does not run and the array stays
                ' Nothing.
                For x As Integer = 0 To strTestLine.ArrayFields.Count - 1
                    ' Extract fields from json
                    objLine = New cReceiptLine
                    objLine.DecodeJSON(objDecoder, "SaleToPOIResponse.PaymentResponse.PaymentReceipt[" & arrPos & "].OutputContent.OutputText", x)

                    ' The first line creates a one-element array, and each later line grows it by
                    ' one with ReDim Preserve, which copies the existing lines; after three lines,
                    ' indexes 0 to 2 are filled.
                    If arrReceiptLines Is Nothing Then
                        iIndex = 0
                    Else
                        iIndex = arrReceiptLines.Length
                    End If

                    ReDim Preserve arrReceiptLines(iIndex)

                    arrReceiptLines(iIndex) = objLine
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies amounts and card data from the parsed reply and the decoded AdditionalResponse into
    ''' objRet; it is called only for replies that passed the error checks.
    ''' </summary>
    Protected Sub FormatReturnObject(ByVal objDecoder As cSimpleJSONRead, _
                                     ByRef objRet As cDoTransactionResult, _
                                     ByVal objAdditionalResponse As cAdditionalResponse)


        ' Gratuity
        ' Does the PED return a GratuityAmount field?
        Dim dTipAmount As Double = objDecoder.GetDouble("SaleToPOIResponse.PaymentResponse.PaymentResult.AmountsResp.TipAmount")
        ' TipAmount is in major units, while the AdditionalResponse gratuity values are minor
        ' units divided by 100, so "250" becomes 2.50. A TipAmount of zero or less falls through
        ' to those values, where posamountgratuityvalue wins over gratuityamount.
        If dTipAmount > 0 Then
            objRet.m_damountGratuity = dTipAmount
        Else
            If objAdditionalResponse.m_szAmountGratuityValue.Length > 0 Then
                objRet.m_damountGratuity = StringToDouble(objAdditionalResponse.m_szAmountGratuityValue) / 100
            Else
                objRet.m_damountGratuity = StringToDouble(objAdditionalResponse.m_szGratuityAmount) / 100
            End If
        End If

        ' Holds the Result text, the same value DoTransaction already stored in
        ' m_szTransactionResult.
        objRet.m_szRequestID = objDecoder.GetString("SaleToPOIResponse.PaymentResponse.Response.Result")
        objRet.m_szLocation = m_szLocation
        objRet.m_szTID = m_szTID

        ' Only a TipAmount from AmountsResp is subtracted: authorized 12.50 with a tip of 2.50
        ' gives a base of 10.00. A gratuity found only in AdditionalResponse leaves dTipAmount at
        ' 0, so the base equals the authorized amount.
        objRet.m_dAmountBase = objDecoder.GetDouble("SaleToPOIResponse.PaymentResponse.PaymentResult.AmountsResp.AuthorizedAmount") - dTipAmount
        objRet.m_szauthCode = objDecoder.GetString("SaleToPOIResponse.PaymentResponse.PaymentResult.PaymentAcquirerData.ApprovalCode")

        ' Converts minor units to major units, so "500" becomes 5.00.
        objRet.m_damountCashback = StringToDouble(objAdditionalResponse.m_szAmountCashbackValue) / 100

        objRet.CardSchemeName = objAdditionalResponse.m_szCardScheme

        ' Writes month then year, each padded to two digits: month "3" and year "24" give "0324",
        ' and two empty values give "0000".
        objRet.m_szdateOfStart = objAdditionalResponse.m_szStartMonth.PadLeft(2, "0") & objAdditionalResponse.m_szStartYear.PadLeft(2, "0")
        ' The expiry is taken exactly as the terminal sends it, without the padding applied to the
        ' start date.
        objRet.m_szdateOfExpiry = objDecoder.GetString("SaleToPOIResponse.PaymentResponse.PaymentResult.PaymentInstrumentData.CardData.SensitiveCardData.ExpiryDate")


        objRet.m_szcurrency = objAdditionalResponse.m_szAuthAmountCurrency

        objRet.m_szCardNo = objDecoder.GetString("SaleToPOIResponse.PaymentResponse.PaymentResult.PaymentInstrumentData.CardData.MaskedPan")

        objRet.m_szTransactionId = objDecoder.GetString("SaleToPOIResponse.PaymentResponse.PaymentResult.PaymentAcquirerData.AcquirerTransactionID.TransactionID")
        objRet.m_szReference = objAdditionalResponse.m_szPspReference

    End Sub

    ''' <summary>
    ''' Sends an abort for the payment last numbered by DoTransaction and reports only whether the
    ''' post itself failed; the reply body is never read.
    ''' </summary>
    Public Function CancelTransaction() As cCancelTransactionResult

        Dim objHeaders As cWebRequest.cHeaderInfo = MakeRequestHeaders()

        Dim objRes As cWebRequest.cWebRequestResult
        Dim objRet As New cCancelTransactionResult

        ' Uses its own cWebRequest, configured with the same location, terminal, company and
        ' timeout as m_objWebRequests.
        Dim objWebRequests As New cWebRequest(m_szAppPath, m_szVersionString)
        objWebRequests.Location = m_szLocation
        objWebRequests.Terminal = m_objThisEcr.EcrNo
        objWebRequests.CompanyCode = m_szCompanyCode
        objWebRequests.TimeOutSeconds = m_iTimeOut
        objWebRequests.CompanyCode = m_szCompanyCode

        Dim objCtrl As cControl = New cControl
        ' The abort message takes its own number into a local variable, leaving m_lSeqNum
        ' untouched so MessageReference below still names the payment.
        Dim lSeqNum As Long = objCtrl.NextNumber(EposDatabase.cControl.ControlTypes.eAdyenTxSequence)

        cLog.Log(m_szAppPath, Me.m_eLogType, "Adyen CancelTransaction Start")

        Dim szData As String = String.Empty

        szData &= "{""SaleToPOIRequest"":{"
        szData &= """MessageHeader"":{"
        szData &= AddJSONField("ProtocolVersion", "3.0", True, True)
        szData &= AddJSONField("MessageClass", "Service", True, True)
        szData &= AddJSONField("MessageCategory", "Abort", True, True)
        szData &= AddJSONField("MessageType", "Request", True, True)
        szData &= AddJSONField("SaleID", SaleID, True, True)
        ' Same day, month and six-digit layout as the ServiceID property, but built from the
        ' abort's own number.
        szData &= AddJSONField("ServiceID", DateTime.Now.Day.ToString.PadLeft(2, "0") & DateTime.Now.Month.ToString.PadLeft(2, "0") & lSeqNum.ToString.PadLeft(6, "0"), True, True)
        szData &= AddJSONField("POIID", m_szTID, True, False)
        szData &= "},"

        szData &= """AbortRequest"":{"
        ' Passing True as the fourth argument supplies the comma between AbortReason and the
        ' MessageReference object that follows.
        szData &= AddJSONField("AbortReason", "MerchantAbort", True, True)

        szData &= """MessageReference"":{"
        szData &= AddJSONField("MessageCategory", "Payment", True, True)
        szData &= AddJSONField("SaleID", SaleID, True, True)
        ' The ServiceID property, rebuilt from the last DoTransaction's m_lSeqNum and the current
        ' date, identifies the payment to abort.
        szData &= AddJSONField("ServiceID", ServiceID, True, False)
        szData &= "}"

        szData &= "}"
        szData &= "}"
        szData &= "}"

        cLog.Log(m_szAppPath, m_eLogType, "Adyen CancelTransaction JSON Payload: " & szData)
        objRes = objWebRequests.DoPostRequest(MakeURL("", String.Empty),
                                              objHeaders,
                                              szData,
                                              "application/json",
                                              "application/connect.v1+json")

        ' Only a transport error marks failure; any other reply counts as cancelled.
        If objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objRet.m_bError = True
            objRet.m_szError = objRes.m_szError
            cLog.Log(m_szAppPath, m_eLogType, "Adyen CancelTransaction Error: " & objRes.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "Adyen CancelTransaction Cancelled")
        End If

        Return objRet

    End Function


#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Sends the key in an X-API-Key header; the log records only whether a key is present, never
    ''' its value.
    ''' </summary>
    Private Function MakeRequestHeaders() As cWebRequest.cHeaderInfo
        Dim objHeaderInfo As New cWebRequest.cHeaderInfo
        objHeaderInfo.AddHeader("X-API-Key", m_szAPIKey)

        cLog.Log(m_szAppPath, m_eLogType, "Adyen DoTransaction API Key: " & If(String.IsNullOrEmpty(m_szAPIKey), "(none)", "(set)"))

        Return objHeaderInfo
    End Function

    ''' <summary>
    ''' Appends "/" if the base lacks one, then "sync/" and the endpoint, then "/" and the query
    ''' when one is given. Base "X" with an empty endpoint and query gives "X/sync/"; endpoint "a"
    ''' with query "b" gives "X/sync/a/b".
    ''' </summary>
    Private Function MakeURL(ByVal szEndPoint As String, ByVal szQuery As String) As String
        Dim szUrlString As String = m_szBaseURL

        If szUrlString.EndsWith("/") = False Then
            szUrlString &= "/"
        End If

        ' Add positional fields with / and query style fields with ?
        szUrlString &= "sync/" & szEndPoint
        If szQuery.Length > 0 Then
            szUrlString &= "/" & szQuery
        End If

        ' Log url here to avoid API Key being in the logs
        cLog.Log(m_szAppPath, m_eLogType, "Adyen DoTransaction Payment URL: " & szUrlString)

        Return szUrlString
    End Function
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Stores the settings and prepares the web request object used by DoTransaction. URL and
    ''' location are trimmed, so surrounding spaces never reach the address or SaleID.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, _
                   ByVal szAppPath As String, _
                   ByVal szURL As String, _
                   ByVal iTimeout As Integer, _
                   ByVal szAPIKey As String, _
                   ByVal szLocation As String, _
                   ByVal szCompanyCode As String, _
                   ByVal szVersionString As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        ' Timeouts below 140 seconds are raised to 140, so a setting of 30 becomes 140 while 200
        ' is kept as given.
        If iTimeout < 140 Then iTimeout = 140
        m_iTimeOut = iTimeout
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode
        m_szAPIKey = szAPIKey
        m_szVersionString = szVersionString

        m_objWebRequests = New cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode
    End Sub
#End Region

#Region "Public Classes"
    ''' <summary>
    ''' Passed to OnPrintData, pairing the transaction result with the kind of output to print.
    ''' </summary>
    Public Class PrintEventArgs
        Inherits System.EventArgs

        Public m_objRes As cDoTransactionResult
        Public m_eReceiptType As enumReceiptType

        Public Sub New(ByVal objRes As cDoTransactionResult, ByVal eReceiptType As enumReceiptType)
            m_objRes = objRes
            m_eReceiptType = eReceiptType
        End Sub
    End Class

    ''' <summary>
    ''' This class raises OnPrintData with eMerchant and eTransactionResult only.
    ''' </summary>
    Public Enum enumReceiptType
        enon = 0
        eMerchant = 1
        eCustomer = 2
        eTransactionResult = 3
    End Enum
#End Region

#Region "Public Structures"
    ''' <summary>
    ''' Filled by DoTransaction and FormatReturnObject; several fields, such as m_bDisableEvents and
    ''' m_damountTotal, are never set in this class and keep their defaults.
    ''' </summary>
    Public Class cDoTransactionResult
        Public m_bDisableEvents As Boolean
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szRequestID As String = ""
        Public m_szLocation As String = ""
        Public m_szTID As String = ""
        Public m_arrProcessedNotifications As Collections.Hashtable
        Public m_dAmountBase As Double
        Public m_bTransactionFinished As Boolean = False
        Public m_damountCashback As Double
        Public m_damountGratuity As Double
        Public m_damountTotal As Double
        Public m_szapplicationId As String = ""
        Public m_szapplicationLabel As String = ""
        Public m_szauthCode As String = ""
        Private m_szcardSchemeName As String = ""
        Public m_szcardHolderVerificationMethod As String = ""
        Public m_szcurrency As String = ""
        Public m_szdateOfExpiry As String = ""
        Public m_szdateOfStart As String = ""
        Public m_arrnotifications As New ArrayList
        Public m_szpaymentMethod As String = ""
        Public m_szprimaryAccountNumber As String = ""
        Public m_arrMerchantReceiptLines As cReceiptLine()
        Public m_arrCustomerReceiptLines As cReceiptLine()
        Public m_szTransactionId As String = ""
        Public m_szReference As String = ""
        Public m_szTransactionNumber As String = ""
        Public m_szTransactionResult As String = ""
        Public m_szTransactionTime As String = ""
        Public m_szTransactionType As String = ""
        Public m_szCardNo As String = ""

        ''' <summary>
        ''' The getter trims the stored value and maps Nothing to an empty string; the setter stores
        ''' the value as given.
        ''' </summary>
        Public Property CardSchemeName() As String
            Get
                If m_szcardSchemeName IsNot Nothing Then
                    Return Trim(m_szcardSchemeName)
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                m_szcardSchemeName = value
            End Set
        End Property
    End Class

    Public Class cCancelTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Class cPredefinedContent
        Public m_szTimeStamp As String = ""
        Public m_szTransactionID As String = ""
        Public m_szEvent As String = ""

        ''' <summary>
        ''' Splits the text on &amp; into key=value pairs, matching keys case-insensitively; an item
        ''' without exactly one "=", such as "a=b=c", is skipped. The event, status.info and result
        ''' keys all write m_szEvent, so the last one present wins.
        ''' </summary>
        Public Sub Decode(ByVal snData As String)
            Dim aArray() As String = snData.Split("&")
            For Each Item As String In aArray

                Dim objParam() As String = Item.Split("=")
                If objParam.Length = 2 Then
                    ' Parammeter=Value - switch based on parameter
                    Select Case objParam(0).ToLower
                        Case "timestamp"
                            m_szTimeStamp = objParam(1)
                        Case "transactionid"
                            m_szTransactionID = objParam(1)
                        Case "event"
                            m_szEvent = objParam(1)
                        Case "status.info"
                            m_szEvent = objParam(1)
                        Case "result"
                            m_szEvent = objParam(1)
                        Case Else
                            ' Ignore parameter not currently set here.
                    End Select
                End If
            Next

        End Sub
    End Class

    Public Class cAdditionalResponse
        Public m_szRefusalReason As String = ""
        Public m_szTid As String = ""
        Public m_szTransactionType As String = ""
        Public m_szGiftcardIndicator As String = ""
        Public m_szAmountGratuityValue As String = ""
        Public m_szIso8601TxDate As String = ""
        Public m_szposOriginalAmountValue As String = ""
        Public m_szOriginalAmountValue As String = ""
        Public m_szTxTime As String = ""
        Public m_szTxDate As String = ""
        Public m_szMerchantReference As String = ""
        Public m_szOriginalAmountCurrency As String = ""
        Public m_szAuthAmountCurrency As String = ""
        Public m_szMessage As String = ""
        Public m_szAmountCashbackValue As String = ""
        Public m_szAuthAmountValue As String = ""
        Public m_szCardScheme As String = ""
        Public m_szAID As String = ""
        Public m_szBackendGiftcardIndicator As String = ""
        Public m_szExpiryYear As String = ""
        Public m_szAcquirerResponseCode As String = ""
        Public m_szCardHolderName As String = ""
        Public m_szPaymentMethodVariant As String = ""
        Public m_szPspReference As String = ""
        Public m_szApplicationPreferredName As String = ""
        Public m_szCardType As String = ""
        Public m_szOffline As String = ""
        Public m_szPaymentMethod As String = ""
        Public m_szTc As String = ""
        Public m_szApplicationLabel As String = ""
        Public m_szCardIssueNumber As String = ""
        Public m_szCardSummary As String = ""
        Public m_szExpiryMonth As String = ""
        Public m_szMid As String = ""
        Public m_szTransactionReferenceNumber As String = ""
        Public m_szCardHolderVerificationMethodResults As String = ""
        Public m_szCardIssuerCountryId As String = ""
        Public m_szFundingSource As String = ""
        Public m_szPosEntryMode As String = ""
        Public m_szCardBin As String = ""
        Public m_szTransactionLanguage As String = ""
        Public m_szErrors As String = ""
        Public m_szGratuityAmount As String = ""
        Public m_szPosGratuityAmount As String = ""
        Public m_szStartYear As String = ""
        Public m_szStartMonth As String = ""

        ''' <summary>
        ''' Uses the same pair format as cPredefinedContent, and empty input leaves every field at
        ''' its empty default. Keys are lower-cased before matching, so "CardScheme" and
        ''' "cardscheme" fill the same field.
        ''' </summary>
        Public Sub Decode(ByVal snData As String)

            If snData.Length > 0 Then

                Dim aArray() As String = snData.Split("&")
                For Each Item As String In aArray

                    Dim objParam() As String = Item.Split("=")
                    If objParam.Length = 2 Then
                        ' Parammeter=Value - switch based on parameter
                        Select Case objParam(0).ToLower
                            ' This key is recognised but its value is discarded, as with
                            ' shoppercountry below.
                            Case "serviceid"

                            Case "refusalreason"
                                m_szRefusalReason = objParam(1)
                            Case "tid"
                                m_szTid = objParam(1)
                            Case "transactiontype"
                                m_szTransactionType = objParam(1)
                            ' Key and field names differ in places: this key fills
                            ' m_szposOriginalAmountValue, posoriginalamountvalue fills
                            ' m_szOriginalAmountValue, and posamountgratuityvalue fills
                            ' m_szAmountGratuityValue.
                            Case "posadditionalamounts.originalamountvalue"
                                m_szposOriginalAmountValue = objParam(1)
                            Case "giftcardindicator"
                                m_szGiftcardIndicator = objParam(1)
                            Case "posamountgratuityvalue"
                                m_szAmountGratuityValue = objParam(1)
                            Case "iso8601txdate"
                                m_szIso8601TxDate = objParam(1)
                            Case "posoriginalamountvalue"
                                m_szOriginalAmountValue = objParam(1)
                            Case "txtime"
                                m_szTxTime = objParam(1)
                            Case "txdate"
                                m_szTxDate = objParam(1)
                            Case "merchantreference"
                                m_szMerchantReference = objParam(1)
                            Case "posadditionalamounts.originalamountcurrency"
                                m_szOriginalAmountCurrency = objParam(1)
                            Case "posauthamountcurrency"
                                m_szAuthAmountCurrency = objParam(1)
                            Case "message"
                                m_szMessage = objParam(1)
                            Case "posamountcashbackvalue"
                                m_szAmountCashbackValue = objParam(1)
                            Case "posauthamountvalue"
                                m_szAuthAmountValue = objParam(1)
                            Case "cardscheme"
                                m_szCardScheme = objParam(1)
                            Case "aid"
                                m_szAID = objParam(1)
                            Case "backendgiftcardindicator"
                                m_szBackendGiftcardIndicator = objParam(1)
                            Case "expiryyear"
                                m_szExpiryYear = objParam(1)
                            Case "acquirerresponsecode"
                                m_szAcquirerResponseCode = objParam(1)
                            Case "cardholdername"
                                m_szCardHolderName = objParam(1)
                            Case "paymentmethodvariant"
                                m_szPaymentMethodVariant = objParam(1)
                            Case "pspreference"
                                m_szPspReference = objParam(1)
                            Case "applicationpreferredname"
                                m_szApplicationPreferredName = objParam(1)
                            Case "cardtype"
                                m_szCardType = objParam(1)
                            Case "offline"
                                m_szOffline = objParam(1)
                            Case "paymentmethod"
                                m_szPaymentMethod = objParam(1)
                            Case "tc"
                                m_szTc = objParam(1)
                            Case "applicationlabel"
                                m_szApplicationLabel = objParam(1)
                            Case "cardissuenumber"
                                m_szCardIssueNumber = objParam(1)
                            Case "cardsummary"
                                m_szCardSummary = objParam(1)
                            Case "expirymonth"
                                m_szExpiryMonth = objParam(1)
                            Case "mid"
                                m_szMid = objParam(1)
                            Case "transactionreferencenumber"
                                m_szTransactionReferenceNumber = objParam(1)
                            Case "cardholderverificationmethodresults"
                                m_szCardHolderVerificationMethodResults = objParam(1)
                            Case "cardissuercountryid"
                                m_szCardIssuerCountryId = objParam(1)
                            Case "fundingsource"
                                m_szFundingSource = objParam(1)
                            Case "posentrymode"
                                m_szPosEntryMode = objParam(1)
                            Case "cardbin"
                                m_szCardBin = objParam(1)
                            Case "transactionlanguage"
                                m_szTransactionLanguage = objParam(1)
                            Case "errors"
                                m_szErrors = objParam(1)
                            Case "gratuityamount"
                                m_szGratuityAmount = objParam(1)
                            Case "posadditionalamounts.gratuityamount"
                                m_szPosGratuityAmount = objParam(1)
                            Case "startyear"
                                m_szStartYear = objParam(1)
                            Case "startmonth"
                                m_szStartMonth = objParam(1)
                            Case "shoppercountry"

                            Case Else
                                ' Ignore parameter not currently set here.
                        End Select
                    End If
                Next

            End If

        End Sub
    End Class

    Public Class cReceiptLine
        Public m_sCharacterStyle As String = ""
        Public m_sCharacterWidth As String = ""
        Public m_sCharacterHeight As String = ""
        Public m_szType As String = ""
        Public m_szValue As String = ""
        Public m_szTitle As String = ""
        Public m_bEndOfLineFlag As Boolean
        Public m_bBold As Boolean
        Public m_bUnderline As Boolean
        Public m_bdblWidth As Boolean
        Public m_bdbldblHeight As Boolean

        ''' <summary>
        ''' Reads one OutputText entry at index x under szObjectID; a negative x leaves every field
        ''' at its default.
        ''' </summary>
        Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal szObjectID As String, ByVal x As Integer)

            ' OutputContent is a single level only.
            If x > -1 Then
                m_sCharacterStyle = objDecoder.GetString(szObjectID, x, "CharacterStyle")
                m_sCharacterWidth = objDecoder.GetString(szObjectID, x, "CharacterWidth")
                m_sCharacterHeight = objDecoder.GetString(szObjectID, x, "CharacterHeight")
                m_bEndOfLineFlag = objDecoder.GetBool(szObjectID, x, "EndOfLineFlag")
                ' The text is URL-unescaped first, then read below as &-separated name and value
                ' pairs.
                m_szValue = Uri.UnescapeDataString(objDecoder.GetString(szObjectID, x, "Text"))

                ' If using value=, Title:value spacing
                ' If using name= then name only.
                ' Other wise filler line

                Dim aArray() As String = m_szValue.Split("&")
                ' Text containing "value=" becomes a title and value pair:
                ' "name=Total&value=10.00" gives title "Total" and value ": 10.00". Keys here are
                ' compared case-sensitively, unlike in the Decode methods.
                If m_szValue.Contains("value=") Then
                    m_szType = "text"

                    For Each Item As String In aArray
                        Dim objParam() As String = Item.Split("=")
                        If objParam.Length = 2 Then
                            ' Parammeter=Value - switch based on parameter
                            Select Case objParam(0)
                                Case "name"
                                    m_szTitle = objParam(1)
                                Case "value"
                                    m_szValue = ": " & objParam(1)
                            End Select
                        End If
                    Next
                ElseIf m_szValue.Contains("name=") Then
                    ' Text with "name=" but no "value=" becomes a heading: the title is kept and
                    ' the value cleared, as with "name=MERCHANT COPY".
                    m_szType = "text"
                    m_szValue = ""
                    For Each Item As String In aArray
                        Dim objParam() As String = Item.Split("=")
                        If objParam.Length = 2 Then
                            ' Parammeter=Value - switch based on parameter
                            Select Case objParam(0)
                                Case "name"
                                    m_szTitle = objParam(1)
                            End Select
                        End If
                    Next
                Else
                    ' Any other text, including empty text, becomes a blank filler line.
                    m_szType = "filler"
                    m_szValue = ""
                    m_szTitle = ""

                End If

                ' The style is a single string, so a line is bold or underlined, never both.
                If m_sCharacterStyle = "Bold" Then
                    m_bBold = True
                ElseIf m_sCharacterStyle = "Underline" Then
                    m_bUnderline = True
                End If

                ' The width and height flags are independent, and each stays False unless its
                ' exact string matches.
                If m_sCharacterWidth = "DoubleWidth" Then
                    m_bdblWidth = True
                End If

                If m_sCharacterHeight = "DoubleHeight" Then
                    m_bdbldblHeight = True
                End If

            End If

        End Sub

    End Class

#End Region

End Class

#End Region
