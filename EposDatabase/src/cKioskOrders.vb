''' <summary>
''' The orders taken at self-order kiosks (KioskOrders, one row an order by KioskOrderRef and KioskID): their
''' status, kitchen printing and the file (KioskOrders\TrackGUID.bin under the app path) that holds the sale.
''' </summary>
Public Class cKioskOrders
    Inherits cRecordset

    Public Sub New()
        MyBase.New("KioskOrders")
    End Sub

    ''' <summary>The file that holds an order's sale.</summary>
    Public Shared Function GetFileName(ByVal szAppPath As String, ByVal szTrackGUID As String) As String
        Return szAppPath & "KioskOrders\" & szTrackGUID & ".bin"
    End Function

    Public Class cAllocateOrderResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szTrackFile As String = String.Empty
        Public m_lOrderID As Long
        Public m_objTransaction As cTransaction
        Public m_objMediaRec As cMediaRec
        Public m_objMediaLineItem As cTransItem

    End Class

    ''' <summary>What a status change did: the order's sale (read from its file) and the status it now has, or the error.</summary>
    Public Class cSetOrderStatusResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objTransaction As cTransaction
        Public m_eStatus As cKioskOrdersRec.eStatusCode

    End Class

    ''' <summary>An order; as a comparer it puts orders oldest first (then by reference and kiosk).</summary>
    Partial Public Class cKioskOrdersRec
        Implements IComparer

        Public m_dCookingTimeMins As Double
        Public m_dtBusinessDate As Date
        Public m_dtCollectedTime As Date
        Public m_dtCollectionTime As Date
        Public m_dtEventTime As Date
        Public m_dtKPPrintTime As Date
        Public m_dtOrderTime As Date
        Public m_iOnEcr As Integer
        Public m_iTerminalNo As Integer
        Public m_lID As Long
        Public m_lTrackOffset As Long
        Public m_szOrderID As String = String.Empty
        Public m_szReason As String = String.Empty
        Public m_szTrackGUID As String = String.Empty
        Public m_szReceipt As String = String.Empty
        Public m_szOrderPOSNumber As String = String.Empty
        Public m_lTotals_AmountDue As Long
        Public m_lTotals_AmountPaid As Long
        Public m_eStatusCode As eStatusCode
        Public m_eKPStatus As eKPSendStatus
        Public m_eOrderType As cTransaction.eNumWebOrderType
        Public m_eTrackType As cTransaction.eTrackType
        Public m_eFunctionNumber As eFunctionIds
        Public m_arrTenderItems() As cKioskOrderTenderItem
        Public m_arrVoucherItems() As cKioskOrderVoucherItem
        Public m_arrTaxItems() As cKioskTaxItem

        Public Property KioskOrderRef As String = String.Empty
        Public Property KioskID As String = String.Empty
        Public Property KioskLocation As String = String.Empty
        Public Property BillNo As Long
        Public Property DisplayOrderNo As String = String.Empty
        Public Property Version As cInterfaces.cAcrelecKioskInterface.eVersion

        ''' <summary>The app path the order was read with (DecodeJson), for its logging.</summary>
        Private m_szAppPath As String = String.Empty

        Public Class cKioskOrderTenderItem

            Public m_dAmount As Double
            Public m_lMediaID As Long
            Public m_szRef As String = String.Empty

        End Class

        Public Class cKioskOrderVoucherItem

            Public m_dValue As Double
            Public m_szError As String = String.Empty
            Public m_szVoucherCode As String = String.Empty
            Public m_szVoucherType As String = String.Empty
            Public m_eStatus As eVoucherStatus = eVoucherStatus.Pending

            Public Enum eVoucherStatus
                Failed
                Pending
                Processed
            End Enum

        End Class

        Public Enum eFunctionIds
            AllocateOrderKiosk
            eUpdate
        End Enum

        ''' <summary>
        ''' The kitchen printing of an order. Names that mean the same hold the same number: the print loop
        ''' (cEposEngine) prints the orders at Pending whose KPPrintTime has come.
        ''' </summary>
        Public Enum eKPSendStatus
            NotSetUp = 0
            eKPNotSend = 0
            eNotSent = 0
            WaitToSend = 0
            Pending = 1
            PendingPrint = 1
            eKPPending = 1
            Sent = 2
            eSent = 2
            eKPSend = 2
            eSentToPrinter = 2
            Printed = 3
            ePrinted = 3
            Failed = 4
            eKPPrinterNotFound = 5
            eNoItems = 6
            NoneRequired = 6
            eNotSendAsNotHot = 7
            eAuthorised = 8
        End Enum

        ''' <summary>
        ''' An order's status (StatusCode). Names that mean the same hold the same number: 0 a new order that can
        ''' still change (the in-store order screen edits only status 0), 6 cancelled (the status a cancel sends).
        ''' </summary>
        Public Enum eStatusCode
            Placed = 0
            eNew = 0
            pending = 0
            eEposPending = 0
            eAccepted = 1
            eStarted = 1
            eReady = 2
            ePaid = 3
            eCollected = 4
            Closed = 4
            eComplete = 5
            Complete = 5
            OrderComplete = 5
            eEposComplete = 5
            eCancelled = 6
            Cancelled = 6
        End Enum

        Public Sub InitFromDataBase(ByVal objRs As cRecordset)
            m_lID = objRs.LongValue("ID")
            KioskOrderRef = objRs.StringValue("KioskOrderRef")
            KioskID = objRs.StringValue("KioskID")
            KioskLocation = objRs.StringValue("KioskLocation")
            m_szOrderID = KioskOrderRef
            m_eStatusCode = CType(objRs.IntValue("StatusCode"), eStatusCode)
            m_eKPStatus = CType(objRs.IntValue("KPStatus"), eKPSendStatus)
            m_eOrderType = CType(objRs.IntValue("OrderType"), cTransaction.eNumWebOrderType)
            m_eTrackType = CType(objRs.IntValue("TrackType"), cTransaction.eTrackType)
            m_lTrackOffset = objRs.LongValue("TrackOffset")
            m_iTerminalNo = objRs.IntValue("TerminalNo")
            m_szTrackGUID = objRs.StringValue("TrackGUID")
            m_dtOrderTime = objRs.DateValue("OrderTime")
            m_dtKPPrintTime = objRs.DateValue("KPPrintTime")
            m_dtBusinessDate = objRs.DateValue("BusinessDate")
            m_dtCollectionTime = objRs.DateValue("CollectionTime")
            m_dtCollectedTime = objRs.DateValue("CollectedTime")
            m_dCookingTimeMins = objRs.DoubleValue("CookingTimeMins")
            BillNo = objRs.LongValue("BillNo")
            DisplayOrderNo = objRs.StringValue("DisplayOrderNo")
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim objX As cKioskOrdersRec = TryCast(x, cKioskOrdersRec), objY As cKioskOrdersRec = TryCast(y, cKioskOrdersRec)
            If objX Is Nothing OrElse objY Is Nothing Then Return If(objX Is Nothing, If(objY Is Nothing, 0, -1), 1)
            Dim iResult As Integer = objX.m_dtOrderTime.CompareTo(objY.m_dtOrderTime)
            If iResult = 0 Then iResult = String.CompareOrdinal(objX.KioskOrderRefAndKioskID, objY.KioskOrderRefAndKioskID)
            Return iResult
        End Function

        ''' <summary>The order's reference and kiosk together: one order across the kiosks.</summary>
        Public ReadOnly Property KioskOrderRefAndKioskID() As String
            Get
                Return KioskOrderRef & "|" & KioskID
            End Get
        End Property

        ''' <summary>True while the order is not finished (completed, collected or cancelled).</summary>
        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return m_eStatusCode <> eStatusCode.eComplete AndAlso m_eStatusCode <> eStatusCode.eCollected AndAlso m_eStatusCode <> eStatusCode.eCancelled
            End Get
        End Property

        ''' <summary>Whole minutes since the order was taken ("" before it has a time).</summary>
        Public ReadOnly Property Elapsed() As String
            Get
                Return MinutesText(Date.Now - m_dtOrderTime, m_dtOrderTime)
            End Get
        End Property

        ''' <summary>Whole minutes until the kitchen gets the order while it waits to print ("" otherwise).</summary>
        Public ReadOnly Property KPRemainTime() As String
            Get
                If m_eKPStatus <> eKPSendStatus.Pending AndAlso m_eKPStatus <> eKPSendStatus.NotSetUp Then Return String.Empty
                Return MinutesText(m_dtKPPrintTime - Date.Now, m_dtKPPrintTime)
            End Get
        End Property

        Friend Shared Function MinutesText(ByVal tsSpan As TimeSpan, ByVal dtFrom As Date) As String
            If dtFrom.Year <= 1900 Then Return String.Empty
            Return CStr(Math.Max(0, CLng(Math.Floor(tsSpan.TotalMinutes))))
        End Function

        Public ReadOnly Property OrderType() As String
            Get
                Return EnumText(m_eOrderType)
            End Get
        End Property

        Public ReadOnly Property StatusString() As String
            Get
                Return GetStatusString(m_eStatusCode)
            End Get
        End Property

        ''' <summary>A status in words.</summary>
        Public Shared Function GetStatusString(ByVal eStatus As eStatusCode) As String
            Select Case eStatus
                Case eStatusCode.Placed : Return cUsrTxt.Txt("Placed")
                Case eStatusCode.eAccepted : Return cUsrTxt.Txt("Accepted")
                Case eStatusCode.eReady : Return cUsrTxt.Txt("Ready")
                Case eStatusCode.ePaid : Return cUsrTxt.Txt("Paid")
                Case eStatusCode.eCollected : Return cUsrTxt.Txt("Collected")
                Case eStatusCode.eComplete : Return cUsrTxt.Txt("Complete")
                Case eStatusCode.eCancelled : Return cUsrTxt.Txt("Cancelled")
            End Select
            Return CStr(CInt(eStatus))
        End Function

        Public Sub AddTaxItem(ByVal objTax As cKioskTaxItem)
            Dim arrTaxes As New List(Of cKioskTaxItem)(If(m_arrTaxItems, New cKioskTaxItem() {}))
            arrTaxes.Add(objTax)
            m_arrTaxItems = arrTaxes.ToArray()
        End Sub

        ''' <summary>Takes the subtotal adjustments off the order's sale, for the kiosk to send the order again.</summary>
        Public Sub ClearAdjustments(ByVal objTrans As cTransaction)
            If objTrans Is Nothing Then Return
            objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath)
        End Sub

        ''' <summary>
        ''' Reads an order the kiosk sent: KioskOrderRef, KioskID, KioskLocation, FunctionNumber, OrderType,
        ''' StatusCode, CollectionTime, DisplayOrderNo, BillNo, Tenders (MediaID, Amount, Ref) and Vouchers
        ''' (VoucherCode, VoucherType), named as the record's members.
        ''' </summary>
        Public Sub DecodeJson(ByVal szAppPath As String, ByVal szJson As String)
            m_szAppPath = szAppPath
            Dim objOrder As Newtonsoft.Json.Linq.JObject
            Try
                objOrder = Newtonsoft.Json.Linq.JObject.Parse(If(szJson, String.Empty))
            Catch ex As Exception
                m_szReason = ex.Message
                cLog.Log(szAppPath, cLog.eLogType.eKioskOrder, "Kiosk order not read: " & ex.Message)
                Return
            End Try
            KioskOrderRef = JText(objOrder, "KioskOrderRef")
            m_szOrderID = KioskOrderRef
            KioskID = JText(objOrder, "KioskID")
            KioskLocation = JText(objOrder, "KioskLocation")
            DisplayOrderNo = JText(objOrder, "DisplayOrderNo")
            BillNo = CLng(Val(JText(objOrder, "BillNo")))
            m_eFunctionNumber = CType(CInt(Val(JText(objOrder, "FunctionNumber"))), eFunctionIds)
            m_eOrderType = CType(CInt(Val(JText(objOrder, "OrderType"))), cTransaction.eNumWebOrderType)
            m_eStatusCode = CType(CInt(Val(JText(objOrder, "StatusCode"))), eStatusCode)
            Dim dtCollection As Date
            If Date.TryParse(JText(objOrder, "CollectionTime"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtCollection) Then m_dtCollectionTime = dtCollection
            m_dtOrderTime = Date.Now
            Dim arrTenders As New List(Of cKioskOrderTenderItem)
            For Each objTender As Newtonsoft.Json.Linq.JObject In JArray(objOrder, "Tenders")
                arrTenders.Add(New cKioskOrderTenderItem With {.m_lMediaID = CLng(Val(JText(objTender, "MediaID"))), .m_dAmount = Val(JText(objTender, "Amount")), .m_szRef = JText(objTender, "Ref")})
            Next
            m_arrTenderItems = arrTenders.ToArray()
            Dim arrVouchers As New List(Of cKioskOrderVoucherItem)
            For Each objVoucher As Newtonsoft.Json.Linq.JObject In JArray(objOrder, "Vouchers")
                arrVouchers.Add(New cKioskOrderVoucherItem With {.m_szVoucherCode = JText(objVoucher, "VoucherCode"), .m_szVoucherType = JText(objVoucher, "VoucherType")})
            Next
            m_arrVoucherItems = arrVouchers.ToArray()
        End Sub

        Private Shared Function JText(ByVal objParent As Newtonsoft.Json.Linq.JObject, ByVal szName As String) As String
            Dim objToken As Newtonsoft.Json.Linq.JToken = objParent.GetValue(szName, StringComparison.OrdinalIgnoreCase)
            If objToken Is Nothing OrElse objToken.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Return String.Empty
            If objToken.Type = Newtonsoft.Json.Linq.JTokenType.Date Then Return CDate(objToken).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Return CStr(objToken)
        End Function

        Private Shared Function JArray(ByVal objParent As Newtonsoft.Json.Linq.JObject, ByVal szName As String) As IEnumerable(Of Newtonsoft.Json.Linq.JObject)
            Dim objArray As Newtonsoft.Json.Linq.JArray = TryCast(objParent.GetValue(szName, StringComparison.OrdinalIgnoreCase), Newtonsoft.Json.Linq.JArray)
            If objArray Is Nothing Then Return New Newtonsoft.Json.Linq.JObject() {}
            Return objArray.OfType(Of Newtonsoft.Json.Linq.JObject)()
        End Function

        ''' <summary>
        ''' The reply to the kiosk: OrderID, Reason, EventTime, Receipt, OrderPOSNumber, Totals (AmountDue,
        ''' AmountPaid, in hundredths), Taxes (TaxID, TaxAmount, TaxRate, in hundredths) and Vouchers with their status.
        ''' </summary>
        Public ReadOnly Property JsonResponse() As String
            Get
                Dim objReply As New Newtonsoft.Json.Linq.JObject From {
                    {"OrderID", m_szOrderID}, {"Reason", m_szReason},
                    {"EventTime", cUtilities.MakeJSONDateTime(If(m_dtEventTime.Year > 1900, m_dtEventTime, Date.Now), False)},
                    {"Receipt", m_szReceipt}, {"OrderPOSNumber", m_szOrderPOSNumber},
                    {"Totals", New Newtonsoft.Json.Linq.JObject From {{"AmountDue", m_lTotals_AmountDue}, {"AmountPaid", m_lTotals_AmountPaid}}}}
                Dim objTaxes As New Newtonsoft.Json.Linq.JArray
                For Each objTax As cKioskTaxItem In If(m_arrTaxItems, New cKioskTaxItem() {})
                    objTaxes.Add(New Newtonsoft.Json.Linq.JObject From {{"TaxID", objTax.m_lTaxID}, {"TaxAmount", objTax.m_iTaxAmount}, {"TaxRate", objTax.m_iTaxRate}})
                Next
                objReply.Add("Taxes", objTaxes)
                Dim objVouchers As New Newtonsoft.Json.Linq.JArray
                For Each objVoucher As cKioskOrderVoucherItem In If(m_arrVoucherItems, New cKioskOrderVoucherItem() {})
                    objVouchers.Add(New Newtonsoft.Json.Linq.JObject From {{"VoucherCode", objVoucher.m_szVoucherCode}, {"Status", objVoucher.m_eStatus.ToString()},
                                                                          {"Value", objVoucher.m_dValue}, {"Error", objVoucher.m_szError}})
                Next
                objReply.Add("Vouchers", objVouchers)
                Return objReply.ToString(Newtonsoft.Json.Formatting.None)
            End Get
        End Property

    End Class

    ''' <summary>Makes the order's row current (by its ID, else by reference and kiosk); False when there is none.</summary>
    Private Function FindOrder(ByVal objRec As cKioskOrdersRec) As Boolean
        If objRec.m_lID > 0 Then Return Query("SELECT * FROM " & TableName & " WHERE ID = @p0", False, objRec.m_lID) AndAlso Not EOF
        Return FindOrder(objRec.KioskOrderRef, objRec.KioskID)
    End Function

    Private Function FindOrder(ByVal szOrderRef As String, ByVal szKioskID As String) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE KioskOrderRef = @p0 AND KioskID = @p1", False, szOrderRef, szKioskID) AndAlso Not EOF
    End Function

    ''' <summary>Writes one column of the order's row; False when there is no row or the write fails.</summary>
    Private Function SetOrderField(ByVal objRec As cKioskOrdersRec, ByVal szField As String, ByVal objValue As Object) As Boolean
        If objRec Is Nothing OrElse Not FindOrder(objRec) Then
            Close()
            Return False
        End If
        SetFields(szField, objValue)
        Dim bResult As Boolean = Update()
        Close()
        Return bResult
    End Function

    Public Function UpdateBillNo(ByVal objRec As cKioskOrdersRec) As Boolean
        Return SetOrderField(objRec, "BillNo", objRec.BillNo)
    End Function

    Public Function UpdateKPStatus(ByVal objRec As cKioskOrdersRec) As Boolean
        Return SetOrderField(objRec, "KPStatus", objRec.m_eKPStatus)
    End Function

    ''' <summary>Writes the order's status.</summary>
    Public Shared Function SetOrderStatus(ByVal szAppPath As String, ByVal objRec As cKioskOrdersRec) As Boolean
        Dim bResult As Boolean = New cKioskOrders().SetOrderField(objRec, "StatusCode", objRec.m_eStatusCode)
        If Not bResult Then cLog.Log(szAppPath, cLog.eLogType.eKioskOrder, "Kiosk order " & objRec.KioskOrderRefAndKioskID & " status not set")
        Return bResult
    End Function

    ''' <summary>Sends the order to the kitchen at m_dtKPPrintTime: the time is written and the order waits to print (Pending).</summary>
    Public Function SetKVSendTime(ByVal szAppPath As String, ByVal objRec As cKioskOrdersRec) As Boolean
        If objRec Is Nothing OrElse Not FindOrder(objRec) Then
            Close()
            cLog.Log(szAppPath, cLog.eLogType.eKioskOrder, "Kiosk order not found for its send time")
            Return False
        End If
        objRec.m_eKPStatus = cKioskOrdersRec.eKPSendStatus.Pending
        SetFields("KPPrintTime", objRec.m_dtKPPrintTime)
        SetFields("KPStatus", objRec.m_eKPStatus)
        Dim bResult As Boolean = Update()
        Close()
        Return bResult
    End Function

    ''' <summary>
    ''' Cancels the order (one not yet complete, collected or cancelled) and returns its sale read from the order's
    ''' file for the caller to void; an order already finished, or one not found, is an error.
    ''' </summary>
    Public Function CancelOrder(ByVal szAppPath As String, ByVal szOrderRef As String, ByVal szKioskID As String) As cSetOrderStatusResult
        Dim objResult As New cSetOrderStatusResult
        If Not FindOrder(szOrderRef, szKioskID) Then
            Close()
            objResult.m_bError = True
            objResult.m_szError = "Order " & szOrderRef & " Not Found"
            Return objResult
        End If
        Dim objRec As New cKioskOrdersRec
        objRec.InitFromDataBase(Me)
        objResult.m_eStatus = objRec.m_eStatusCode
        If Not objRec.IsOpen Then
            objResult.m_bError = True
            objResult.m_szError = "Order Status " & cKioskOrdersRec.GetStatusString(objRec.m_eStatusCode)
        Else
            SetFields("StatusCode", cKioskOrdersRec.eStatusCode.eCancelled)
            If Update() Then
                objResult.m_eStatus = cKioskOrdersRec.eStatusCode.eCancelled
            Else
                objResult.m_bError = True
                objResult.m_szError = GetLastError().Description
            End If
        End If
        Close()
        Dim szError As String = String.Empty
        objResult.m_objTransaction = cTransaction.Deserialize(GetFileName(szAppPath, objRec.m_szTrackGUID), False, szError)
        If objResult.m_objTransaction Is Nothing AndAlso Not objResult.m_bError Then
            objResult.m_bError = True
            objResult.m_szError = szError
        End If
        Return objResult
    End Function

    ''' <summary>Drops the table (CreateTable makes it again, empty).</summary>
    Public Function DropTable() As Boolean
        Return Execute("DROP TABLE IF EXISTS " & TableName, True)
    End Function

End Class
