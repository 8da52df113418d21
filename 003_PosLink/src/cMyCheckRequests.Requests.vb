' Sends the MyCheck pay-at-table calls as JSON posts and reads their replies into result objects.
' The constructor normalises the settings and builds one web request helper. Each public call
' builds its body and hands it to CallService, which adds the till's identity, logs the request
' and the reply, and turns transport errors, unparsable replies or an "error" field into a
' failure. Table_OpenTable yields the order ID that Table_UpdateStatus and Table_CloseTable later
' take, and MakePayment sends the bill lines and reads back the authorised amount, tip and
' discounts. ClerkJSON supplies the clerk object that each call carries.
Imports EposDatabase
Imports Newtonsoft.Json.Linq

''' <summary>
''' The MyCheck calls: JSON posted to the service's address, each carrying the company, location,
''' table location and terminal; a reply with an "error" field (code or text) is a failure.
''' </summary>
Partial Public Class cMyCheckRequests
    Implements IDisposable

    ''' <summary>
    ''' Must be set, because CallService reads EcrNo from it without a check.
    ''' </summary>
    Private ReadOnly m_objThisEcr As cECRRec
    Private ReadOnly m_szAppPath As String
    Private ReadOnly m_szURL As String
    Private ReadOnly m_szLocation As String
    Private ReadOnly m_szCompanyCode As String
    Private ReadOnly m_szPosLinkVersion As String
    Private ReadOnly m_szTableLocation As String
    Private m_objWebRequest As EposWebComms.cWebRequest

    ''' <summary>
    ''' The REST client takes no proxy of its own: objProxy is kept for the callers' sake and the
    ''' system's proxy applies.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szPosLinkVersion As String, ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult, ByVal szTableLocation As String, ByVal szVersionString As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        ' The trailing slash is trimmed so that CallService joins the path with exactly one slash.
        m_szURL = cUtilities.StringtoString(szURL).TrimEnd("/"c)
        m_szLocation = cUtilities.StringtoString(szLocation)
        m_szCompanyCode = cUtilities.StringtoString(szCompanyCode)
        m_szPosLinkVersion = cUtilities.StringtoString(szPosLinkVersion)
        m_szTableLocation = cUtilities.StringtoString(szTableLocation)
        m_objWebRequest = New EposWebComms.cWebRequest(szAppPath, szVersionString)
        ' A timeout of zero or less keeps the web helper's own default.
        If iTimeout > 0 Then m_objWebRequest.TimeOutSeconds = iTimeout
    End Sub

    ''' <summary>
    ''' m_objReply is set on success, and also when the reply parsed but carried an error field; it
    ''' is Nothing after a transport or parse failure.
    ''' </summary>
    Private Class cCallResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objReply As JObject
    End Class

    ''' <summary>Posts objBody (with the till's identity added) to szPath and reads the JSON reply.</summary>
    Private Function CallService(ByVal szPath As String, ByVal objBody As JObject) As cCallResult
        Dim objResult As New cCallResult
        ' The body is changed in place, and these keys overwrite any the caller set.
        objBody("company") = m_szCompanyCode
        objBody("location") = m_szLocation
        objBody("tableLocation") = m_szTableLocation
        objBody("terminal") = m_objThisEcr.EcrNo
        objBody("posVersion") = m_szPosLinkVersion
        Dim szData As String = objBody.ToString(Newtonsoft.Json.Formatting.None)
        ' The full request body is written to the general log before sending.
        cLog.Log(m_szAppPath, cLog.eLogType.General, "MyCheck " & szPath & ": " & szData)
        Dim objWeb As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequest.DoPostRequest(m_szURL & "/" & szPath, New EposWebComms.cWebRequest.cHeaderInfo, szData, "application/json", "application/json")
        ' Only the eError code counts as a transport failure here; any other code goes on to parse
        ' the data.
        If objWeb.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_szError = objWeb.m_szError
            Return objResult
        End If
        cLog.Log(m_szAppPath, cLog.eLogType.General, "MyCheck Reply: " & objWeb.m_szData)
        Try
            ' An empty or blank reply counts as success with an empty object. A reply that is not
            ' a JSON object fails with the parser's message.
            objResult.m_objReply = If(objWeb.m_szData.Trim.Length = 0, New JObject, JObject.Parse(objWeb.m_szData))
        Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = "Invalid Reply: " & ex.Message
            Return objResult
        End Try
        ' An "error" that is null or an empty string passes; any other value, even 0 or false,
        ' fails the call.
        Dim szError As String = CStr(objResult.m_objReply("error"))
        If Not String.IsNullOrEmpty(szError) Then
            objResult.m_bError = True
            objResult.m_szError = szError
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' With no clerk an empty object is returned, so the "clerk" key is still sent.
    ''' </summary>
    Private Shared Function ClerkJSON(ByVal objClerk As cClerkRec) As JObject
        If objClerk Is Nothing Then Return New JObject
        Return New JObject From {{"id", objClerk.ClerkID}, {"name", objClerk.Description}}
    End Function

    ''' <summary>Opens the MyCheck order whose code the guest gives, on table lTableNo.</summary>
    Public Function Table_OpenTable(ByVal szCode As String, ByVal objClerk As cClerkRec, ByVal lTableNo As Long) As cTableOpenTableResult
        Dim objResult As New cTableOpenTableResult
        Dim objCall As cCallResult = CallService("tables/open", New JObject From {{"code", szCode}, {"table", lTableNo}, {"clerk", ClerkJSON(objClerk)}})
        objResult.m_bError = objCall.m_bError
        objResult.m_szError = objCall.m_szError
        ' A reply without an orderId is turned into a failure, so success always comes with a
        ' non-empty order ID.
        If Not objCall.m_bError Then
            objResult.m_szOrderID = CStr(objCall.m_objReply("orderId"))
            ' The customer name is optional and becomes an empty string when it is absent.
            objResult.m_szCustomerName = If(CStr(objCall.m_objReply("customerName")), String.Empty)
            If String.IsNullOrEmpty(objResult.m_szOrderID) Then
                objResult.m_bError = True
                objResult.m_szError = "No Order ID"
                objResult.m_szOrderID = String.Empty
            End If
        End If
        Return objResult
    End Function

    ''' <summary>Sends the order's status, with its lines and totals when given.</summary>
    Public Function Table_UpdateStatus(ByVal szOrderID As String, ByVal objClerk As cClerkRec, ByVal lTableNo As Long, ByVal arrTransItems As ArrayList, ByVal objTotals As cGetTotalsResult, ByVal eStatus As cTransaction.eNumResStatus, ByVal szCaller As String) As cTableUpdateStatusResult
        ' The status is sent as the enum's name, not its number.
        Dim objBody As New JObject From {{"orderId", szOrderID}, {"table", lTableNo}, {"status", eStatus.ToString}, {"clerk", ClerkJSON(objClerk)}, {"caller", szCaller}}
        ' Nothing leaves out the items key, while an empty list sends an empty array.
        If arrTransItems IsNot Nothing Then
            Dim arrLines As New JArray
            ' Each element of the ArrayList must be a cTransItem, because each one is cast as the
            ' loop reads it.
            For Each objItem As cTransItem In arrTransItems
                arrLines.Add(New JObject From {{"description", objItem.Description}, {"quantity", objItem.Quantity}, {"value", objItem.TotalValue}, {"lineType", objItem.LineType.ToString}})
            Next
            objBody("items") = arrLines
        End If
        ' The totals are only sent when given; each is taken from the cGetTotalsResult as it
        ' stands.
        If objTotals IsNot Nothing Then
            objBody("total") = objTotals.m_dSaleTotal
            objBody("toPay") = objTotals.m_dTotalToPay
            objBody("serviceCharge") = objTotals.m_dTotalServiceCharge
        End If
        Dim objCall As cCallResult = CallService("orders/status", objBody)
        Return New cTableUpdateStatusResult With {.m_bError = objCall.m_bError, .m_szError = objCall.m_szError}
    End Function

    ''' <summary>Closes the order once the sale lTransNo has ended.</summary>
    Public Function Table_CloseTable(ByVal szOrderID As String, ByVal objClerk As cClerkRec, ByVal lTransNo As Long) As cTableUpdateStatusResult
        ' The sale number is sent under the "transaction" key.
        Dim objCall As cCallResult = CallService("orders/close", New JObject From {{"orderId", szOrderID}, {"transaction", lTransNo}, {"clerk", ClerkJSON(objClerk)}})
        Return New cTableUpdateStatusResult With {.m_bError = objCall.m_bError, .m_szError = objCall.m_szError}
    End Function

    ''' <summary>
    ''' Asks for a payment (or refund) of dValue from the guest whose pin code is given, sending the
    ''' bill's lines; the reply gives the amount authorised, the tip, the reference and discounts.
    ''' </summary>
    Public Function MakePayment(ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal arrItems() As cPaymentResult.cMyCheckItem, ByVal szPinCode As String, ByVal dtBusDate As Date, ByVal objClerk As cClerkRec, ByVal bRefund As Boolean, ByVal objTrans As cTransaction) As cPaymentResult
        Dim objResult As New cPaymentResult
        ' Nothing items, or Nothing entries, just give fewer lines, and the items key is sent even
        ' when it is empty.
        Dim arrLines As New JArray
        If arrItems IsNot Nothing Then
            For Each objItem As cPaymentResult.cMyCheckItem In arrItems
                If objItem Is Nothing Then Continue For
                arrLines.Add(New JObject From {{"lineKey", objItem.m_lPosLinkLineKey}, {"linkedLineKey", objItem.m_lLinkedPosLinkLineKey}, {"lineType", objItem.m_lLineType}, {"offset", objItem.m_lOffset}, {"modifier", objItem.m_lModifierNo}, {"priceLevel", objItem.m_lPriceLevel},
                                               {"description", objItem.m_szDescription}, {"quantity", objItem.m_iQty}, {"value", objItem.m_dTotalValue}, {"discount", objItem.m_dDiscount}, {"serviceCharge", objItem.m_dServiceCharge}, {"tax", objItem.m_dTax}, {"condiment", objItem.m_bSoldAsCondiment}})
            Next
        End If
        ' The amount is rounded to two places, so 12.3456 goes as 12.35. The business date is sent
        ' without a time, and the transaction is the sale's GUID or an empty string.
        Dim objBody As New JObject From {{"pinCode", szPinCode}, {"amount", Math.Round(dValue, 2)}, {"currency", szCurrencyCode}, {"refund", bRefund}, {"businessDate", dtBusDate.ToString("yyyy-MM-dd")},
                                         {"clerk", ClerkJSON(objClerk)}, {"transaction", If(objTrans Is Nothing, String.Empty, objTrans.TransactionGUID)}, {"items", arrLines}}
        Dim objCall As cCallResult = CallService("payments", objBody)
        objResult.m_bError = objCall.m_bError
        objResult.m_szError = objCall.m_szError
        ' On failure the amounts stay zero and the texts stay empty.
        If objCall.m_bError Then Return objResult
        ' A missing authAmount or tip is read as 0.
        objResult.m_dAuthValue = CDbl(If(objCall.m_objReply("authAmount"), 0))
        objResult.m_dTips = CDbl(If(objCall.m_objReply("tip"), 0))
        objResult.m_szTransRef = If(CStr(objCall.m_objReply("transactionRef")), String.Empty)
        objResult.m_szUserID = If(CStr(objCall.m_objReply("userId")), String.Empty)
        ' Discounts are only read when they come as an array; any other shape leaves
        ' m_arrDiscounts Nothing.
        Dim arrDiscounts As JArray = TryCast(objCall.m_objReply("discounts"), JArray)
        If arrDiscounts IsNot Nothing Then
            objResult.m_arrDiscounts = arrDiscounts.Select(Function(d) New cPaymentResult.cMyCheckDiscount With {.m_dValue = CDbl(If(d("value"), 0)), .Description = If(CStr(d("description")), String.Empty)}).ToArray()
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Only drops the reference to the web helper.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_objWebRequest = Nothing
    End Sub

End Class
