' Sends payment, order-completion, loyalty-credit and location-setting requests to a remote REST
' service, building each JSON body by string concatenation through AddJSONField and reading
' replies with cSimpleJSONRead. Each public method builds a request, sends it through the
' DoPepperGetRequest, DoPepperPOSTRequest or DoPepperPUTRequest helpers, and reports the outcome
' in a result object's m_bError and m_szError fields rather than by throwing. SendPaymentToPepper
' runs in two steps: it opens an order unless the caller already has one, then posts a transaction
' against that order. CompletePepperTransaction later PUTs the finished order with its basket.
' Shared state comes from the rest of the partial class: LocationID, TerminalID, PepperURL,
' m_iEcrNo, the API credentials and the shared m_objWebRequests. Failed replies pass through
' GetJsonError to pull out readable text.
Imports EposWebComms.cWebRequest
Imports System.IO
Imports System.Text
Imports PosLink.cPepperRequests
Imports EposDatabase.cSimpleJSONRead

Partial Public Class cPepperRequests

    Implements IDisposable

    'Multiple Tills So Use This As Unique EcrNo

    Public Function SendPaymentToPepper(ByVal szUserID As String, ByVal ePayType As eNumPaymentType, ByVal dTotalToPay As Double, szPepperRef As String) As cPepperRequests.cMakePepperPaymentResult

        FixUserId(szUserID)

        Dim objPayResult As New cPepperRequests.cMakePepperPaymentResult
        Dim szShortCode As String
        Dim szData As String
        Dim eResult As EposWebComms.cWebRequest.cWebRequestResult
        Dim objFN As New EposDatabase.cControl

        ' The short code is the next control counter padded to six digits, followed by this till's
        ' number padded to three. For example, counter 42 on till 7 gives "000042007". PadLeft
        ' never truncates, so a counter above 999999 produces a longer code.
        szShortCode = objFN.NextNumber(EposDatabase.cControl.ControlTypes.ePepperTxNo).ToString
        szShortCode = szShortCode.PadLeft(6, "0")
        szShortCode = szShortCode & (m_iEcrNo.ToString.PadLeft(3, "0"))

        ' A null reference is treated as empty. This keeps the Length test below safe and makes
        ' "no reference" mean "create a new order".
        If szPepperRef Is Nothing Then
            szPepperRef = String.Empty
        End If

        objPayResult.OrderID = szPepperRef

        ' Rounds to two places before the value is sent. Math.Round uses banker's rounding at
        ' exact midpoints by default, so 2.125 becomes 2.12.
        dTotalToPay = Math.Round(dTotalToPay, 2)

        ' A new OPEN order is created only when the caller supplied no order reference. A supplied
        ' reference goes straight to the payment step with that id.
        If objPayResult.OrderID.Length = 0 Then

            szData = String.Empty
            szData &= "{"

            ' The body comes out as {"locationId": "...","scenario": "PAYATPOS","shortCode":
            ' "...","state": "OPEN"}. Every field except the last carries a trailing comma, so the
            ' object closes validly.
            szData &= AddJSONField("locationId", LocationID, True) & ","
            szData &= AddJSONField("scenario", "PAYATPOS", True) & ","

            If szShortCode.Length > 0 Then
                szData &= AddJSONField("shortCode", szShortCode, True) & ","
            End If

            szData &= AddJSONField("state", "OPEN", True)
            szData &= "}"

            eResult = DoPepperPOSTRequest("users/" & szUserID & "/orders", szData, EposDatabase.cLog.eLogType.ePepperLog)

            If eResult.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then

                ' The new order id is taken from the reply. If the reply has no orderId, OrderID
                ' stays empty and the check below turns that into an error.
                Dim objR As New EposDatabase.cSimpleJSONRead(eResult.m_szData)
                Dim objField As EposDatabase.cSimpleJSONRead.cFieldRec

                objField = objR.GetValue("orderId")
                If Not objField Is Nothing Then objPayResult.OrderID = objField.StringValue

            Else
                ' The raw transport error text is kept here. The payment step below instead passes
                ' its error through GetJsonError.
                objPayResult.m_bError = True
                objPayResult.m_szError = eResult.m_szError

            End If

        End If

        ' Catches a successful order POST whose reply held no orderId. Without it, the payment
        ' step would post a transaction with an empty orderId.
        If objPayResult.m_bError = False AndAlso objPayResult.OrderID.Length = 0 Then
            objPayResult.m_bError = True
            objPayResult.m_szError = "Failed To Get Orderid"
        End If

        'Payment Part Now
        If objPayResult.m_bError = False Then

            szData = String.Empty
            szData &= "{"

            szData &= AddJSONField("locationId", LocationID, True) & ","

            If TerminalID.Length > 0 Then
                szData &= AddJSONField("registerId", TerminalID, True) & ","
            End If

            szData &= AddJSONField("orderId", objPayResult.OrderID, True) & ","


            ' The amount is written unquoted as a JSON number. Invariant culture keeps the decimal
            ' point as "." whatever the till's locale, so 12.5 is sent as 12.5, never 12,5.
            szData &= AddJSONField("value", dTotalToPay.ToString(System.Globalization.CultureInfo.InvariantCulture), False) & ","

            ' A pay type matching none of these cases adds no paymentType field. The commas stay
            ' valid because shortCode always follows.
            Select Case ePayType
                Case eNumPaymentType.eAPP
                    szData &= AddJSONField("paymentType", "APP", True) & ","
                Case eNumPaymentType.eCASH
                    szData &= AddJSONField("paymentType", "CASH", True) & ","
                Case eNumPaymentType.eCARD
                    szData &= AddJSONField("paymentType", "CARD", True) & ","
            End Select

            ' Reuses the short code sent with the order, so the order and its transaction carry
            ' the same code.
            szData &= AddJSONField("shortCode", szShortCode, True)
            szData &= "}"


            eResult = DoPepperPOSTRequest("users/" & szUserID & "/transactions", szData, EposDatabase.cLog.eLogType.ePepperLog)

            If eResult.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then

                ' Each reply field is copied into the result only when present. Absent fields
                ' leave the result's defaults, and OrderID is overwritten only if the reply echoes
                ' one.
                Dim objReader As New EposDatabase.cSimpleJSONRead(eResult.m_szData)
                Dim objField As EposDatabase.cSimpleJSONRead.cFieldRec

                objField = objReader.GetValue("tenantid")
                If Not objField Is Nothing Then objPayResult.m_szTenantId = objField.StringValue

                objField = objReader.GetValue("userid")
                If Not objField Is Nothing Then objPayResult.m_szUserId = objField.StringValue

                objField = objReader.GetValue("orderId")
                If Not objField Is Nothing Then objPayResult.OrderID = objField.StringValue

                objField = objReader.GetValue("userfullname")
                If Not objField Is Nothing Then objPayResult.m_szFullName = objField.StringValue

                objField = objReader.GetValue("locationid")
                If Not objField Is Nothing Then objPayResult.m_szLocationId = objField.StringValue

                objField = objReader.GetValue("registerid")
                If Not objField Is Nothing Then objPayResult.m_szRegisterId = objField.StringValue

                objField = objReader.GetValue("totalprice")
                If Not objField Is Nothing Then objPayResult.m_dTotalPrice = objField.DoubleValue

                objField = objReader.GetValue("totaltax")
                If Not objField Is Nothing Then objPayResult.m_dTotalTax = objField.DoubleValue

                objField = objReader.GetValue("totalpayment")
                If Not objField Is Nothing Then objPayResult.m_dTotalPayment = objField.DoubleValue

                objField = objReader.GetValue("totaltopay")
                If Not objField Is Nothing Then objPayResult.m_dTotalToPay = objField.DoubleValue

                objField = objReader.GetValue("loyaltyearned")
                If Not objField Is Nothing Then objPayResult.m_loyaltyEarned = objField.LongValue

                objField = objReader.GetValue("date")
                If Not objField Is Nothing Then objPayResult.m_dtDate = objField.DateValue

                objField = objReader.GetValue("_id")
                If Not objField Is Nothing Then objPayResult.m_szID = objField.StringValue

                objField = objReader.GetValue("type")
                If Not objField Is Nothing Then objPayResult.m_szType = objField.StringValue

                objField = objReader.GetValue("state")
                If Not objField Is Nothing Then objPayResult.m_szState = objField.StringValue

                objField = objReader.GetValue("updated")
                If Not objField Is Nothing Then objPayResult.m_dtUpdated = objField.DateValue

                objField = objReader.GetValue("created")
                If Not objField Is Nothing Then objPayResult.m_dtCreated = objField.DateValue

                objField = objReader.GetValue("paymenttype")
                If Not objField Is Nothing Then objPayResult.m_szPaymentType = objField.StringValue

                objField = objReader.GetValue("shortcode")
                If Not objField Is Nothing Then objPayResult.m_szShortCode = objField.StringValue

                objField = objReader.GetValue("loyaltyBurned")
                If Not objField Is Nothing Then objPayResult.m_loyaltyBurned = objField.LongValue

                If objReader.UnReadFields > 0 Then
                    Threading.Thread.Sleep(0)
                End If
            Else
                objPayResult.m_bError = True
                ' GetJsonError pulls the "message" text out of an error body, such as a
                ' service-unavailable reply, so the caller sees a readable reason.
                objPayResult.m_szError = GetJsonError(eResult.m_szError)

            End If

        End If

        Return objPayResult

    End Function

    ''' <summary>
    ''' Marks an order COMPLETED by PUTting its total and, when given, its basket items and
    ''' redemptions to orders/{id}. The result carries only an error flag and text, with no reply
    ''' fields read.
    ''' </summary>
    Public Function CompletePepperTransaction(szUserID As String, szOrderID As String, arrItems As cPepperBasket(), arrRedeemItems As Hashtable, dTotalToPay As Decimal, dRedeemVal As Decimal) As cPepperRequests.cCompletePepperTransactionResult


        Dim objResult As New cPepperRequests.cCompletePepperTransactionResult
        Dim szData As String
        Dim eResult As EposWebComms.cWebRequest.cWebRequestResult
        FixUserId(szUserID)

        szData = String.Empty
        szData &= "{"

        ' A Decimal is formatted with invariant culture and written unquoted as a JSON number.
        szData &= AddJSONField("totalPrice", dTotalToPay.ToString(System.Globalization.CultureInfo.InvariantCulture), False) & ","

        szData &= AddJSONField("state", "COMPLETED", True)

        ' A basket is sent only when the array has elements. Null entries are skipped, and
        ' bItemAdded puts ", " only between items actually written, so skipped nulls leave no
        ' stray commas.
        If Not arrItems Is Nothing AndAlso arrItems.Length > 0 Then

            szData &= ","

            ' With bString False, AddJSONField writes "[" raw, giving "basket": [. The matching
            ' AddJSONField("", "]", False) writes a bare "]" because an empty field name omits the
            ' key.
            szData &= AddJSONField("basket", "[", False)
            Dim bItemAdded As Boolean = False
            For iCnt As Integer = 0 To arrItems.Length - 1
                If Not arrItems(iCnt) Is Nothing Then
                    If bItemAdded Then
                        szData &= ", "
                    End If
                    bItemAdded = True
                    szData &= "{"
                    szData &= AddJSONField("id", arrItems(iCnt).m_szID, True) & ","
                    szData &= AddJSONField("category", arrItems(iCnt).m_szCat, True) & ","
                    szData &= AddJSONField("title", arrItems(iCnt).m_szTitle, True) & ","
                    ' Any nonzero discount, negative included, marks the item as using loyalty.
                    ' The Boolean arrives as "True" or "False" and AddJSONField lowercases it into
                    ' a JSON boolean.
                    If arrItems(iCnt).m_dDiscount <> 0 Then
                        szData &= AddJSONField("useLoyalty", True, False)
                    Else
                        szData &= AddJSONField("useLoyalty", False, False)
                    End If

                    ' Modifiers form a nested array inside the item object. The comma goes before
                    ' it because the useLoyalty field above ends without one. Separators are
                    ' placed by index, so the last modifier has none.
                    If Not arrItems(iCnt).m_arrMods Is Nothing AndAlso arrItems(iCnt).m_arrMods.Length > 0 Then
                        szData &= ","
                        szData &= AddJSONField("modifiers", "[", False)
                        For iModCnt As Integer = 0 To arrItems(iCnt).m_arrMods.Length - 1
                            szData &= "{"
                            szData &= AddJSONField("title", arrItems(iCnt).m_arrMods(iModCnt).m_szTitle, True) & ","
                            szData &= AddJSONField("option", arrItems(iCnt).m_arrMods(iModCnt).m_szOptions, True)
                            szData &= "}"
                            If iModCnt <> arrItems(iCnt).m_arrMods.Length - 1 Then
                                szData &= ", "
                            End If
                        Next
                        szData &= AddJSONField("", "]", False)
                    End If

                    szData &= "}"
                End If
            Next
            szData &= AddJSONField("", "]", False)

            ' This block sits inside the basket check, so redemptions are sent only when the
            ' basket has items. Only Hashtable values are used, cast to cPepperRedeemBasket.
            ' Hashtable order is unspecified, so iRedCnt counts entries to leave the comma off
            ' whichever comes last.
            If Not arrRedeemItems Is Nothing AndAlso arrRedeemItems.Count > 0 Then

                szData &= ","
                szData &= AddJSONField("redemptions", "[", False)
                Dim iRedCnt As Integer = 0
                For Each objKey As DictionaryEntry In arrRedeemItems
                    Dim objRed As cPepperRedeemBasket
                    objRed = objKey.Value
                    szData &= "{"
                    szData &= AddJSONField("awardId", objRed.m_szAwardID, True) & ","
                    szData &= AddJSONField("token", objRed.m_szToken, True) & ","
                    szData &= AddJSONField("quantity", objRed.m_iQty, False)
                    szData &= "}"
                    If iRedCnt <> arrRedeemItems.Count - 1 Then
                        szData &= ", "
                    End If
                    iRedCnt += 1
                Next
                szData &= AddJSONField("", "]", False)
            End If

        End If

        szData &= "}"

        If szOrderID.Length Then
        End If
        ' The order id is appended directly to the path, so it must be non-null and already
        ' path-safe.
        eResult = DoPepperPUTRequest("orders/" & szOrderID, szData, EposDatabase.cLog.eLogType.ePepperLog)

        ' On failure, a GET of the same order is issued so its current state is written to the log
        ' by DoPepperGetRequest's LogResult. The reported error text is the PUT's.
        If eResult.m_eErrorCode <> cWebRequestResult.eNumErrorCodes.eNoError Then

            Dim eRes As cWebRequestResult
            eRes = DoPepperGetRequest("orders/" & szOrderID, EposDatabase.cLog.eLogType.ePepperLog)

            objResult.m_bError = True
            objResult.m_szError = GetJsonError(eResult.m_szError)
        End If

        Return objResult

    End Function


    ''' <summary>
    ''' Builds the body for a loyalty-only APP transaction. totalPrice and totalToPay both carry
    ''' dTotalToPay, and totalTax and totalPayment are fixed at 0. For example, lTxnNo 5, used 100,
    ''' gained 20 and total 0 give {"paymentType": "APP","shortCode": "5","locationId":
    ''' "...","totalPrice": 0,"totalTax": 0,"totalPayment": 0,"totalToPay": 0,"loyaltyBurned":
    ''' 100,"registerId": "...","loyaltyEarned": 20}.
    ''' </summary>
    Private Function MakePepperTransPostData(lTxnNo As Long, lLoyaltyUsedPoints As Long, lLoyaltyGainedPoints As Long, dTotalToPay As Double) As cPepperRequests.cMakePepperTransPostDataResult

        Dim objRes As New cPepperRequests.cMakePepperTransPostDataResult

        If objRes.m_bError = False Then

            dTotalToPay = Math.Round(dTotalToPay, 2)

            objRes.m_szData &= "{"

            objRes.m_szData &= AddJSONField("paymentType", "APP", True) & ","

            ' A shortCode is included only for a positive number. Callers are expected to have
            ' turned a missing id into 1 or an error beforehand.
            If lTxnNo > 0 Then
                objRes.m_szData &= AddJSONField("shortCode", lTxnNo.ToString, True) & ","
            End If


            objRes.m_szData &= AddJSONField("locationId", LocationID, True) & ","

            objRes.m_szData &= AddJSONField("totalPrice", dTotalToPay.ToString(System.Globalization.CultureInfo.InvariantCulture), False) & ","
            objRes.m_szData &= AddJSONField("totalTax", 0, False) & ","
            objRes.m_szData &= AddJSONField("totalPayment", 0, False) & ","
            objRes.m_szData &= AddJSONField("totalToPay", dTotalToPay.ToString(System.Globalization.CultureInfo.InvariantCulture), False) & ","

            objRes.m_szData &= AddJSONField("loyaltyBurned", lLoyaltyUsedPoints, False) & ","

            ' registerId is included only when a terminal id is configured, matching the payment
            ' body in SendPaymentToPepper.
            If TerminalID.Length > 0 Then
                objRes.m_szData &= AddJSONField("registerId", TerminalID, True) & ","
            End If

            objRes.m_szData &= AddJSONField("loyaltyEarned", lLoyaltyGainedPoints, False)
            objRes.m_szData &= "}"

        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Returns one "name": value fragment. Callers pass numbers and Booleans, which become strings
    ''' on the call. Neither szField nor szVal may be Nothing in the branches that read them,
    ''' because .Length and .Replace would throw.
    ''' </summary>
    Private Function AddJSONField(ByVal szField As String, ByVal szVal As String, ByVal bString As Boolean, Optional ByVal bAddComma As Boolean = False) As String

        Dim szData As String = String.Empty

        If bString Then

            ' Double quotes are removed, not escaped, so the value cannot close the JSON string
            ' early. For example, Bob "B" Smith is sent as "Bob B Smith".
            szVal = szVal.Replace(Chr(34), "")


            If szField.Length > 0 Then
                szData &= Chr(34) & szField & Chr(34)
                szData &= ": "
            End If

            szData &= Chr(34) & szVal & Chr(34)

        Else

            ' Any casing of true or false becomes the lowercase JSON literal. Every other raw
            ' value, such as a number, "[" or "]", is written exactly as given.
            If szVal.ToLower = "true" Then
                szVal = "true"
            End If

            If szVal.ToLower = "false" Then
                szVal = "false"
            End If

            ' An empty field name writes only the value. This is how the closing "]" of an array
            ' is emitted without a key.
            If szField.Length > 0 Then
                szData &= Chr(34) & szField & Chr(34)
                szData &= ": "
            End If

            szData &= szVal

        End If

        ' bAddComma puts the separator for a following field after this one.
        If bAddComma Then szData &= ","

        Return szData

    End Function

    ''' <summary>
    ''' Posts a zero-value transaction that records loyalty points used and gained against the user.
    ''' The transaction id string becomes the shortCode.
    ''' </summary>
    Public Function PepperEndTransactionDetails(ByVal lLoyaltyGained As Long, ByVal lLoyaltyUsed As Long, szTransID As String, szUserID As String) As cPepperEndTransactionDetailsResult

        Dim objRes As New cPepperEndTransactionDetailsResult
        Dim eRES As cWebRequestResult

        Dim lTransID As Long = -1

        If szTransID Is Nothing Then
            szTransID = String.Empty
        End If

        FixUserId(szUserID)

        ' CLng throws on non-numeric text, which is caught as -1. CLng rounds fractional text, so
        ' "12.6" becomes 13.
        If szTransID.Length > 0 Then
            Try
                lTransID = CLng(szTransID)
            Catch ex As Exception
                lTransID = -1
            End Try
        End If

        ' Traced cases: "0" parses to 0 and is bumped to 1. An empty string, unparseable text or
        ' "-5" leaves a value below 0, which is reported as "Failed To Get Transaction ID". "12"
        ' passes unchanged.
        If lTransID < 1 AndAlso objRes.m_bError = False Then
            If lTransID > -1 Then
                lTransID += 1
            Else
                objRes.m_bError = True
                objRes.m_szError = "Failed To Get Transaction ID"
            End If
        End If

        If objRes.m_bError = False Then

            Dim objPostDataRes As cPepperRequests.cMakePepperTransPostDataResult
            ' A total of 0 is passed, so the posted totals are all zero and only the loyalty
            ' fields carry data.
            objPostDataRes = MakePepperTransPostData(lTransID, lLoyaltyUsed, lLoyaltyGained, 0)
            If objPostDataRes.m_bError = False Then

                eRES = DoPepperPOSTRequest("users/" & szUserID & "/transactions", objPostDataRes.m_szData, EposDatabase.cLog.eLogType.ePepperLog)
                If eRES.m_eErrorCode <> cWebRequestResult.eNumErrorCodes.eNoError Then
                    objRes.m_bError = True
                    objRes.m_szError = GetJsonError(eRES.m_szError)
                End If

            Else
                objRes.m_bError = True
                objRes.m_szError = objPostDataRes.m_szError
            End If

        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Reads the location's orderingEnabled setting. If the reply lacks that field, m_eStatus keeps
    ''' the result object's default and no error is flagged.
    ''' </summary>
    Public Function GetOrderActiveStatus() As cPepperRequests.cGetOrderActiveStatusResult

        Dim objRes As New cPepperRequests.cGetOrderActiveStatusResult
        Dim eRes As cWebRequestResult

        eRes = DoPepperGetRequest("locations/" & LocationID & "/settings?settingIds=orderingEnabled", EposDatabase.cLog.eLogType.ePepperLog)
        If eRes.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then

            Dim objR As New EposDatabase.cSimpleJSONRead(eRes.m_szData)
            Dim objF As EposDatabase.cSimpleJSONRead.cFieldRec

            objF = objR.GetValue("orderingEnabled")
            If Not objF Is Nothing Then
                If CBool(objF.BoolValue) Then
                    objRes.m_eStatus = cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus.eActive
                Else
                    objRes.m_eStatus = cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus.eDisabled
                End If
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = eRes.m_szError

        End If

        Return objRes

    End Function

    ''' <summary>
    ''' The PUT body is a bare JSON literal, true or false, rather than an object. A status matching
    ''' neither case sends an empty body. On success the requested status is echoed back without
    ''' re-reading the setting.
    ''' </summary>
    Public Function SetOrderActiveStatus(ByVal eStatus As cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus) As cPepperRequests.cGetOrderActiveStatusResult

        Dim objRes As New cPepperRequests.cGetOrderActiveStatusResult
        Dim szData As String = String.Empty
        Dim eRES As cWebRequestResult

        Select Case eStatus
            Case cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus.eActive
                szData &= "true"
            Case cPepperRequests.cGetOrderActiveStatusResult.eActiveStatus.eDisabled
                szData &= "false"
        End Select

        eRES = DoPepperPUTRequest("locations/" & LocationID & "/settings/orderingEnabled?update=false", szData, EposDatabase.cLog.eLogType.ePepperLog)

        If eRES.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
            objRes.m_eStatus = eStatus
        Else
            objRes.m_bError = True
            objRes.m_szError = eRES.m_szError
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Matching is case-insensitive through ToLower. An unrecognised value maps to eNONE, while a
    ''' missing field leaves the default and flags no error.
    ''' </summary>
    Public Function GetBusyLevel() As cPepperRequests.cGetBusyLevelResult

        Dim objRes As New cPepperRequests.cGetBusyLevelResult
        Dim eRES As cWebRequestResult

        eRES = DoPepperGetRequest("locations/" & LocationID & "/settings?settingIds=busyness", EposDatabase.cLog.eLogType.ePepperLog)
        If eRES.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then

            Dim objR As New EposDatabase.cSimpleJSONRead(eRES.m_szData)
            Dim objF As EposDatabase.cSimpleJSONRead.cFieldRec

            objF = objR.GetValue("busyness")
            If Not objF Is Nothing Then
                Select Case objF.StringValue.ToLower
                    Case "busy"
                        objRes.m_eLevel = cPepperRequests.cGetBusyLevelResult.eBusyLevel.eBusy
                    Case "quiet"
                        objRes.m_eLevel = cPepperRequests.cGetBusyLevelResult.eBusyLevel.eQuiet
                    Case "standard"
                        objRes.m_eLevel = cPepperRequests.cGetBusyLevelResult.eBusyLevel.eStandard
                    Case Else
                        objRes.m_eLevel = cPepperRequests.cGetBusyLevelResult.eBusyLevel.eNONE
                End Select
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = eRES.m_szError
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' The body is the bare lowercase word itself, e.g. busy. eNONE or any other value sends an
    ''' empty body. On success the requested level is echoed back without re-reading the setting.
    ''' </summary>
    Public Function SetBusyLevel(ByVal eLevel As cPepperRequests.cGetBusyLevelResult.eBusyLevel) As cPepperRequests.cGetBusyLevelResult

        Dim objRes As New cPepperRequests.cGetBusyLevelResult
        Dim szData As String = String.Empty
        Dim eRes As cWebRequestResult


        'use locations/{locationId}/settings/busyness?update=false

        Select Case eLevel
            Case cPepperRequests.cGetBusyLevelResult.eBusyLevel.eBusy
                szData &= "busy"
            Case cPepperRequests.cGetBusyLevelResult.eBusyLevel.eQuiet
                szData &= "quiet"
            Case cPepperRequests.cGetBusyLevelResult.eBusyLevel.eStandard
                szData &= "standard"
        End Select

        eRes = DoPepperPUTRequest("locations/" & LocationID & "/settings/busyness?update=false", szData, EposDatabase.cLog.eLogType.ePepperLog)

        If eRes.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
            objRes.m_eLevel = eLevel
        Else
            objRes.m_bError = True
            objRes.m_szError = eRes.m_szError
        End If

        Return objRes

    End Function

    Public Function AddPoints(ByVal lPointsToAdd As Long, szDescription As String, szUserID As String) As cPepperRequests.cPepperAddPointsResult
        '{ 
        '"description": "String", 
        '"scheme": "BALANCE", 
        '"number": 0 
        '} 

        ' HTTPResponse [201]: 
        '{
        ' "tenantId": "abcd1234", 
        ' "userId": "efgh5678", 
        ' "_id": "00000000-0000-0000-0000-000000000000", 
        ' "state": "ACTIVE", 
        ' "number": 75, 
        '}

        Dim objRes As New cPepperRequests.cPepperAddPointsResult
        Dim eRES As cWebRequestResult
        Dim szData As String = String.Empty

        ' The points go to the BALANCE scheme. lPointsToAdd is written unquoted as a JSON number.
        FixUserId(szUserID)
        szData &= "{"
        szData &= AddJSONField("description", szDescription, True) & ","
        szData &= AddJSONField("scheme", "BALANCE", True) & ","
        szData &= AddJSONField("number", lPointsToAdd, False)
        szData &= "}"

        eRES = DoPepperPOSTRequest("users/" & szUserID & "/credits", szData, EposDatabase.cLog.eLogType.ePepperLog)

        If eRES.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
            ' Fields are copied only when present. The reply's "number" is read as a Long into
            ' m_lNumber.
            Dim objR As New EposDatabase.cSimpleJSONRead(eRES.m_szData)
            Dim objF As EposDatabase.cSimpleJSONRead.cFieldRec

            objF = objR.GetValue("tenantid")
            If Not objF Is Nothing Then objRes.m_szTenantID = objF.StringValue

            objF = objR.GetValue("userid")
            If Not objF Is Nothing Then objRes.m_szUserId = objF.StringValue

            objF = objR.GetValue("_id")
            If Not objF Is Nothing Then objRes.m_szID = objF.StringValue

            objF = objR.GetValue("state")
            If Not objF Is Nothing Then objRes.m_szState = objF.StringValue

            objF = objR.GetValue("number")
            If Not objF Is Nothing Then objRes.m_lNumber = objF.LongValue
        Else
            objRes.m_bError = True
            objRes.m_szError = GetJsonError(eRES.m_szError)

        End If

        Return objRes

    End Function

#Region "Sub Routines"

    ''' <summary>
    ''' Performs a GET on a full URL with caller-supplied headers through the shared
    ''' m_objWebRequests. The request is logged before sending and the result after.
    ''' </summary>
    Public Function DoGetRequest(ByVal szHTTPReq As String, objHeader As EposWebComms.cWebRequest.cHeaderInfo, eLogType As EposDatabase.cLog.eLogType) As cWebRequestResult

        ' The log line writes "****" in place of the token, so the credential does not reach the
        ' log.
        EposDatabase.cLog.Log(m_szAppPath, eLogType, "GET ->> " & szHTTPReq & " TOKEN **** APPID " & ApplicationID)
        DoGetRequest = m_objWebRequests.DoGETRequest(szHTTPReq, objHeader, "application/json", "application/json")

        LogResult(DoGetRequest, eLogType)

    End Function

    ''' <summary>
    ''' Uses a fresh cWebRequest for each call, so the timeout applies only here and leaves the
    ''' shared m_objWebRequests unchanged. The location, terminal and company code are copied onto
    ''' it first.
    ''' </summary>
    Public Function DoGetRequestWithTimeout(ByVal szHTTPReq As String, objHeader As EposWebComms.cWebRequest.cHeaderInfo, eLogType As EposDatabase.cLog.eLogType, ByVal iTimeout As Integer) As cWebRequestResult

        Dim objWebRes As EposWebComms.cWebRequest.cWebRequestResult

        Dim objWebReq As New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)

        objWebReq.Location = m_szLocation
        objWebReq.Terminal = m_iEcrNo
        objWebReq.CompanyCode = m_szCompanyCode

        objWebReq.TimeOutSeconds = iTimeout
        objWebReq.CompanyCode = m_szCompanyCode

        EposDatabase.cLog.Log(m_szAppPath, eLogType, "GET ->> " & szHTTPReq & " TOKEN **** APPID " & ApplicationID)
        objWebRes = objWebReq.DoGETRequest(szHTTPReq, objHeader, "application/json", "application/json")

        ' For .jpg requests a successful reply logs an <IMAGE> placeholder with status and time
        ' instead of the body. Only a reply flagged eError logs its data and error text.
        If szHTTPReq.EndsWith(".jpg") Then
            If objWebRes.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
                EposDatabase.cLog.Log(m_szAppPath, eLogType, "Response ->> " & objWebRes.m_szData & " Stat: " & objWebRes.m_iStatusCode & " Err: " & objWebRes.m_szError)
            Else
                EposDatabase.cLog.Log(m_szAppPath, eLogType, "Response ->> <IMAGE> Stat: " & objWebRes.m_iStatusCode & " Time: " & objWebRes.m_dSeconds)
            End If
        Else
            LogResult(objWebRes, eLogType)
        End If

        objWebReq = Nothing

        Return objWebRes

    End Function


    ''' <summary>
    ''' Prefixes the endpoint with PepperURL and builds the service headers through
    ''' MakePepperHeaders. With no URL configured it returns a synthetic eError result, "No URL
    ''' Set", without touching the network.
    ''' </summary>
    Private Function DoPepperGetRequest(ByVal szEndPoint As String, eLogType As EposDatabase.cLog.eLogType) As cWebRequestResult

        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult

        If PepperURL.Length > 0 Then

            Dim szURL As String
            Dim objHeader As cHeaderInfo = Nothing

            szURL = PepperURL & szEndPoint

            MakePepperHeaders(objHeader)

            EposDatabase.cLog.Log(m_szAppPath, eLogType, "GET ->> " & szURL & " TOKEN **** APPID " & ApplicationID)
            objRes = m_objWebRequests.DoGETRequest(szURL, objHeader, "application/json", "application/json")
            LogResult(objRes, eLogType)

        Else
            objRes = New cWebRequestResult
            objRes.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRes.m_szError = "No URL Set"
        End If

        Return objRes

    End Function


    ''' <summary>
    ''' Tries successively looser ways to find error text. First it asks the JSON reader for
    ''' "message", then it searches the raw text for "message":", then an HTML &lt;pre&gt; element,
    ''' then &lt;title&gt;. As a last resort it returns the raw text itself, and Nothing gives back
    ''' an empty string.
    ''' </summary>
    Private Function GetJsonError(ByVal szData As String) As String

        'Unable to send transaction to ECR:
        '{
        '"timestamp": "2018-11-16T08:20:54.111+0000",
        '"status": 503,
        '"error": "Unavailable",
        '"message": "Unable to send transaction to ECR: No registers are running",
        '"path": "/users/{userId}/transactions"
        '}

        '"missing required property locationId",

        Dim szError As String = String.Empty

        If Not szData Is Nothing AndAlso szData.Length > 0 Then

            Dim objR As New EposDatabase.cSimpleJSONRead(szData)

            szError = objR.GetString("message")

            If szError.Length = 0 Then

                Dim szNeed As String = Chr(34) & "message" & Chr(34) & ":" & Chr(34)
                Dim iPos As Integer = szData.IndexOf(szNeed)

                If iPos > -1 Then

                    ' Mid is 1-based, so iPos + 1 converts IndexOf's 0-based position, and adding
                    ' the pattern length skips past the value's opening quote. The rest of the
                    ' text is taken: ..."message":"Oops"} becomes Oops"} and then Oops. The
                    ' pattern allows no space after the colon.
                    szError = Mid(szData, iPos + 1 + szNeed.Length)

                    szError = szError.Replace(Chr(34) & "}", "")

                End If

                If szError.Length = 0 Then
                    'Maybe a HTTP 500 Error
                    szError = EposDatabase.cUtilities.getHTTPElement("pre", szData, True)
                End If

                If szError.Length = 0 Then
                    szError = EposDatabase.cUtilities.getHTTPElement("title", szData, True)
                End If


            End If

        End If

        If szError.Length = 0 AndAlso Not szData Is Nothing Then
            szError = szData
        End If

        Return szError

    End Function

    Public Function GetPepperUserLogo(ByVal szUSERID As String, ByVal eLog As EposDatabase.cLog.eLogType, ByVal iTimeout As Integer) As cPepperRequests.cPepperLogoResult

        Dim objResult As New cPepperRequests.cPepperLogoResult
        Dim eResult As EposWebComms.cWebRequest.cWebRequestResult

        objResult.m_szURL = String.Empty
        objResult.m_szError = String.Empty

        If objResult.m_arrPhotoBytes Is Nothing Then

            ' The avatar is fetched with no headers, using the caller's timeout.
            eResult = DoGetRequestWithTimeout(PepperURL & "users/" & szUSERID & "/avatar.jpg", Nothing, eLog, iTimeout)
            If eResult.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
                ' Only HTTP 200 fills the URL and bytes. A reply not flagged as an error but with
                ' another status leaves both empty and reports no error.
                If eResult.m_iStatusCode = Net.HttpStatusCode.OK Then
                    objResult.m_szURL = PepperURL & "users/" & szUSERID & "/avatar.jpg"
                    objResult.m_arrPhotoBytes = eResult.m_arrBytes
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = eResult.m_szError
            End If

        End If

        Return objResult

    End Function


    ''' <summary>
    ''' Fetches an order from szNotificationURL rather than PepperURL, with headers built here.
    ''' PepperURL, ApplicationID, APIToken and LocationID are checked in that order, and the first
    ''' empty one is reported.
    ''' </summary>
    Public Function GetOrder(ByVal szOrderID As String, ByVal szNotificationURL As String, ByVal eLogType As EposDatabase.cLog.eLogType) As cPepperRequests.cGetPepperOrderResult

        Dim objOrder As New cPepperRequests.cGetPepperOrderResult

        If PepperURL.Length > 0 Then

            If ApplicationID.Length > 0 Then


                If APIToken.Length > 0 Then

                    If LocationID.Length > 0 Then


                        Dim objWebRes As cWebRequestResult
                        Dim objHeader As New cWebRequest.cHeaderInfo
                        Dim szUrl As String

                        objHeader.AddHeader("Authorization", "Token " & m_szAPIToken)
                        objHeader.AddHeader("x-application-id", m_szApplicationID)
                        ' Requests version 10 of the API for this call.
                        objHeader.AddHeader("x-api-version", "10")

                        szUrl = szNotificationURL & "orders/" & szOrderID

                        objWebRes = DoGetRequest(szUrl, objHeader, EposDatabase.cLog.eLogType.ePepperLog)

                        ' Only an eError code counts as failure. Any other result is decoded as an
                        ' order by DecodePepperOrderJSON.
                        If objWebRes.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then

                            objOrder.m_szError = objWebRes.m_szError
                            objOrder.m_bError = True

                        Else

                            objOrder.m_objOrder = New cPepperRequests.cPosLinkOrder
                            objOrder.m_objOrder.DecodePepperOrderJSON(objWebRes.m_szData)
                        End If


                    Else
                        objOrder.m_bError = True
                        objOrder.m_szError = "No LocationID Set"
                    End If

                Else
                    objOrder.m_bError = True
                    objOrder.m_szError = "No APIToken Set"
                End If

            Else
                objOrder.m_bError = True
                objOrder.m_szError = "No ApplicationID Set"
            End If

        Else
            objOrder.m_bError = True
            objOrder.m_szError = "No URL Set"
        End If

        Return objOrder

    End Function


#End Region

End Class
