''' <summary>
''' The sale: its bills (one until it is split), their lines, and what the till keeps about it while
''' it is open or stored as a track (a table or tab).
''' </summary>
Partial Public Class cTransaction

    ' The bills by position; TransactionPos is the one being worked on.
    <Newtonsoft.Json.JsonProperty> Private m_colBills As New SortedList(Of Integer, cTransactionItems)
    <Newtonsoft.Json.JsonProperty> Private m_iTransactionPos As Integer
    <Newtonsoft.Json.JsonProperty> Private m_iCovers As Integer

    Public Sub New()
        TransactionGUID = Guid.NewGuid.ToString
        TimeCreated = Date.Now
        TransactionPos = 1
    End Sub

    Public Sub New(ByVal eType As eTrackType, ByVal lOffset As Long, ByVal lClerkID As Long, ByVal iEcrNo As Integer, ByVal bTraining As Boolean,
                   ByVal lLocation As Long, ByVal bEngineer As Boolean, ByVal iSeatingArea As Integer)
        Me.New()
        TrackType = eType
        Me.Offset = lOffset
        ClerkCreatedSale = lClerkID
        FirstClerkSoldItem = lClerkID
        LastStoredClerk = lClerkID
        EcrCreatedSale = iEcrNo
        LastTerminalUsed = iEcrNo
        TrainingTrack = bTraining
        Location = CInt(lLocation)
        EngineerTrack = bEngineer
        SeatingArea = iSeatingArea
    End Sub

#Region "What the sale keeps"
    ' Whether the sale is kept on this till alone (stored locally), away from the master terminal.
    Public Property LocalMode As Boolean

    Public Property TransactionGUID As String = String.Empty
    Public Property TransNo As Long
    Public Property TimeCreated As Date
    Public Property TrackType As eTrackType
    Public Property Offset As Long
    Public Property TrackName As String = String.Empty
    Public Property TrackNumber As Long
    Public Property TrackStatus As eTrackStatus
    Public Property TrackFileSent As String = String.Empty
    Public Property TrainingTrack As Boolean
    Public Property EngineerTrack As Boolean
    Public Property Location As Integer
    Public Property SeatingArea As Integer
    Public Property BillNo As Long
    Public Property BillPrintTime As Date
    Public Property LastBillPrintTimeWarning As Date
    Public Property ClerkCreatedSale As Long
    Public Property EcrCreatedSale As Integer
    Public Property CreatedOnMasterTerminal As Integer
    Public Property FirstClerkSoldItem As Long
    Public Property LastActiveClerk As cClerkRec
    Public Property LastStoredClerk As Long
    Public Property LastStoredTime As Date
    Public Property LastEcrStored As Integer
    Public Property LastTerminalUsed As Integer
    Public Property LockedToClerk As Long
    Public Property ClerkForNextPickup As Long
    Public Property EFTLockECR As Integer
    Public Property FirstBusinessDate As Date
    Public Property DateCashedOffSale As Date
    Public Property SaleCashedOff As Boolean
    Public Property SuspendedSale As Boolean
    Public Property RecalledTransaction As Boolean
    Public Property HasJustSplit As Boolean
    ' A change to the sale's lines works its taxes out again (with the options a bill print uses), so
    ' every reader of its taxes and totals gets them; a stored sale keeps the taxes it was stored with.
    <Newtonsoft.Json.JsonIgnore> Public Property TransactionChanged As Boolean
        Get
            Return m_bTransactionChanged
        End Get
        Set(ByVal value As Boolean)
            m_bTransactionChanged = value
            If value Then CalcTaxes(Nothing, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SmartPriceAdjustment_AdjustPrice), If(m_objLastEcr Is Nothing, 0, m_objLastEcr.DefaultSeatArea),
                                    cGlobalOptions.GetOption.m_eTaxCalcSystem, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.General_CalcExtraVatOnOffer), False,
                                    cGlobalOptions.GetOption.m_iDefaultTaxRate, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Dolphin_ShiftMasterNumberIsZero),
                                    m_objLastEcr, String.Empty, LastActiveClerk, Nothing, Nothing, Nothing, Nothing, "TransactionChanged")
        End Set
    End Property
    <Newtonsoft.Json.JsonProperty("TransactionChanged")> Private m_bTransactionChanged As Boolean
    ' The terminal the last line was sold on (its default seating area taxes the lines that name none).
    Private m_objLastEcr As cECRRec
    Public Property RefreshJournalOnNextKey As Boolean
    Public Property TransactionSaleType As cTransItem.eLineSaleType
    Public Property TransactionSource As eNumTransactionSource
    Public Property TransactionMode As Integer
    Public Property OrderType As eNumOrderType
    Public Property OriginalTransID As Long
    Public Property RCount As Long
    Public Property CustomerFeedBackID As String = String.Empty
    Public Property WorldPayID As String = String.Empty
    Public Property IntegratorId As String = String.Empty
    Public Property KitchenBrainDeviceId As String = String.Empty
    Public Property KitchenBrainEventId As String = String.Empty
    Public Property KVDocSeqNo As Long
    Public Property SentToKPs As String = String.Empty
    Public Property SentToKVs As String = String.Empty
    Public Property OrderKPStatus As OrderKPStatuses
    Public Property PriorityOrder As Boolean
    Public Property ConfirmOnPos As Boolean
    Public Property PastKioskStart As Boolean
    Public Property MinCookingTimeMins As Double
    Public Property PrintOrderToKPDateTime As Date
    Public Property CourseStatusRec As cPrintGroupRec
    Public Property ResBookingRef As String = String.Empty
    Public Property ResCheckID As String = String.Empty
    Public Property ResStatus As eNumResStatus
    Public Property ResType As eNumResType
    Public Property TableReservationStatus As eNumResStatus
    Public Property DeliveryLocation As String = String.Empty
    Public Property WebOrderNo As Long
    Public Property WebOrderDisplayNo As String = String.Empty
    Public Property WebOrderType As eNumWebOrderType
    Public Property WebOrderName As String = String.Empty
    Public Property WebOrderNamePrintFlags As Integer
    Public Property WebOrderPhone As String = String.Empty
    Public Property WebOrderAddress1 As String = String.Empty
    Public Property WebOrderAddress2 As String = String.Empty
    Public Property WebOrderAddress3 As String = String.Empty
    Public Property WebOrderAddress4 As String = String.Empty
    Public Property WebOrderPostCode As String = String.Empty
    Public Property WebOrderCollectionTimeFrom As Date
    Public Property WebOrderCollectionTimeTo As Date
    Public Property WebOrderText As New ArrayList
    Public Property ExtraFooterDetails As New ArrayList
    Public Property PrintReceipt As Boolean
    Public Property PrintExtraReceipt As Boolean
    Public Property PrintNOSaleReceipt As Boolean
    Public Property PrintVoidTransactionReceipt As Boolean
    Public Property WritePickUpMarker As Boolean
    Public Property WriteStoreMarker As Boolean
    Public Property ServiceChargeRemoved As Boolean
    Public Property NewSubTotalItemsAdded As Boolean
    Public Property DoneSubTotal As Boolean
    Public Property LastAgeCheck As Long
    Public Property CurrentSeatNo As Integer
    Public Property Allergens As New cAllergenList
    Public Property AllergenShowWarnings As Boolean
    Public Property RefundFlags As New cRefundFlags
    Public Property WastageFlags As New cWastageFlags
    Public Property IntervalFlags As New cIntervalFlags
    Public Property ActiveCondiment As New cActiveCondiment
    Public Property CurrentModifier As New cCurrentModifier
    Public Property RevertBackSeatingArea As New cRevertBackSeatingArea
    Public Property CurrentPreFix As String = String.Empty
    Public Property CurrentSuffix As String = String.Empty
    Public Property PriceLevel As Integer
    Public Property PriceLevelSetByUser As Boolean
    Public Property BasePriceLevel As Integer
    Public Property BasePriceLevelIsTimed As Boolean
    Public Property BaseMainKeyboard As Long
    Public Property BaseQuickServiceKeyboard As Long
    Public Property PluShift As Long
    Public Property PluShiftFunctionNo As Integer
    Public Property PluShiftStaysAfterItem As Boolean
    Public Property MediaSeqNo As Long
#End Region

#Region "Bills"
    Public Property TransactionPos As Integer
        Get
            Return m_iTransactionPos
        End Get
        Set(ByVal value As Integer)
            m_iTransactionPos = value
            If Not m_colBills.ContainsKey(value) Then m_colBills.Add(value, New cTransactionItems With {.TransPos = value})
        End Set
    End Property

    ' The bill being worked on.
    Public ReadOnly Property Transaction As cTransactionItems
        Get
            Return m_colBills(m_iTransactionPos)
        End Get
    End Property

    Public Function GetTransactionObject(Optional ByVal iTransactionPos As Integer = 0) As cTransactionItems
        If iTransactionPos = 0 Then Return Transaction
        Dim objBill As cTransactionItems = Nothing
        m_colBills.TryGetValue(iTransactionPos, objBill)
        Return objBill
    End Function

    Public Function GetTransactions() As ArrayList
        Return New ArrayList(m_colBills.Values.ToList)
    End Function

    Public Function TransactionPosExists(ByVal lTransPos As Long) As Boolean
        Return m_colBills.ContainsKey(CInt(lTransPos))
    End Function

    Public Function TransactionCashedOff(ByVal lTransPos As Long) As Boolean
        Dim objBill As cTransactionItems = GetTransactionObject(CInt(lTransPos))
        Return objBill IsNot Nothing AndAlso objBill.CashedOff
    End Function

    Public ReadOnly Property TransactionCount As Integer
        Get
            Return m_colBills.Count
        End Get
    End Property

    ' Bills that hold a line.
    Public ReadOnly Property TotalTransactionCount As Integer
        Get
            Return m_colBills.Values.Where(Function(o) o.m_arrLines.Count > 0).Count
        End Get
    End Property

    Public ReadOnly Property OpenTransactionCount As Integer
        Get
            Return m_colBills.Values.Where(Function(o) Not o.CashedOff AndAlso o.m_arrLines.Count > 0).Count
        End Get
    End Property

    Public ReadOnly Property MaxTransPos As Integer
        Get
            Return If(m_colBills.Count = 0, 0, m_colBills.Keys.Max)
        End Get
    End Property

    ' The positions of the bills still to be paid (each position under its own number).
    Public Function GetNonCashedOffTransPOS() As SortedList
        Dim colRet As New SortedList
        For Each objBill As cTransactionItems In m_colBills.Values
            If Not objBill.CashedOff AndAlso objBill.m_arrLines.Count > 0 Then colRet.Add(objBill.TransPos, objBill.TransPos)
        Next
        Return colRet
    End Function

    Public Sub MoveFirstTransaction()
        TransactionPos = m_colBills.Keys.First
    End Sub

    Public Sub MoveNextTransaction()
        Dim iNext As Integer = m_colBills.Keys.Where(Function(i) i > m_iTransactionPos).DefaultIfEmpty(0).Min
        TransactionPos = If(iNext = 0, m_iTransactionPos + 1, iNext)
    End Sub

    Public Sub MoveBackTransaction()
        Dim iPrev As Integer = m_colBills.Keys.Where(Function(i) i < m_iTransactionPos).DefaultIfEmpty(0).Max
        If iPrev > 0 Then TransactionPos = iPrev
    End Sub

    ' The bill being worked on is paid: its sale's close time is now (what the partner completions after it send); the
    ' bill still counts among the open bills until EndTransaction cashes it off, as the payment's caller asks between the two.
    Public Sub EndSubTransaction()
        DateCashedOffSale = Date.Now
    End Sub
#End Region

#Region "Lines"
    ' The lines of the bill being worked on.
    Private ReadOnly Property Lines As List(Of cTransItem)
        Get
            Return Transaction.m_arrLines
        End Get
    End Property

    ' The lines of every bill.
    Private Function AllLines() As IEnumerable(Of cTransItem)
        Return m_colBills.Values.SelectMany(Function(o) o.m_arrLines)
    End Function

    Private Function LinesOf(ByVal iTransPos As Integer) As List(Of cTransItem)
        Dim objBill As cTransactionItems = GetTransactionObject(iTransPos)
        Return If(objBill Is Nothing, New List(Of cTransItem), objBill.m_arrLines)
    End Function

    Private Shared Function Matching(ByVal arrLines As IEnumerable(Of cTransItem), ByVal eType As cTransItem.eLineTypes, ByVal bCorrectedToo As Boolean, Optional ByVal lOffset As Long = 0) As ArrayList
        Dim arrRet As New ArrayList
        For Each objLine As cTransItem In arrLines
            If (eType = cTransItem.eLineTypes.eNone OrElse objLine.LineType = eType) AndAlso (bCorrectedToo OrElse Not objLine.ErrorCorrected) AndAlso (lOffset = 0 OrElse objLine.Offset = lOffset) Then arrRet.Add(objLine)
        Next
        Return arrRet
    End Function

    Public Function GetLineItems(ByVal eType As cTransItem.eLineTypes, Optional ByVal lOffset As Long = 0) As ArrayList
        Return Matching(Lines, eType, True, lOffset)
    End Function

    ' eNone: every uncorrected line of the bill.
    Public Function GetLineItemsNotCorrected(Optional ByVal eType As cTransItem.eLineTypes = cTransItem.eLineTypes.eNone, Optional ByVal lOffset As Long = 0) As ArrayList
        Return Matching(Lines, eType, False, lOffset)
    End Function

    Public Function GetLineItemsNotCorrectedWithALLTransPOS(ByVal eType As cTransItem.eLineTypes) As ArrayList
        Return Matching(AllLines, eType, False)
    End Function

    Public Function GetLineItemsNotCorrectedWithTransPOS(ByVal eType As cTransItem.eLineTypes, ByVal iTransPos As Integer) As ArrayList
        Return Matching(LinesOf(iTransPos), eType, False)
    End Function

    Public Function GetLineItemsWithTransPOS(ByVal eType As cTransItem.eLineTypes, ByVal iTransPos As Integer) As ArrayList
        Return Matching(LinesOf(iTransPos), eType, True)
    End Function

    Public Function GetLineItemWithTransPOS(ByVal eType As cTransItem.eLineTypes, ByVal iTransPos As Integer) As cTransItem
        Return LinesOf(iTransPos).FirstOrDefault(Function(o) o.LineType = eType AndAlso Not o.ErrorCorrected)
    End Function

    ' The first uncorrected line of the type.
    Public Function GetLineItem(ByVal eType As cTransItem.eLineTypes) As cTransItem
        Return Lines.FirstOrDefault(Function(o) o.LineType = eType AndAlso Not o.ErrorCorrected)
    End Function

    Public Function GetLastLineItem(ByVal eType As cTransItem.eLineTypes) As cTransItem
        Return Lines.LastOrDefault(Function(o) o.LineType = eType AndAlso Not o.ErrorCorrected)
    End Function

    ' The uncorrected lines of the type that carry the reference (a payment's terminal and sequence).
    Public Function GetLineItemsWithRef(ByVal eType As cTransItem.eLineTypes, ByVal szReference As String) As ArrayList
        Dim arrRet As ArrayList = Matching(Lines, eType, False)
        For i As Integer = arrRet.Count - 1 To 0 Step -1
            If CType(arrRet(i), cTransItem).Reference <> szReference Then arrRet.RemoveAt(i)
        Next
        Return If(arrRet.Count = 0, Nothing, arrRet)
    End Function

    ' The line of the bill being worked on under its journal key.
    Public Function Item(ByVal szKey As String) As cTransItem
        Return Lines.FirstOrDefault(Function(o) o.Key = szKey)
    End Function

    ' A line of any bill by its key.
    Public Function FindItem(ByVal szKey As String) As cTransItem
        Return AllLines.FirstOrDefault(Function(o) o.Key = szKey)
    End Function

    ' The line shown on the journal under the key.
    Public Function GetJournalItem(ByVal szKey As String) As cTransItem
        Dim objLine As cTransItem = Item(szKey)
        Return If(objLine Is Nothing OrElse objLine.HiddenOnJournal, Nothing, objLine)
    End Function

    ' The lines shown on the journal: those not hidden from it.
    Public ReadOnly Property JournalItems As ArrayList
        Get
            Return New ArrayList(Lines.Where(Function(o) Not o.HiddenOnJournal).ToList)
        End Get
    End Property

    ' Copies of the lines of the bill being worked on.
    Public ReadOnly Property ClonedItemsArray As ArrayList
        Get
            Return New ArrayList(Lines.Select(Function(o) o.Clone).ToList)
        End Get
    End Property

    Public Function GetCondiments(ByVal szMainPluKey As String) As ArrayList
        Return New ArrayList(Lines.Where(Function(o) o.SoldAsCondiment AndAlso o.MainPlu IsNot Nothing AndAlso o.MainPlu.Key = szMainPluKey).ToList)
    End Function

    Public Function GetCondimentsFromLineKey(ByVal lLineKey As Long) As ArrayList
        Return New ArrayList(Lines.Where(Function(o) o.SoldAsCondiment AndAlso o.MainPlu IsNot Nothing AndAlso o.MainPlu.LineKey = lLineKey).ToList)
    End Function

    ' The key of the main item's last condiment, empty when it has none.
    Public Function LastCondiMentKey(ByVal objMainPlu As cTransItem) As String
        Dim objLast As cTransItem = GetCondiments(objMainPlu.Key).Cast(Of cTransItem).LastOrDefault
        Return If(objLast Is Nothing, String.Empty, objLast.Key)
    End Function

    ' The key of the last line of the item: its last condiment, else the item itself.
    Public Function LastCondItemKey(ByVal objMainPlu As cTransItem) As String
        Dim szKey As String = LastCondiMentKey(objMainPlu)
        Return If(szKey.Length > 0, szKey, objMainPlu.Key)
    End Function

    ' The key of the nearest line of the type above the line, empty when there is none.
    Public Function getKeyAbove(ByVal objItem As cTransItem, ByVal eType As cTransItem.eLineTypes) As String
        Dim iIndex As Integer = Lines.IndexOf(objItem)
        For i As Integer = iIndex - 1 To 0 Step -1
            If Lines(i).LineType = eType AndAlso Not Lines(i).ErrorCorrected Then Return Lines(i).Key
        Next
        Return String.Empty
    End Function

    ' The item of a set of options that the others hang from.
    Public Function GetMainPluModItem(ByVal szPluModGUID As String) As cTransItem
        Return Lines.FirstOrDefault(Function(o) o.PluModGUID = szPluModGUID AndAlso o.LinkedPluModGUID.Length = 0 AndAlso Not o.ErrorCorrected)
    End Function

    ' The uncorrected lines of a set of options, by key.
    Public Function GetPluModItems(ByVal szPluModGUID As String) As Hashtable
        Dim colRet As New Hashtable
        For Each objLine As cTransItem In Lines
            If Not objLine.ErrorCorrected AndAlso (objLine.PluModGUID = szPluModGUID OrElse objLine.LinkedPluModGUID = szPluModGUID) Then colRet(objLine.Key) = objLine
        Next
        Return colRet
    End Function

    Public Function GetItemFromOrderID(ByVal szOrderID As String) As cTransItem
        Return Lines.FirstOrDefault(Function(o) o.OrderID = szOrderID AndAlso Not o.ErrorCorrected)
    End Function

    Public Function GetItemFromPepperLineKey(ByVal szLineKey As String) As cTransItem
        Return AllLines.FirstOrDefault(Function(o) o.PepperLineKey = szLineKey AndAlso Not o.ErrorCorrected)
    End Function

    ' How many of the PLU the sale holds.
    Public Function GetPluQty(ByVal lPluNo As Long) As Integer
        Return AllLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem AndAlso o.Offset = lPluNo AndAlso Not o.ErrorCorrected).Sum(Function(o) o.Quantity)
    End Function

    ' The pepper line keys already in the sale.
    Public ReadOnly Property getExistingPepperKeys As Hashtable
        Get
            Dim colRet As New Hashtable
            For Each objLine As cTransItem In AllLines
                If objLine.PepperLineKey.Length > 0 AndAlso Not colRet.ContainsKey(objLine.PepperLineKey) Then colRet.Add(objLine.PepperLineKey, objLine)
            Next
            Return colRet
        End Get
    End Property
#End Region

#Region "Counts"
    Private Function ItemLines(ByVal bCorrectedToo As Boolean) As IEnumerable(Of cTransItem)
        Return Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem AndAlso (bCorrectedToo OrElse Not o.ErrorCorrected))
    End Function

    ' The lines of the bill that show on the journal.
    Public Function ItemsCount(ByVal bCorrectedToo As Boolean) As Integer
        Return Lines.Where(Function(o) Not o.HiddenOnJournal AndAlso (bCorrectedToo OrElse Not o.ErrorCorrected)).Count
    End Function

    ' Items of every bill (the lines sold, not the markers and messages kept beside them).
    Public ReadOnly Property AllTransItemsCount As Long
        Get
            Return AllLines.Count(Function(o) o.LineType = cTransItem.eLineTypes.eItem)
        End Get
    End Property

    Public Function StoredItemsCount(ByVal bCorrectedToo As Boolean) As Integer
        Return ItemLines(bCorrectedToo).Where(Function(o) o.Stored).Count
    End Function

    ' The quantity of items sold; condiments count only when asked for.
    Public Function PluCount(Optional ByVal bCorrectedToo As Boolean = False, Optional ByVal bCondimentsToo As Boolean = False) As Long
        Return ItemLines(bCorrectedToo).Where(Function(o) bCondimentsToo OrElse Not o.SoldAsCondiment).Sum(Function(o) CLng(o.Quantity))
    End Function

    ' Item lines of the bill, or of every bill.
    Public Function TotalItemsCount(ByVal bAllBills As Boolean, ByVal bCorrectedToo As Boolean) As Long
        Dim arrLines As IEnumerable(Of cTransItem) = If(bAllBills, AllLines, Lines)
        Return arrLines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem AndAlso (bCorrectedToo OrElse Not o.ErrorCorrected)).Count
    End Function

    ' Lines that add to the subtotal; eLeaveOut names a line type that is not counted.
    Public Function SubTotalItemCount(Optional ByVal bCorrectedToo As Boolean = False, Optional ByVal bStoredToo As Boolean = True,
                                      Optional ByVal eLeaveOut As cTransItem.eLineTypes = cTransItem.eLineTypes.eNone) As Integer
        Return Lines.Where(Function(o) o.AddToSubTotal AndAlso (bCorrectedToo OrElse Not o.ErrorCorrected) AndAlso (bStoredToo OrElse Not o.Stored) _
                               AndAlso (eLeaveOut = cTransItem.eLineTypes.eNone OrElse o.LineType <> eLeaveOut)).Count
    End Function

    ' Lines that add to the subtotal, corrected ones too, stored ones only when asked for.
    Public Function SubTotalItemCountWithCorrections(ByVal bStoredToo As Boolean) As Integer
        Return SubTotalItemCount(True, bStoredToo)
    End Function

    ' Lines a clerk may still correct (stored ones only when asked for).
    Public Function ItemsThatCanBeCorrected(ByVal bStoredToo As Boolean) As Integer
        Return Lines.Where(Function(o) o.AllowErrorCorrect AndAlso Not o.ErrorCorrected AndAlso o.AddToSubTotal AndAlso (bStoredToo OrElse Not o.Stored)).Count
    End Function

    Public ReadOnly Property ItemCountWithNoPrintGroup As Integer
        Get
            Return ItemLines(False).Where(Function(o) o.PrinterGroup = 0).Count
        End Get
    End Property

    Public ReadOnly Property GetHighestPrinterGroup As Long
        Get
            Return ItemLines(False).Select(Function(o) o.PrinterGroup).DefaultIfEmpty(0).Max
        End Get
    End Property

    ' The longest cooking time among the items.
    Public ReadOnly Property CookingTimeMins As Double
        Get
            Return ItemLines(False).Select(Function(o) o.CookingTimeMins).DefaultIfEmpty(0).Max
        End Get
    End Property

    ' When the order goes to the kitchen: the longest cooking time, at least iMinutes, before it is due.
    Public Sub CalcKPPrintTime(ByVal iMinutes As Integer)
        Dim dtDue As Date = If(WebOrderCollectionTimeFrom.Year > 1900, WebOrderCollectionTimeFrom, Date.Now)
        PrintOrderToKPDateTime = dtDue.AddMinutes(-Math.Max(Math.Max(CookingTimeMins, MinCookingTimeMins), iMinutes))
    End Sub

    Public ReadOnly Property LastDateTimeSold As Date
        Get
            Return Lines.Select(Function(o) o.DateTimeSold).DefaultIfEmpty(TimeCreated).Max
        End Get
    End Property

    ' The covers of the sale; bAtLeastOne counts a sale without covers as one.
    Public Function Covers(Optional ByVal bAtLeastOne As Boolean = False) As Integer
        Return If(bAtLeastOne AndAlso m_iCovers < 1, 1, m_iCovers)
    End Function
#End Region

#Region "The lists as collections"
    ' Values in order under their keys, as the till's code walks them.
    Friend Shared Function ToCollection(Of T)(ByVal arrValues As IEnumerable(Of T), ByVal fnKey As Func(Of T, String)) As cCollection
        Dim colRet As New cCollection
        For Each objValue As T In arrValues
            colRet.AddItem(fnKey(objValue), objValue)
        Next
        Return colRet
    End Function

    ' The lines of the bill being worked on, in sale order, by key.
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property TransItems As cCollection
        Get
            Return ToCollection(Lines, Function(o) o.Key)
        End Get
    End Property

    ' The bills, by their position.
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property Transactions As cCollection
        Get
            Return ToCollection(m_colBills.Values, Function(o) CStr(o.TransPos))
        End Get
    End Property

    ' The payments, of the bill being worked on or of every bill: its media lines, and its cash back as the payment out it
    ' is (a copy of its line, on its cash back media, its value taken off).
    Public Function Medias(ByVal bAllBills As Boolean) As cCollection
        Dim colRet As New cCollection
        For Each objLine As cTransItem In If(bAllBills, AllLines, Lines)
            If objLine.LineType = cTransItem.eLineTypes.eMedia Then
                colRet.AddItem(objLine.Key, objLine)
            ElseIf objLine.LineType = cTransItem.eLineTypes.Cashback Then
                Dim objPaidOut As cTransItem = objLine.Clone()
                objPaidOut.TotalValue = -objLine.TotalValue
                colRet.AddItem(objLine.Key, objPaidOut)
            End If
        Next
        Return colRet
    End Function
#End Region

End Class
