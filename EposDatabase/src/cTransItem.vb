''' <summary>
''' One line of a sale (a sold item, media, change, adjustment or any other kind named in
''' eLineTypes) with its flat properties, plus private state that Newtonsoft serialises through its
''' JsonProperty attributes. The line's value is stored once, as set; TotalValue takes the comp off,
''' SaleSign and SaleValue turn it negative for a refunded line, and the adjustment, tax and
''' room-posting members build on those. Kitchen printer and video sends are tracked per slot 1 to
''' 16: a wanted slot needs a send while its recorded quantity differs from SentQty, and the caller
''' records each send with SetLastSent...Qty. Condiment lists exist only while the item is being
''' sold, and Clone gives a copy its own send arrays and lists but keeps the same keys. Each new
''' line gets a fresh GUID Key and the next LineKey from a shared counter.
''' </summary>
Public Class cTransItem

    Public Property AdHocCondiment As Boolean
    Public Property AddSource As eAddSource
    Public Property AddToSubTotal As Boolean
    Public Property AdjustmentRewardType As enumAdjustmentRewardType
    ''' <summary>
    ''' True unless set otherwise, so a new line starts open to error correction.
    ''' </summary>
    Public Property AllowErrorCorrect As Boolean = True
    Public Property AltDescription As String = String.Empty
    Public Property AltDescription2 As String = String.Empty
    Public Property AltDescription3 As String = String.Empty
    Public Property ApiStatus As eApiStatus
    ''' <summary>
    ''' Left Nothing until set; Clone copies the list only when one exists.
    ''' </summary>
    Public Property AssignedBaskets As List(Of Integer)
    Public Property AuthCode As String = String.Empty
    Public Property AutoAddedLine As Boolean
    Public Property BackColour As Color
    Public Property BillNo As Long
    Public Property BonusPoints As Long
    Public Property BookingRef As String = String.Empty
    Public Property BrandId As Long
    Public Property BusDateSold As Date
    Public Property CardBalance As Double
    Public Property CardCashUsed As Double
    Public Property CardEnabled As Boolean
    Public Property CardExpireDate As Date
    Public Property CardIssuedDate As Date
    Public Property CardNoHash As String = String.Empty
    Public Property CardNoUsed As String = String.Empty
    Public Property CardPointsGained As Long
    Public Property CardPointsUsed As Long
    Public Property CardTypeUsed As eCardType
    Public Property CashBackMedia As Boolean
    Public Property CashLessTransGUID As String = String.Empty
    Public Property ChangeValue As Double
    Public Property CheckedInName As String = String.Empty
    Public Property ClerkManagerOverride As Long
    Public Property ClerkSoldItem As Long
    Public Property ComoSource As eComoIdentifier
    Public Property CompCode As Long
    ''' <summary>
    ''' Taken off the stored value by TotalValue; a comp of 4.00 on a line set to 10.00 reads back
    ''' as 6.00.
    ''' </summary>
    Public Property CompValue As Double
    Public Property CompedItem As Boolean
    Public Property CondimentListPositionUsed As Integer
    Public Property CondimentValue As Double
    Public Property CondimentsGrouped As Boolean
    Public Property CookingTimeMins As Double
    Public Property CorrectedStatus As eCorrectionType
    Public Property CorrectionPrinted As Boolean
    Public Property CountDownGroup As Long
    Public Property CoversAppliedAdjustment As Boolean
    Public Property CoversFactor As Double
    Public Property CreditLimit As Double
    Public Property CreditType As eCreditType
    Public Property CurrencySymbol As String = String.Empty
    Public Property CustomerNo As Long
    Public Property DateTimeSold As Date
    Public Property Description As String = String.Empty
    Public Property DoesNotEffectQty As Boolean
    Public Property DontShowOnReceiptIfZeroValue As Boolean
    Public Property DrawerFired As Boolean
    Public Property EcrLocationSoldAt As Long
    Public Property EcrSoldItem As Long
    Public Property EmployeeCardNoUsed As String = String.Empty
    Public Property EmployeeMedia As Boolean
    Public Property EmployeeRewardID As String = String.Empty
    Public Property EmployeeSpendLimits As String = String.Empty
    Public Property ErrorCorrectReason As Long
    ''' <summary>
    ''' Negates SentQty, so once a line is corrected, every slot that recorded the positive quantity
    ''' needs a send again.
    ''' </summary>
    Public Property ErrorCorrected As Boolean
    Public Property ExchRate As Double
    Public Property FiscalDocRef As cDocumentReference
    Public Property FishBowlDiscountID As Long
    Public Property FishBowlPromoID As Integer
    Public Property FishBowlRedeptionID As String = String.Empty
    Public Property FontColour As Color
    Public Property FontName As String = String.Empty
    Public Property FontSize As Single
    Public Property FormatValueAsLong As Boolean
    Public Property GarlarexPrinted As Boolean
    Public Property GivexAddPointsReplyString As String = String.Empty
    Public Property GivexExpireDate As String = String.Empty
    Public Property GivexReplyData As String = String.Empty
    Public Property HasCondiments As Boolean
    Public Property HiddenOnJournal As Boolean
    Public Property HiddenOnReceipt As Boolean
    Public Property HotelID As Long
    Public Property IgnoreQtyForReports As Boolean
    Public Property IntData1 As Integer
    Public Property IntervalBillNumber As Long
    Public Property IntervalNumber As Long
    Public Property IsServiceCharge As Boolean
    Public Property ItemFlag1 As Long
    Public Property ItemHeld As Boolean
    Public Property ItemPrice As Double
    Public Property ItemSplitType As eItemSplitType
    Public Property JournalWritten As Boolean
    Public Property KPDescription As String = String.Empty
    Public Property KPSendNo As Integer
    Public Property KVDocID As Long
    Public Property KVDocSeqNo As Long
    ''' <summary>
    ''' Set by SetNewKey in the constructor to a new GUID as 32 hex digits with no hyphens; Clone
    ''' keeps it, so a copy shares its key until SetNewKey is called on it.
    ''' </summary>
    Public Property Key As String = String.Empty
    Public Property LastBillPrintTime As Date
    Public Property LastChecksum As String = String.Empty
    Public Property LastPassControlSendQty As Integer
    ''' <summary>
    ''' Compared with the raw Quantity by NeedKitchenBrainsSend, with no sign change for an
    ''' error-corrected line.
    ''' </summary>
    Public Property LastSentKitchenBrainQty As Integer
    Public Property LastTopUpValue As Double
    ''' <summary>
    ''' Given from the shared counter in the constructor; Clone keeps it, so a copy and its source
    ''' share a line key.
    ''' </summary>
    Public Property LineKey As Long
    Public Property LineSalesMode As eLineSalesMode
    Public Property LineSalesType As eLineSaleType
    Public Property LineType As eLineTypes
    Public Property LinkedItemKey As String = String.Empty
    Public Property LinkedLineKey As Long
    Public Property LinkedPluModGUID As String = String.Empty
    Public Property LinkedPluModKey As String = String.Empty
    Public Property LinkedReference As String = String.Empty
    Public Property LongData1 As Long
    Public Property LoyaltyMinRedemption As Integer
    Public Property LoyaltyPointValue As Double
    Public Property LoyaltyTransID As Long
    ''' <summary>
    ''' MemberwiseClone copies only this reference, so a clone points at the same main line object
    ''' as its source.
    ''' </summary>
    Public Property MainPlu As cTransItem
    Public Property MajorGroup As Long
    Public Property ManualCardEntry As Boolean
    Public Property ManualMessage As Boolean
    Public Property ManualWeightEntry As Boolean
    Public Property MediaBaseValue As Double
    Public Property MediaRestriction As Long
    Public Property MembershipType As String = String.Empty
    Public Property ModifierNo As Integer
    Public Property MultiUseDiscount As Boolean
    Public Property NeedRedemption As Boolean
    Public Property NeonPlaytechCompBalance As Double
    Public Property NeonPlaytechLoyaltyBalance As Double
    Public Property NewMember As Boolean
    Public Property OffLine As Boolean
    Public Property OffLineSchemeType As Boolean
    ''' <summary>
    ''' Key used by GetRoomPostTotals to look up the media record for a media or change line, and
    ''' written as the third field of the StockNet reply.
    ''' </summary>
    Public Property Offset As Long
    Public Property OnLineCode As String = String.Empty
    Public Property OnePointWorth As Double
    Public Property OpeningBalance As Double
    Public Property OrderID As String = String.Empty
    Public Property OriginalLineNum As Long
    Public Property OtherCurrencyCode As String = String.Empty
    Public Property PLUPrefix As String = String.Empty
    Public Property PLUSuffix As String = String.Empty
    Public Property PassCode As String = String.Empty
    Public Property PassPhrase As String = String.Empty
    Public Property PendingCallBack As Integer
    Public Property PepperLineKey As String = String.Empty
    Public Property PepperLocationID As String = String.Empty
    Public Property PepperReference As String = String.Empty
    Public Property PepperRefundLineID As Long
    Public Property PepperRewardID As String = String.Empty
    Public Property PlayLinkBookingRef As Long
    Public Property PlayLinkGroup As Long
    Public Property PluModGUID As String = String.Empty
    Public Property PluWeight As Double
    Public Property PointsDescription As String = String.Empty
    Public Property PostedToRoom As String = String.Empty
    Public Property PreAuthIncrement As Double
    Public Property PriceLevel As Integer
    Public Property PriceWasOverride As Boolean
    Public Property PrimaryGroup As Long
    Public Property PrintGroupModified As Boolean
    Public Property PrintRececiptDescUnderDesc As Boolean
    Public Property PrintText1 As String = String.Empty
    Public Property PrintText2 As String = String.Empty
    Public Property PrinterGroup As Long
    Public Property PrinterGroupKVLineNo As Integer
    Public Property ProfileID As Integer
    Public Property QSRCheckNo As Long
    Public Property QSRCourseNo As Long
    Public Property QSRItemNumber As Long
    Public Property QSRItemType As Integer
    Public Property QSRParentItemNumber As Long
    Public Property QtyMultiplyer As Integer
    ''' <summary>
    ''' The line's unit count; KPSendQty, KVSendQty, SentQty, StockQtyForOne and ReduceQty all read
    ''' or change it.
    ''' </summary>
    Public Property Quantity As Integer
    Public Property QuantityColoumHidden As Boolean
    Public Property ReaderType As cKeyboardWedge.ReaderTypes
    Public Property ReasonCode As Long
    Public Property ReceiptDescription As String = String.Empty
    Public Property RedeemVoucherAtEnd As Boolean
    Public Property Reference As String = String.Empty
    ''' <summary>
    ''' Has no effect on the sign of the line; SaleSign reads only Refunded.
    ''' </summary>
    Public Property RefundType As eRefundType
    ''' <summary>
    ''' Makes SaleSign -1, so SaleValue and the room-posting values of the line go negative while
    ''' its stored value and taxes stay positive.
    ''' </summary>
    Public Property Refunded As Boolean
    Public Property ReservationID As Long
    Public Property RoomDescription As String = String.Empty
    Public Property RoomFolioID As String = String.Empty
    Public Property RoomNo As String = String.Empty
    Public Property RoomPostedValue As Double
    Public Property RoomSiteIdOffset As Long
    Public Property RoomsAreaID As String = String.Empty
    Public Property RoomsEventModuleID As Integer
    Public Property RoomsExtraPrinter As Integer
    Public Property RoomsPersonID As Integer
    Public Property RoomsSiteID As String = String.Empty
    Public Property SalesGroup As Long
    Public Property SchemeNoUsed As Long
    Public Property SeatNo As Integer
    Public Property SeatingArea As Integer
    Public Property SecondaryDesc As String = String.Empty
    Public Property SentToKPKV As Boolean
    Public Property SetMenuAdjustments As Double
    ''' <summary>
    ''' Added back by TotalValueIgnoreSetMenu.
    ''' </summary>
    Public Property SetMenuDeductionValueForCondiment As Double
    Public Property SizeDescriptionOnJournal As String = String.Empty
    Public Property SoldAsCondiment As Boolean
    Public Property SoldFrom_GroupsKeyboard As Boolean
    Public Property SoldFrom_KeyboardNo As Long
    Public Property SoldFrom_KeyboardPageNo As Integer
    Public Property SoldFrom_QuickServiceKeyboardNo As Long
    Public Property StockModifier As Double
    ''' <summary>
    ''' Divided by Quantity in StockQtyForOne and reduced with it in ReduceQty.
    ''' </summary>
    Public Property StockQuantity As Double
    Public Property Stored As Boolean
    Public Property StringData1 As String = String.Empty
    Public Property StringData2 As String = String.Empty
    Public Property SubTotalAppliedAdjustment As Boolean
    Public Property SubTotalAtTime As Double
    Public Property SubTotalPerformed As Boolean
    Public Property TabID As String = String.Empty
    Public Property TaxRateUsed As Double
    Public Property TicketsPrinted As Integer
    Public Property TicketsToPrint As Integer
    Public Property TrackStoreGUID As String = String.Empty
    Public Property TransactionRef As String = String.Empty
    Public Property UpSoldFromPLU As Long
    Public Property Updated As Boolean
    ''' <summary>
    ''' Matched case-insensitively by HasUserId.
    ''' </summary>
    Public Property UserID As String = String.Empty
    Public Property ValueColoumHidden As Boolean
    Public Property ValueDescription As String = String.Empty
    Public Property ValueSentToYOYO As Double
    Public Property VerifyMethod As eVerifyMethod
    Public Property VerifyResult As eVerifyResult
    Public Property VoucherBurned As Boolean
    Public Property VoucherCodeUsed As String = String.Empty
    ''' <summary>
    ''' Compared with the voucher system asked for in GetVouchersUsed, on the adjustment lines and
    ''' on the media lines that paid shares.
    ''' </summary>
    Public Property VoucherSystem As Integer
    Public Property WalletId As String = String.Empty
    Public Property WantNotifications As Boolean

    ' Each new line gets its own journal key and a line key above every key handed out before it.
    Private Shared s_lLastLineKey As Long = Date.Now.Ticks \ TimeSpan.TicksPerSecond
    ' What was last sent to each kitchen printer and video (slots 1 to 16), and where the line
    ' goes; a corrected line records its quantity negated.
    <Newtonsoft.Json.JsonProperty> Private m_arrLastSentKPQty(16) As Integer
    ''' <summary>
    ''' Arrays declared with bound 16 have 17 elements, 0 to 16; the loops below use 1 to 16, so
    ''' element 0 is never read by them, and a public accessor called with a slot above 16 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty> Private m_arrLastSentKVQty(16) As Integer
    <Newtonsoft.Json.JsonProperty> Private m_arrWantKPSend(16) As Boolean
    <Newtonsoft.Json.JsonProperty> Private m_arrWantKVSend(16) As Boolean
    ''' <summary>
    ''' Each redemption carries a transaction GUID; lookups and removal act on the first one with a
    ''' matching GUID.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty> Private m_arrRedemptions As New List(Of cEmployeeRedemption)
    ''' <summary>
    ''' Rewards are appended in order; GetLoyaltyRewardFromID returns the first with a matching ID.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty> Private m_arrLoyaltyRewards As New List(Of cTransactionItems.cLoyaltyInfo.cCounterResult)
    ' The line's value as set, comps included; TotalValue is what is left after the comp.
    <Newtonsoft.Json.JsonProperty> Private m_dTotalValue As Double

    ' The adjustments on the line, the media voucher shares paid on it, and its taxes by rate.
    <Newtonsoft.Json.JsonProperty> Private m_arrAdjustments As New List(Of cAdjustmentTotal)
    ''' <summary>
    ''' Each entry holds the paying media line and the value it put on this line; GetVouchersUsed
    ''' reads the media line's voucher system.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty> Private m_arrMediaShares As New List(Of cAddAdjustmentTotal)
    ''' <summary>
    ''' AddManualTax removes any entry with the same tax number before adding its own, so that path
    ''' leaves one entry per tax number.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty> Private m_arrTaxes As New List(Of cTaxRatesRec)

    ''' <summary>
    ''' Newtonsoft also builds a line through this constructor before it fills in the stored values,
    ''' so a deserialised line uses up a counter value, and its Key, LineKey and DateTimeSold are
    ''' then replaced by stored values where these are present.
    ''' </summary>
    Public Sub New()
        SetNewKey()
        ' Interlocked.Increment returns the new value atomically, so two lines created on
        ' different threads at the same moment still get different keys. The counter starts at a
        ' count of seconds, so a later run begins above the keys of an earlier one as long as that
        ' run handed out fewer keys than the seconds that passed between the two starts.
        LineKey = Threading.Interlocked.Increment(s_lLastLineKey)
        DateTimeSold = Date.Now
    End Sub

    ''' <summary>
    ''' JsonIgnore because the stored field is serialised itself. The getter takes the comp off but
    ''' the setter stores the value as given: with a comp of 2.00, setting 10.00 reads back 8.00,
    ''' and writing 8.00 back would then read 6.00.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore> Public Property TotalValue As Double
        Get
            Return m_dTotalValue - CompValue
        End Get
        Set(ByVal value As Double)
            m_dTotalValue = value
        End Set
    End Property

    ''' <summary>
    ''' The stored value, with the comp still in it.
    ''' </summary>
    Public ReadOnly Property TotalValueIgnoreComps As Double
        Get
            Return m_dTotalValue
        End Get
    End Property

    ' How the line goes into the sale: a refunded line keeps its quantity, value and taxes as sold
    ' (unsigned), and the sale takes them off.
    Friend ReadOnly Property SaleSign As Integer
        Get
            Return If(Refunded, -1, 1)
        End Get
    End Property

    Friend ReadOnly Property SaleValue As Double
        Get
            Return SaleSign * TotalValue
        End Get
    End Property

    ' The value before this condiment's set-menu deduction came off it.
    Public ReadOnly Property TotalValueIgnoreSetMenu As Double
        Get
            Return TotalValue + SetMenuDeductionValueForCondiment
        End Get
    End Property

    Public ReadOnly Property DateSold As String
        Get
            ' In a .NET custom format "/" is the current culture's date separator, so the text
            ' depends on the machine's culture.
            Return DateTimeSold.ToString("dd/MM/yyyy")
        End Get
    End Property

    Public ReadOnly Property TimeSold As String
        Get
            ' ":" is likewise the culture's time separator.
            Return DateTimeSold.ToString("HH:mm:ss")
        End Get
    End Property

    Public ReadOnly Property XMLFriendlyDescription As String
        Get
            ' SecurityElement.Escape replaces <, >, &, " and ' with XML entities.
            Return Security.SecurityElement.Escape(Description)
        End Get
    End Property

    ' The kitchen is sent the line's quantity; GetLastSent... holds what each slot already has.
    Public ReadOnly Property KPSendQty As Integer
        Get
            ' The raw quantity; unlike SentQty it is not negated for an error-corrected line.
            Return Quantity
        End Get
    End Property

    Public ReadOnly Property KVSendQty As Integer
        Get
            Return Quantity
        End Get
    End Property

    ' A kitchen printer wants the line while it does not hold it as it stands (SetLastSentKPQty
    ' records what a send gave it).
    Public Property WantKPSend(ByVal iSlot As Integer) As Boolean
        Get
            Return m_arrWantKPSend(iSlot) AndAlso m_arrLastSentKPQty(iSlot) <> SentQty
        End Get
        Set(ByVal value As Boolean)
            m_arrWantKPSend(iSlot) = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns only the flag, with no check of what was sent; NeedKVSend does make that
    ''' check.
    ''' </summary>
    Public Property WantKVSend(ByVal iSlot As Integer) As Boolean
        Get
            Return m_arrWantKVSend(iSlot)
        End Get
        Set(ByVal value As Boolean)
            m_arrWantKVSend(iSlot) = value
        End Set
    End Property

    ''' <summary>
    ''' The quantity a kitchen printer slot was last recorded as holding; 0 until SetLastSentKPQty
    ''' is called or after ClearKPKVSendQty.
    ''' </summary>
    Public Function GetLastSentKPQty(ByVal iSlot As Integer) As Integer
        Return m_arrLastSentKPQty(iSlot)
    End Function

    ''' <summary>
    ''' Called by the sender after a send so WantKPSend and NeedKPSend stop asking for it; storing
    ''' SentQty is what clears the need.
    ''' </summary>
    Public Sub SetLastSentKPQty(ByVal iSlot As Integer, ByVal iQty As Integer)
        m_arrLastSentKPQty(iSlot) = iQty
    End Sub

    ''' <summary>
    ''' Kitchen video counterpart of GetLastSentKPQty.
    ''' </summary>
    Public Function GetLastSentKVQty(ByVal iSlot As Integer) As Integer
        Return m_arrLastSentKVQty(iSlot)
    End Function

    ''' <summary>
    ''' Kitchen video counterpart of SetLastSentKPQty; NeedKVSend compares this value with SentQty.
    ''' </summary>
    Public Sub SetLastSentKVQty(ByVal iSlot As Integer, ByVal iQty As Integer)
        m_arrLastSentKVQty(iSlot) = iQty
    End Sub

    ' The quantity a slot holds once this line has been sent to it.
    Private ReadOnly Property SentQty As Integer
        Get
            ' Quantity 3 gives 3, or -3 once ErrorCorrected is set.
            Return If(ErrorCorrected, -Quantity, Quantity)
        End Get
    End Property

    ''' <summary>
    ''' Stops at the first slot from 1 to 16 that is wanted and whose record differs from SentQty. A
    ''' slot not wanted never counts, whatever it holds.
    ''' </summary>
    Private Function NeedSend(ByVal arrWant() As Boolean, ByVal arrSent() As Integer) As Boolean
        For i As Integer = 1 To 16
            If arrWant(i) AndAlso arrSent(i) <> SentQty Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when any kitchen printer slot still needs this line.
    ''' </summary>
    Public ReadOnly Property NeedKPSend As Boolean
        Get
            Return NeedSend(m_arrWantKPSend, m_arrLastSentKPQty)
        End Get
    End Property

    ''' <summary>
    ''' True when any kitchen video slot still needs this line.
    ''' </summary>
    Public ReadOnly Property NeedKVSend As Boolean
        Get
            Return NeedSend(m_arrWantKVSend, m_arrLastSentKVQty)
        End Get
    End Property

    Public ReadOnly Property NeedKitchenBrainsSend As Boolean
        Get
            ' True when the quantity differs from what kitchen brain was last sent; a line never
            ' sent (0) with quantity 1 needs a send.
            Return Quantity <> LastSentKitchenBrainQty
        End Get
    End Property

    ' A split line counts as sent at its new quantity wherever the whole line had been sent.
    Public Sub ResetKPKVSendQty()
        ' Only slots already sent (non-zero) are moved; a slot never sent keeps 0 and still needs
        ' a send if wanted. A line of 4 sent to slot 2 and split down to 1 gets 1 in slot 2, so
        ' slot 2 no longer needs it.
        For i As Integer = 1 To 16
            If m_arrLastSentKPQty(i) <> 0 Then m_arrLastSentKPQty(i) = SentQty
            If m_arrLastSentKVQty(i) <> 0 Then m_arrLastSentKVQty(i) = SentQty
        Next
    End Sub

    ''' <summary>
    ''' Clears recorded quantities only; the want flags stay, so every wanted slot needs a send
    ''' again unless SentQty is 0.
    ''' </summary>
    Public Sub ClearKPKVSendQty()
        Array.Clear(m_arrLastSentKPQty, 0, m_arrLastSentKPQty.Length)
        Array.Clear(m_arrLastSentKVQty, 0, m_arrLastSentKVQty.Length)
    End Sub

    Public Sub SetNewKey()
        ' A new key each call; used when a copy must stop sharing its source's key.
        Key = Guid.NewGuid.ToString("N")
    End Sub

    ''' <summary>
    ''' No lower limit: taking 3 from a quantity of 2 leaves -1, and StockQtyForOne is then taken
    ''' from the reduced figures.
    ''' </summary>
    Public Sub ReduceQty(ByVal iQty As Integer, ByVal dStockQty As Double)
        Quantity -= iQty
        StockQuantity -= dStockQty
    End Sub

    Public Function HasUserId(ByVal szUserId As String) As Boolean
        ' An empty argument gives False even when UserID is also empty; a Nothing argument fails
        ' on .Length.
        Return szUserId.Length > 0 AndAlso String.Equals(UserID, szUserId, StringComparison.OrdinalIgnoreCase)
    End Function

    ' A copy of the line with the same keys; its sent quantities, redemptions and rewards are its own.
    Public Function Clone() As cTransItem
        ' MemberwiseClone is shallow: value properties are copied and reference properties
        ' (MainPlu, FiscalDocRef, the lists) still point at the source's objects until they are
        ' replaced below.
        Dim objCopy As cTransItem = CType(MemberwiseClone(), cTransItem)
        ' The four send arrays are copied, so sends recorded on the copy leave the source's state
        ' alone.
        objCopy.m_arrLastSentKPQty = CType(m_arrLastSentKPQty.Clone, Integer())
        objCopy.m_arrLastSentKVQty = CType(m_arrLastSentKVQty.Clone, Integer())
        objCopy.m_arrWantKPSend = CType(m_arrWantKPSend.Clone, Boolean())
        objCopy.m_arrWantKVSend = CType(m_arrWantKVSend.Clone, Boolean())
        ' The new lists hold the same element objects, so a redemption, reward, adjustment, share
        ' or tax changed through one line changes in the other; only adding or removing entries
        ' stays separate.
        objCopy.m_arrRedemptions = New List(Of cEmployeeRedemption)(m_arrRedemptions)
        objCopy.m_arrLoyaltyRewards = New List(Of cTransactionItems.cLoyaltyInfo.cCounterResult)(m_arrLoyaltyRewards)
        objCopy.m_arrAdjustments = New List(Of cAdjustmentTotal)(m_arrAdjustments)
        ' The copy has no condiment lists; reading NewCondiments on it creates an empty set.
        objCopy.m_objCondiments = Nothing
        objCopy.m_arrMediaShares = New List(Of cAddAdjustmentTotal)(m_arrMediaShares)
        objCopy.m_arrTaxes = New List(Of cTaxRatesRec)(m_arrTaxes)
        If AssignedBaskets IsNot Nothing Then objCopy.AssignedBaskets = New List(Of Integer)(AssignedBaskets)
        Return objCopy
    End Function

    Public ReadOnly Property StockQtyForOne As Double
        Get
            ' A quantity of 0 gives 0 instead of a division by zero; StockQuantity 1.5 over
            ' Quantity 3 gives 0.5.
            Return If(Quantity = 0, 0, StockQuantity / Quantity)
        End Get
    End Property

    Public Function GetRedemptions() As ArrayList
        ' A new ArrayList, so adding to it or removing from it leaves the line's redemptions as
        ' they are.
        Return New ArrayList(m_arrRedemptions)
    End Function

    Public Function RemoveRedemptionItem(ByVal szTransGUID As String) As cEmployeeRedemption
        ' Removes the first redemption with that GUID only and returns it, or Nothing when there
        ' is none.
        Dim objRedemption As cEmployeeRedemption = GetRedemptionItem(szTransGUID)
        If objRedemption IsNot Nothing Then m_arrRedemptions.Remove(objRedemption)
        Return objRedemption
    End Function

' What the line posts to a hotel room: an item (or tip, charge) at its value after discounts with
    ' its tax; a media or change line as a payment, a non-room media only when non-room media post too.
    Public Function GetRoomPostTotals(ByVal bPostNonRooms As Boolean) As cRoomPostTotals
        ' The line type and offset are always filled; a line of any other type comes back with
        ' bAddLine False and zero values.
        Dim objRet As New cRoomPostTotals With {.eLineType = LineType, .lOffset = Offset}
        Select Case LineType
            Case eLineTypes.eItem, eLineTypes.eTip, eLineTypes.EftGratuity, eLineTypes.ltCharges, eLineTypes.DRSItem
                objRet.bAddLine = True
                ' Service charges are kept out of the discount here and reported on their own in
                ' dServiceTotal.
                objRet.dDiscountTotal = Discount(False)
                objRet.dServiceTotal = ServiceCharge
                objRet.dAdjustedVal = AdjustedValue(False)
                ' Only the post value and the taxes take the sale sign; dAdjustedVal and
                ' dDiscountTotal stay unsigned. A line of 10.00 with a discount of -2.00 posts
                ' 8.00, or -8.00 when refunded.
                objRet.dPostVal = SaleSign * objRet.dAdjustedVal
                ' Each tax part is summed over all rates and then rounded, and the sum is signed
                ' like the post value.
                objRet.dAddOnTaxTotal = SaleSign * Math.Round(m_arrTaxes.Sum(Function(o) o.m_dTotalAddOnTax), 2)
                objRet.dNonAddOnTaxTotal = SaleSign * Math.Round(m_arrTaxes.Sum(Function(o) o.m_dTotalNonAddOnTax), 2)
            Case eLineTypes.eMedia, eLineTypes.eChange
                ' A media record not found in the cache leaves bRoomMedia False, so the line posts
                ' only when bPostNonRooms is set.
                Dim objMedia As cMediaRec = New cMedia().FindCache(Offset)
                Dim bRoomMedia As Boolean = objMedia IsNot Nothing AndAlso (objMedia.MediaType = cMediaRec.eNumMediaTypes.ChargeToRoom OrElse
                                                                          objMedia.MediaType = cMediaRec.eNumMediaTypes.RoomMedia OrElse objMedia.RoomChargeCode > 0)
                objRet.bIsMediaType = True
                objRet.IsChange = LineType = eLineTypes.eChange
                objRet.bAddLine = bPostNonRooms OrElse bRoomMedia
                ' Media and change lines post their TotalValue as it stands, with no adjustments
                ' and no sale sign.
                objRet.dPostVal = TotalValue
                objRet.dAdjustedVal = TotalValue
        End Select
        Return objRet
    End Function

    ' The line as the StockNet data dump lists an open order's item.
    Public Function StockNetReplyString(ByVal szTransactionGUID As String) As String
        ' Commas in the description become spaces so the reply keeps ten comma-separated fields;
        ' only the value is formatted with the invariant culture. A line of 2 at 9.50 gives
        ' "ITM,<guid>,<offset>,<description>,2,<modifier>,<price
        ' level>,9.50,<clerk>,<yyyyMMddHHmmss>".
        Return String.Join(",", "ITM", szTransactionGUID, Offset, Description.Replace(",", " "), Quantity, ModifierNo, PriceLevel,
                           TotalValue.ToString("0.00", Globalization.CultureInfo.InvariantCulture), ClerkSoldItem, DateTimeSold.ToString("yyyyMMddHHmmss"))
    End Function

#Region "Condiment lists"
    ' The condiment lists offered with the item while it is being sold (not kept with a stored track).
    Private m_objCondiments As cCondimentLists

    ''' <summary>
    ''' Created empty on first read. It is JsonIgnore and its field has no JsonProperty, so the
    ''' lists are not serialised with the line.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property NewCondiments As cCondimentLists
        Get
            If m_objCondiments Is Nothing Then m_objCondiments = New cCondimentLists
            Return m_objCondiments
        End Get
    End Property

    ' The item's condiment lists in the order they are offered, the one shown (ListPos, from 1) and
    ' what was chosen from each.
    Public Class cCondimentLists

        ''' <summary>
        ''' Lists in the order AddList first saw them; ListPos counts into this order from 1.
        ''' </summary>
        Private ReadOnly m_arrLists As New List(Of cCondiment)
        ''' <summary>
        ''' 0 while there are no lists, then from 1 to the number of lists.
        ''' </summary>
        Private m_iListPos As Integer

        ' A list is offered (once for each list number).
        Public Function AddList(ByVal lListNo As Long, ByVal szDescription As String, ByVal iMinItems As Integer, ByVal iMaxItems As Integer,
                                ByVal bStayDownUnitMax As Boolean) As cCondiment
            ' A list number already present returns the existing list unchanged; the new
            ' description and item limits are ignored.
            Dim objList As cCondiment = GetList(lListNo)
            If objList Is Nothing Then
                objList = New cCondiment(lListNo, szDescription, iMinItems, iMaxItems, bStayDownUnitMax)
                m_arrLists.Add(objList)
                ' Only the first list added moves the position off 0; later additions leave the
                ' shown list where it is.
                If m_iListPos = 0 Then m_iListPos = 1
            End If
            Return objList
        End Function

        ''' <summary>
        ''' The number of distinct lists offered.
        ''' </summary>
        Public ReadOnly Property ListCount As Integer
            Get
                Return m_arrLists.Count
            End Get
        End Property

        ' The condiments chosen over all the lists.
        Public ReadOnly Property AllListCount As Integer
            Get
                ' Sums SoldCount over every list; two lists with 2 and 1 chosen give 3.
                Return CInt(m_arrLists.Sum(Function(o) o.SoldCount))
            End Get
        End Property

        ''' <summary>
        ''' 0 while there are no lists, otherwise the 1-based position of the list shown.
        ''' </summary>
        Public ReadOnly Property ListPos As Integer
            Get
                Return m_iListPos
            End Get
        End Property

        Public ReadOnly Property CurrentCondiment As cCondiment
            Get
                ' Nothing while the position is 0, which is the case before any list is added.
                Return If(m_iListPos >= 1 AndAlso m_iListPos <= m_arrLists.Count, m_arrLists(m_iListPos - 1), Nothing)
            End Get
        End Property

        ' On to the next list; False at the last one.
        Public Function NextList() As Boolean
            ' With no lists the position is 0, which is not below a count of 0, so this returns
            ' False and nothing moves.
            If m_iListPos >= m_arrLists.Count Then Return False
            m_iListPos += 1
            Return True
        End Function

        Public Function PrevList() As Boolean
            ' Also False at position 0, before any list exists.
            If m_iListPos <= 1 Then Return False
            m_iListPos -= 1
            Return True
        End Function

        ' The list at a position (from 1) becomes the one shown; Nothing when there is none.
        Public Function SetList(ByVal iPos As Integer) As cCondiment
            ' A position out of range returns Nothing and leaves the shown list where it was.
            If iPos < 1 OrElse iPos > m_arrLists.Count Then Return Nothing
            m_iListPos = iPos
            Return CurrentCondiment
        End Function

        Public Function GetList(ByVal lListNo As Long) As cCondiment
            ' The first list with that number; AddList keeps the numbers unique.
            Return m_arrLists.Find(Function(o) o.ListNo = lListNo)
        End Function

        ' The list of a condiment keyboard becomes the one shown.
        Public Sub SetListPosFromKeyboard(ByVal lKeyboardNo As Long)
            ' Matches the keyboard number against each list's number; when none matches, the shown
            ' list does not change.
            Dim iIndex As Integer = m_arrLists.FindIndex(Function(o) o.ListNo = lKeyboardNo)
            If iIndex >= 0 Then m_iListPos = iIndex + 1
        End Sub

        ' The items sold from the lists under the old line keys are the new items now, each in turn.
        Public Sub ReplaceItemSold(ByVal arrOldKeys As IList, ByVal arrNewItems As IList)
            ' Keys and items are paired by index, so arrNewItems must have at least as many
            ' entries as arrOldKeys; each key must be a String and each item a cTransItem. Every
            ' pair is offered to every list.
            For i As Integer = 0 To arrOldKeys.Count - 1
                For Each objList As cCondiment In m_arrLists
                    objList.ReplaceItemSold(CStr(arrOldKeys(i)), CType(arrNewItems(i), cTransItem))
                Next
            Next
        End Sub

        ' The first list short of its minimum, or Nothing when every list is complete.
        Public Function CheckForNonCompleteList() As String
            ' Lists are checked in the order offered, so the first short list is returned even
            ' when later lists are short too.
            Dim objList As cCondiment = m_arrLists.Find(Function(o) Not o.MinItemsReached)
            Return If(objList Is Nothing, Nothing, objList.ListDescription)
        End Function

    End Class
#End Region

#Region "Adjustments and taxes"
    ''' <summary>
    ''' The live list, not a copy: code in the assembly that changes it changes the line.
    ''' </summary>
    Friend ReadOnly Property AdjustmentList As List(Of cAdjustmentTotal)
        Get
            Return m_arrAdjustments
        End Get
    End Property

    ''' <summary>
    ''' The live tax list, shared in the same way.
    ''' </summary>
    Friend ReadOnly Property TaxList As List(Of cTaxRatesRec)
        Get
            Return m_arrTaxes
        End Get
    End Property

    ' The adjustments on the line (corrected ones too), by their line's key, and its taxes by rate.
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property AdjustMentKeys As cCollection
        Get
            ' Corrected adjustments are included here, unlike the totals below, which use
            ' LiveAdjustments.
            Return cTransaction.ToCollection(m_arrAdjustments, Function(o) o.szKey)
        End Get
    End Property

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property Taxes As cCollection
        Get
            ' Keyed by the tax number as text.
            Return cTransaction.ToCollection(m_arrTaxes, Function(o) CStr(o.m_lTaxNo))
        End Get
    End Property

    Private Function LiveAdjustments() As IEnumerable(Of cAdjustmentTotal)
        ' Corrected adjustments are left out; the query is deferred, so each use sees the list as
        ' it is then.
        Return m_arrAdjustments.Where(Function(o) Not o.bCorrected)
    End Function

    ''' <summary>
    ''' True when at least one adjustment is not corrected.
    ''' </summary>
    Public ReadOnly Property ItemHasBeenAdjusted As Boolean
        Get
            Return LiveAdjustments.Any
        End Get
    End Property

    ''' <summary>
    ''' Corrected adjustments do not count.
    ''' </summary>
    Public ReadOnly Property AdjustedTimes As Integer
        Get
            Return LiveAdjustments.Count
        End Get
    End Property

    ' The discounts on the line (negative), service charges too when asked.
    Public Function Discount(ByVal bWithServiceCharge As Boolean) As Double
        ' Summed first, then rounded to 2 places, so -0.333 twice gives -0.67. With a discount of
        ' -1.00 and a service charge of 0.50, False gives -1.00 and True gives -0.50.
        Return Math.Round(LiveAdjustments.Where(Function(o) bWithServiceCharge OrElse Not o.bServiceCharge).Sum(Function(o) o.dValue), 2)
    End Function

    ' The share of the line's discounts that came from one voucher system.
    Public Function Discount(ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem) As Double
        ' Service charges never count here, whatever their voucher system.
        Return Math.Round(LiveAdjustments.Where(Function(o) Not o.bServiceCharge AndAlso o.iVoucherSystem = eVoucherSystem).Sum(Function(o) o.dValue), 2)
    End Function

    Public ReadOnly Property ServiceCharge As Double
        Get
            ' Only adjustments flagged as service charges, summed and then rounded.
            Return Math.Round(LiveAdjustments.Where(Function(o) o.bServiceCharge).Sum(Function(o) o.dValue), 2)
        End Get
    End Property

    ' The line's value after its discounts, service charges too when asked.
    Public Function AdjustedValue(ByVal bWithServiceCharge As Boolean) As Double
        ' Starts from TotalValue, so the comp is already off: 10.00 with a comp of 2.00 and a
        ' discount of -1.00 gives 7.00.
        Return Math.Round(TotalValue + Discount(bWithServiceCharge), 2)
    End Function

    Public Function HasAdjustment(ByVal szKey As String) As cAdjustmentTotal
        ' Returns the first uncorrected adjustment with that key, or Nothing; a corrected one with
        ' the same key is not found.
        Return LiveAdjustments.FirstOrDefault(Function(o) o.szKey = szKey)
    End Function

    Friend Sub AddAdjustment(ByVal objTotal As cAdjustmentTotal)
        ' No check for duplicates; the same total added twice counts twice in Discount and
        ' ServiceCharge.
        m_arrAdjustments.Add(objTotal)
    End Sub

    ' The line no longer carries any adjustment (a split copy gets its own later).
    Public Sub ClearAdjustmentLinks()
        ' Removes corrected adjustments too, and every media share.
        m_arrAdjustments.Clear()
        m_arrMediaShares.Clear()
    End Sub

    ' A share of a media voucher paid on this line.
    Public Sub AddMedia(ByVal objMediaLine As cTransItem, ByVal dValue As Double)
        ' Keeps a reference to the media line itself, so later changes to that line's
        ' VoucherSystem show in GetVouchersUsed.
        m_arrMediaShares.Add(New cAddAdjustmentTotal With {.m_objTransItem = objMediaLine, .m_dValue = dValue})
    End Sub

    ' The adjustment and media lines of one voucher system on this line.
    Public Function GetVouchersUsed(ByVal objTrans As cTransaction, ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem) As ArrayList
        ' Adjustment lines are added first, then media lines; Contains compares by reference, so a
        ' line found twice appears once.
        Dim arrRet As New ArrayList
        For Each objTotal As cAdjustmentTotal In LiveAdjustments()
            Dim objLine As cTransItem = objTrans.FindItem(objTotal.szKey)
            ' Adjustment keys with no matching line in the transaction are skipped.
            If objLine IsNot Nothing AndAlso objLine.VoucherSystem = eVoucherSystem AndAlso Not arrRet.Contains(objLine) Then arrRet.Add(objLine)
        Next
        For Each objShare As cAddAdjustmentTotal In m_arrMediaShares
            If objShare.m_objTransItem.VoucherSystem = eVoucherSystem AndAlso Not arrRet.Contains(objShare.m_objTransItem) Then arrRet.Add(objShare.m_objTransItem)
        Next
        Return arrRet
    End Function

    ' Taxes given with the line (taken from the sale it refunds) stay as given.
    <Newtonsoft.Json.JsonProperty> Friend Property ManualTax As Boolean

    ' A tax taken as given (by rate, its add-on and included parts), in the seating area it was sold in.
    Public Sub AddManualTax(ByVal iTaxNo As Integer, ByVal dAddOnValue As Double, ByVal dNonAddOnValue As Double, ByVal iSeatingArea As Integer)
        ' When the rate is not in the cache, the description, rate and receipt flag keep their
        ' defaults and only the given values are stored.
        Dim objRate As cTaxRatesRec = New cTaxRates().FindCache(iTaxNo)
        ' The tax counts as add-on whenever the add-on part is non-zero.
        Dim objTax As New cTaxRatesRec With {.m_lTaxNo = iTaxNo, .m_dTotalAddOnTax = dAddOnValue, .m_dTotalNonAddOnTax = dNonAddOnValue, .m_bAddOn = dAddOnValue <> 0}
        If objRate IsNot Nothing Then
            objTax.Description = objRate.Description
            objTax.TaxRate = objRate.TaxRate
            objTax.ShowOnReceipt = objRate.ShowOnReceipt
        End If
        ' Replaces any earlier tax under the same number, so calling this again for a rate
        ' overwrites it.
        m_arrTaxes.RemoveAll(Function(o) o.m_lTaxNo = iTaxNo)
        m_arrTaxes.Add(objTax)
        ' Marks the line's taxes as given rather than worked out.
        ManualTax = True
        ' A seating area of 0 or less keeps the line's own.
        If iSeatingArea > 0 Then SeatingArea = iSeatingArea
    End Sub

    ' The tax on the line, over its rates (a refunded line's as sold, as its value).
    Public ReadOnly Property TotalTax As Double
        Get
            ' Both parts over every rate, summed and then rounded, with no sale sign: 0.20 add-on
            ' and 1.00 included give 1.20.
            Return Math.Round(m_arrTaxes.Sum(Function(o) o.m_dTotalAddOnTax + o.m_dTotalNonAddOnTax), 2)
        End Get
    End Property

    ' The tax a value of the line carries at its rates (in its seating area, else the default one), at one rate when iTaxNo is given.
    Public Function CalcTaxForValue(ByVal dValue As Double, ByVal bTaxOnDiscount As Boolean, ByVal lDefaultSeatArea As Long, ByVal bAdjustRate As Boolean,
                                    ByVal iDefaultTaxRate As Integer, ByVal bIncludedRate As Boolean, ByVal iTaxNo As Integer,
                                    ByVal eTaxCalcSystem As cOptionsRec.eTaxCalcSystem) As cCalcTaxValueResult
        Dim arrRates As List(Of cTaxRatesRec) = cTransaction.RatesFor(Me, lDefaultSeatArea, iDefaultTaxRate)
        ' When no rate has that number the list is empty and both results are 0.
        If iTaxNo > 0 Then arrRates = arrRates.Where(Function(o) o.m_lTaxNo = iTaxNo).ToList
        ' The rate used is the sum of the rates applied, so rates of 20 and 5 give 25.
        Return New cCalcTaxValueResult With {.m_dTaxRateUsed = arrRates.Sum(Function(o) o.TaxRate),
                                             .m_dTotalTax = cTransaction.TaxesOf(dValue, arrRates).Sum(Function(o) o.TotalTax)}
    End Function
#End Region

    Public Function CreateCopy() As cTransItem
        ' The same result as Clone.
        Return Clone()
    End Function

    Public Function AddEmployeeRedemption(ByVal szTransGUID As String, ByVal iSinglePointsVal As Integer, ByVal iPLUQtyUsed As Integer,
                                          ByVal dSingleItemVal As Double, ByVal dPointsRedemptionValue As Double,
                                          ByVal szEmployeeID As String, ByVal lSchemeID As Long) As cEmployeeRedemption
        ' No check for an existing GUID; a second redemption under the same GUID is added, and
        ' lookups then find the first.
        Dim objRedemption As New cEmployeeRedemption With {.m_szTransGUID = szTransGUID, .m_iSinglePointsVal = iSinglePointsVal,
            .m_iPLUQtyUsed = iPLUQtyUsed, .m_dSingleItemVal = dSingleItemVal, .m_dPointsRedemptionValue = dPointsRedemptionValue,
            .m_szEmployeeID = szEmployeeID, .m_lSchemeID = lSchemeID}
        m_arrRedemptions.Add(objRedemption)
        Return objRedemption
    End Function

    Public Function GetRedemptionItem(ByVal szTransGUID As String) As cEmployeeRedemption
        ' The first redemption for that transaction GUID, or Nothing.
        Return m_arrRedemptions.Find(Function(o) o.m_szTransGUID = szTransGUID)
    End Function

    Public ReadOnly Property EmployeeRedemptionQty As Integer
        Get
            ' Sums the quantity used over all redemptions: 1 and 2 give 3.
            Return m_arrRedemptions.Sum(Function(o) o.m_iPLUQtyUsed)
        End Get
    End Property

    Public Sub AddLoyaltyReward(ByVal lAdjustmentNo As Long, ByVal dtDateFrom As Date, ByVal dtDateTo As Date, ByVal lQtyUsed As Long,
                                ByVal dValueUsed As Double, ByVal eDateType As cTransactionItems.cLoyaltyInfo.eDateTypes, ByVal szID As String,
                                ByVal lQtyAllowed As Long, ByVal dValueAllowed As Double, ByVal szDescription As String,
                                ByVal szRewardType As String, ByVal lCost As Long, ByVal bMulti As Boolean)
        ' Always appends, even when a reward with the same ID is already held.
        m_arrLoyaltyRewards.Add(New cTransactionItems.cLoyaltyInfo.cCounterResult With {.m_lAdjustMentNo = lAdjustmentNo,
            .m_dtDateFrom = dtDateFrom, .m_dtDateTo = dtDateTo, .m_lQtyUsed = lQtyUsed, .m_dValueUsed = dValueUsed,
            .m_eNumDateTypes = eDateType, .ID = szID, .m_lQtyAllowed = lQtyAllowed, .m_dValueAllowed = dValueAllowed,
            .Description = szDescription, .RewardType = szRewardType, .m_lCost = lCost, .m_bMulti = bMulti})
    End Sub

    Public Function GetLoyaltyRewards() As cTransactionItems.cLoyaltyInfo.cCounterResult()
        ' An array copy, so changes to it leave the line's list as it is.
        Return m_arrLoyaltyRewards.ToArray
    End Function

    Public Function GetLoyaltyRewardFromID(ByVal szID As String) As cTransactionItems.cLoyaltyInfo.cCounterResult
        ' The first reward with that ID, or Nothing.
        Return m_arrLoyaltyRewards.Find(Function(o) o.ID = szID)
    End Function


    ''' <summary>
    ''' One media line's share on an item line: the paying line and the value it put there.
    ''' </summary>
    Public Class cAddAdjustmentTotal

        Public m_dValue As Double
        Public m_objTransItem As cTransItem

    End Class

    ''' <summary>
    ''' What CalcTaxForValue returns: the sum of the rates applied and the tax they give.
    ''' </summary>
    Public Class cCalcTaxValueResult

        Public m_dTaxRateUsed As Double
        Public m_dTotalTax As Double

    End Class

    ''' <summary>
    ''' One employee redemption, found by m_szTransGUID; m_iPLUQtyUsed adds into
    ''' EmployeeRedemptionQty.
    ''' </summary>
    Public Class cEmployeeRedemption

        Public m_dPointsRedemptionValue As Double
        Public m_dSingleItemVal As Double
        Public m_iPLUQtyUsed As Integer
        Public m_iSinglePointsVal As Integer
        Public m_lSchemeID As Long
        Public m_szEmployeeID As String
        Public m_szTransGUID As String

    End Class

    ''' <summary>
    ''' GetRoomPostTotals fills this; dPostVal and the tax totals carry the sale sign, while
    ''' dAdjustedVal, dDiscountTotal and dServiceTotal do not.
    ''' </summary>
    Public Class cRoomPostTotals

        Public bAddLine As Boolean
        Public bIsMediaType As Boolean
        Public IsChange As Boolean
        Public dAddOnTaxTotal As Double
        Public dAdjustedVal As Double
        Public dDiscountTotal As Double
        Public dNonAddOnTaxTotal As Double
        Public dPostVal As Double
        Public dServiceTotal As Double
        Public eLineType As eLineTypes
        Public lOffset As Long

    End Class

    ''' <summary>
    ''' Members without a value follow the one before: eCode is 3, so eCRM is 4 and eEFT 5; Unknown
    ''' shares 1 with eUnknown.
    ''' </summary>
    Public Enum eAddSource
        eNone
        eUnknown
        Unknown = eUnknown
        eCode = 3
        eCRM
        eEFT
        eEFTPOS
        eElectronicBasket
        eEposConnect
        EftPos
        eKeyboard
        eKiosk
        eKioskOrders
        eNormal
        ePayMgr
        ePepper
        ePlayLinkBooking
        EposKioskController
        ePosLink
        eUndetermined
        eVoucher
        eZapperAdd
        fromMobile
        FromWebServer
        GroupOrder
        mainkeyboard
        Manual
        PayAtTable
        PosLinkCGP
        SecurityPED
        WebOrder
        Zapper
    End Enum

    ''' <summary>
    ''' eSettled is 0 and Redeemed 1.
    ''' </summary>
    Public Enum eApiStatus
        eSettled
        Redeemed
    End Enum

    ''' <summary>
    ''' Members run from 0 through eYoyo at 15; Givex and LoyaltyCard share 8 and 9 with eGivex and
    ''' eLoyaltyCard, HyPay is 17 and PlayTechNeon 19, so 16 and 18 name nothing.
    ''' </summary>
    Public Enum eCardType
        _5Loyalty
        eCashBack
        Ecloud5LoyaltyCard
        eComo
        eComoCoupon
        eCredit
        eDidix
        eGiftCard
        eGivex
        eLoyaltyCard
        eProcurement
        eRenewLoyaltyCardCredit
        eToggle
        eToggleGiftCard
        eVoucher
        eYoyo
        Givex = eGivex
        HyPay = 17
        LoyaltyCard = eLoyaltyCard
        PlayTechNeon = 19
        Quartzeo
        Room
        StockLink
        ThankQ
    End Enum

    ''' <summary>
    ''' The member screen's keys, the ID prompt and the request writer name each identifier
    ''' differently (Phone Number, Enter Phone No, phoneNumber ...): those names share one value.
    ''' </summary>
    Public Enum eComoIdentifier
        ''' <summary>
        ''' The first ten members take 0 to 9 in order, so MobileNumber is 8 and Phone and ClientID
        ''' equal it.
        ''' </summary>
        None
        [Alias]
        AppClientId
        CardNo
        Coupon
        eMail
        eMember
        MemberSale
        MobileNumber
        NoIdentifier
        AppID = AppClientId
        ClientApp = AppClientId
        ClientID = MobileNumber
        CustomeIdentifier = [Alias]
        CustomerID = [Alias]
        Member = CardNo
        MemberNumber = CardNo
        Phone = MobileNumber
    End Enum

    ''' <summary>
    ''' Numbering restarts at each explicit value: eCancelItem follows ctDelete = 3 and is 4, and
    ''' None, NotCorrected and eNone are all 0.
    ''' </summary>
    Public Enum eCorrectionType
        eNone
        None = eNone
        ctCorrect = 24
        ctDelete = 3
        eCancelItem
        eCancelUndoMix
        eCorrected
        eCorrectLastItem
        eCorrectWithModify
        eCorrectWithRefunds
        eError
        eErrorCorrectAdjustment
        eErrorCorrected = eCorrected
        eItemCorrectedBeforeStore = 13
        eItemCreditedAfterStore
        eItemVoided
        eMinus
        eNotSpecified
        eRemove
        eSingleItem
        eVoid
        eVoidItem
        FullCorrect = 23
        FullCorrection = 23
        Item
        NotCorrected = eNone
        PreviousItem = 26
        PriceLevel
        VoidLine
    End Enum

    ''' <summary>
    ''' eNone, none and eCreditUnknown are 0; counting on from CanNotCredit = 2 makes Deposit 11,
    ''' which eDeposit shares.
    ''' </summary>
    Public Enum eCreditType
        eNone
        none = eNone
        CanNotCredit = 2
        CR_BACS
        CR_DEPOSIT_TAKEN
        CreditCash
        CreditNoMixAndMatch
        CreditToken
        CuCr
        Debit
        DeCredit
        Deposit
        DepositTakenTP
        depRefVoucher
        DidixGiftCardTopUp
        eCreditType_AutoCoupon
        eCreditType_Complaint
        eCreditType_Coupon
        eCreditType_CreditNote
        eCreditType_DepositReceived
        eCreditType_GiftCard
        eCreditType_GiveEx
        eCreditType_LoyaltyPts
        eCreditType_None
        eCreditType_SettlementReceived
        eCreditType_Voucher
        eCreditUnknown = eNone
        eDeposit = Deposit
        eDepositLedgerCredit = 28
        eDepositMoneyCredit
        eDidixVouchers
        eEposPrint
        eGiftCard
        eGiftCardCredit
        eGiftCards
        eGiftCertCashable
        eGiftCertNonCashable
        eGiftChange
        eGiftVoucher
        eGivexGiftCard
        eHotelAssim
        eLedgerDeposit
        eLedgerSettlement
        eLoyalty
        eLoyaltyRenewal
        eLoyaltyReward
        eMyBoxCredit
        ePaypoint
        ePaypointSimpleCredit
        ePlayLinkBooking
        ePlaylinkCardDepositCredit
        ePosLinkCashless
        ePromotion
        ePromotioonalLoyaltyCard
        eStockLinkLoyalty
        eStockLinkLoyaltyTopup
        eToggleCredit
        eTopup
        eTopupCard
        eTransaccountCredit
        gift
        GiveX
        GiveXTopup
        ledger
        LedgerSettlements = eLedgerSettlement
        LoyaltyCard = 65
        LoyaltyCardTopUp
        MultiPlayTopUp
        Multiple
        PlayLinkTransaction
        QuickDeposit
        Redeemable_LoyaltyCard_Balance
        RedeemLoyaltyInstore
        refundVoucher
        SaleOrReturn
        StockLinkGiftCard
        StockNetGiftCard
        ToggleGiftCardTopup
        TopupCashByCard
        TorsanexCredit
    End Enum

    ''' <summary>
    ''' eSharedItem is 0 and eSplitItem 1.
    ''' </summary>
    Public Enum eItemSplitType
        eSharedItem
        eSplitItem
    End Enum

    ''' <summary>
    ''' A single mode, 0.
    ''' </summary>
    Public Enum eLineSalesMode
        eSalesModeNormal
    End Enum

    ''' <summary>
    ''' The values are not in listed order: eSale is 0, eLineSoldOrRefunded 1, eRefund 4 and
    ''' AccountPayment 5, and Goods follows eVoid = 6 as 7.
    ''' </summary>
    Public Enum eLineSaleType
        AccountPayment = 5
        eLineSoldOrRefunded = 1
        eLineWastage
        eNoSale
        eRefund
        eSale = 0
        eVoid = 6
        Goods
        HotelAccommodation
        HotelPhoneCall
        ltPickupTelephone
        meFuel
        Ticket
    End Enum

    ' A sold item is 1 and an adjustment 3, the numbers 003's receipt lines test (cPrinting.PrintItemLine);
    ' the other kinds are numbered clear of those numbers.
    Public Enum eLineTypes
        ''' <summary>
        ''' eNone is 0; the kinds numbered from 1000 count on by one, so _AddLoyalty is 1001.
        ''' </summary>
        eNone
        eDeposit = 1000
        _AddLoyalty
        _PawsPointsCustomer
        _POPMedia
        _TableServiceBill
        ABOTyp
        Account
        AddLedgerSettlement
        AddLoyaltyCustomer
        AddReasonCode
        AddToDeposit
        AutoGratuity
        Cashback
        ChargeToRoom
        ClubDiscount
        Column23
        ''' <summary>
        ''' Takes its value from eComoCustomer further down, which counts on from eAgeCheck = 1029
        ''' to 1055; DiscountCard and eComoLoyaltyItem_B share it.
        ''' </summary>
        Como = eComoCustomer
        Condiment = 1017
        CorrectItem
        creditLine
        DiscountCard = eComoCustomer
        DRSItem = 1021
        DRSPaidOut
        e5Loyalty
        ''' <summary>
        ''' eCustomer counts on from eCorrection = 1057 to 1062, so this is 1062.
        ''' </summary>
        e5LoyaltyCustomer = eCustomer
        e5LoyaltyGroupcard = 1025
        e5LoyaltyRewardProposition
        eAdjustment = 3
        eAgeCheck = 1029
        eAgeVerification
        eAgeVerifyFail
        eAgeVerifyPass
        EAGLEEYE
        EagleEyeMember
        EagleEyeRedeemPoints
        EagleEyeRewardLine
        EagleEyeToken
        EagleEyeVoucher
        EagleEyeVoucherRewardCode
        eAirMiles
        eAtreemoCustomer
        eAtreemoOrderName
        eBenefactor
        eBuyerCard
        eCancelSeat
        eCardDetail
        eCardNumber
        eCashMovements
        eChange
        eChargePaymentDeposit
        eCharityDonation
        eClockOffData
        eClockOnData
        eComment
        eComoCustomer
        eComoLoyaltyItem_B = eComoCustomer
        eCorrection = 1057
        eCredit
        eCreditScheme
        ecrInternalItem
        eCustFavourite
        eCustomer
        eDepositTakenLine
        eDiscountItem_B
        eDRSPaidOut = DRSPaidOut
        eDRSTotal = 66
        eEagleEyeRewardCard
        eEagleEyeRewardCustomer
        eEagleEyeStampCard
        eEagleEyeStampCustomer
        eEFTPayment
        eEmployee
        eEmployeeCard = eEmployee
        eEmployeeID = 74
        eEmployeePoints
        eEmployeeRedemption
        eEmployeeRewardAdjustment
        eEmployeeRewardHeader_B
        eEmployeeRewards
        eEventDetails_B
        eFiscalOrderCreated
        eFooterKP
        EftGratuity
        eGenericDiscountValue
        eGiftCard
        eGiftVoucher
        eHiddenInfo
        eInfoString
        eItem = 1
        eItemTransfer = 1090
        eKioskItem
        eKPKVTextMessage
        eLineType_BusDateCheck
        eLineType_BusDateTakenCheck
        eLineType_GiftCardUp
        eLineType_MoneyRecieved
        eLineTypeLogicGroupCustomer
        eLoggedLoyalty
        eLogicGroupCard
        eLogicGroupLoyalty_B
        eLoyajoy
        eLoyalityReward
        eLoyalty
        eLoyaltyCustomer
        eLoyaltyInfo
        eLoyaltyItem
        eLoyaltyPayment
        eLoyaltyVoucher
        eLoyaltyVoucher_B
        eLoyaltyVoucherRewardCode
        eLoyGivexTenderBalance
        eLoyStampGained
        eLoyStampUsed
        ElZahlenSubtype
        eMedia
        eMediaAdjustment
        eMediaCorrection
        eMediaHardFinal
        eMediaInternal
        eMediaReward
        eMediaRound
        eMobileNumber
        Employee = eEmployee
        eNamedGuest = 1124
        eNewspaperReturn
        enumClearRoomData
        enumHolepunch
        enumPepperItem
        enumWebLookupVoucher
        eOrder
        eOrderedBy
        ePagerNumber
        ePaidIn
        ePaidOut
        ePaidOut1
        ePaidOut2
        ePaidOut3
        ePepperCustomer
        ePepperMenuItem
        ePepperPresentUser
        ePepperTip
        ePepperVoucherRewardCode
        ePinCode
        ePlaytechNeonCustomer
        ePostToRoom
        ePreAuth
        ePreAuthRes
        eQSRPagerNumber
        eRedeem
        eRoomCustomer
        eRoomNumber
        eRooms
        eRoomSale
        eRoomSettlement
        eSeperator
        eServiceCharge
        eStock
        eSuspendOptions
        eTableCode
        eTaxSubLine
        eThankQCustomer
        eTip
        eTip1
        eTip2
        eTip3
        eTrackSpendLimit
        eTransAccountPayment
        eTransactionSeats
        eUnitDiscount
        eVoiceType
        eVoucherTriggerHeader
        ExternalLoyalty
        FiscalKeyLine
        FIVELoyalty
        Floatr
        GiftCardSale
        GivexTransaction
        IN_STORE_TOp_UP
        Instalment
        IsCredit
        LedgerTopUp
        LineComment
        LogicGroupDetails
        Loyalty = eLoyalty
        LoyaltyBonusReward = 185
        LoyaltyCardUsed
        LoyaltyLine
        LoyaltyRefund
        LoyaltySchemeNoUsed
        LoyaltyStampGained
        LoyaltyStampUsed
        ltCharges
        ltLoyaltyInfoText
        ltNoSale
        ltPelviVioLoyalty
        MoniesPaid
        Neg
        NeonMemberLineItem
        NODISPLAY
        OnAccount
        OptionalFOC
        PayAtTableCharge
        PayCrdStampCardPoints
        PepperCheckIn
        PepperItemTotal
        PepperReward
        PickupCard
        Playtech_Statement
        PLBooking
        PriceLevel1
        Print_Message
        PrinterText
        RefCode76
        Refund
        RefundReason
        RefundTotalline
        RequiredFOC
        ResBookingRef
        Room
        RoomCharge
        RoomSettlement = eRoomSettlement
        SecurityLine = 222
        SendToPager
        SERVICETOTAKEAWAY
        SubTotal
        SubtotalLine
        TakeawayDeposit
        Tax
        TaxID
        TaxLine
        TaxShift
        Text
        ThankQ
        TipChargeOrGratuity
        TipTransfer
        TOp_UP
        Total
        TotalTender
        TransactionBarcodeLine
        TransactionCodeLine
        ttCardName
        ttCustomer
        ttVoucher
        Voucher
        VoucherLine
        VoucherSettlement
        ' The same kind of line under the other names the till uses for it.
        _Adjustment = eAdjustment
        _Media = eMedia
        _Plu = eItem
        _TrackSpendLimit = eTrackSpendLimit
        AddPLU = eItem
        AddTableCode = eTableCode
        Adjustment = eAdjustment
        AtreemoCustomer = eAtreemoCustomer
        Change = eChange
        Charity = eCharityDonation
        CharityDonation = eCharityDonation
        Deposit = eDeposit
        Discount = eAdjustment
        DiscountItem = eAdjustment
        DiscountTyp = eAdjustment
        eAdjust = eAdjustment
        eAdjustMentLine = eAdjustment
        eAdjustments = eAdjustment
        ecrChange = eChange
        ecrMediaItem = eMedia
        ecrPluItem = eItem
        eDiscount = eAdjustment
        eEFTCharityDonation = eCharityDonation
        eitemLine = eItem
        eItemWithPrices = eItem
        eLinePayment = eMedia
        eLineProduct = eItem
        eMediaSale = eMedia
        eMediaType = eMedia
        eNormalItem = eItem
        ePayment = eMedia
        ePlu = eItem
        ePluLine = eItem
        EposSale = eItem
        eSaleItem = eItem
        eSales = eItem
        eSold = eItem
        eSvcCharge = eServiceCharge
        eTender = eMedia
        Item = eItem
        LineItem = eItem
        ltChangeTender = eChange
        ltMobileNumEntered = eMobileNumber
        ltPagerNo = ePagerNumber
        ltPepperCustomer = ePepperCustomer
        ltPlu = eItem
        ltTender = eMedia
        ltTip = eTip
        Media = eMedia
        MediaSalesItem = eMedia
        MobileNo = eMobileNumber
        Normal = eItem
        NoSale = ltNoSale
        OtherMedia = eMedia
        PaidIn = ePaidIn
        PaidOut = ePaidOut
        PaidOutTyp = ePaidOut
        Pay = eMedia
        PayIntyp = ePaidIn
        PayLineTyp = eMedia
        Payment = eMedia
        Pepper = ePepperCustomer
        PlaytechNeon = ePlaytechNeonCustomer
        PLU = eItem
        PLUItem = eItem
        PluLine = eItem
        RootItem = eItem
        Sale = eItem
        SALEITEM = eItem
        salesItem = eItem
        SERVICE_CHARGE = eServiceCharge
        ServiceCharge = eServiceCharge
        SERVICEITEM = eServiceCharge
        TableCode = eTableCode
        TableCodeLine = eTableCode
        TaxSubLine = eTaxSubLine
        Tender = eMedia
        Tip = eTip
        TradingPLU = eItem
        XDeposit = eDeposit
        XPaidOut = ePaidOut
        XPayIn = ePaidIn
    End Enum

    ''' <summary>
    ''' eNone is 0 and None 1, so the two are different values, not aliases.
    ''' </summary>
    Public Enum enumAdjustmentRewardType
        eNone
        None
        UNKNOWN
        CARDPOINTS
        eART_NotRewardPoint
        eFishBowl
        eiCouponVoucher
        eLoyaltyAdjust
        ePercentDiscount
        ePromptAdjustment
        eRedeem5LoyaltyReward
        eRedeemLoyaltyReward
        eRedeemPointsReward
        eRedeemStamp
        eReward
        StampCard
        WebVoucher_LineReward
    End Enum

    ''' <summary>
    ''' A single member, 0.
    ''' </summary>
    Public Enum ePosLinkVoucher
        ePepper
    End Enum

    ''' <summary>
    ''' eNone, NotSet, eNormal, enumNone, eSale and NoRefund are all 0, and IsRefund shares 7 with
    ''' eRefund; eFullAutomaticRefund follows eCorrected = 2 as 3.
    ''' </summary>
    Public Enum eRefundType
        eNone
        NotSet = eNone
        eCorrected = 2
        eFullAutomaticRefund
        eItemRefund
        eNormal = eNone
        enumNone = eNone
        eRefund = 7
        eRefundBackToStock
        eSale = eNone
        eVoid = 10
        IsRefund = eRefund
        NoRefund = eNone
        TreatAsRefundNoLinkText = 13
    End Enum

    ''' <summary>
    ''' SALE is 0 and REFUND 1; a separate set of values from eLineTypes.
    ''' </summary>
    Public Enum LineTypes
        SALE
        REFUND
    End Enum

    ''' <summary>
    ''' Values 0 to 5 in listed order.
    ''' </summary>
    Public Enum eVerifyMethod
        e5Loyalty
        e5LoyaltyClub
        eByMagStripe
        eVerifyAssociatedLC
        eVerifyManually
        VerifyMethodNotVerified
    End Enum

    ''' <summary>
    ''' Values 0 to 4 in listed order; eNotChecked is 2.
    ''' </summary>
    Public Enum eVerifyResult
        eIsNotStudent
        eIsStudent
        eNotChecked
        eVerifyNotCarriedOut
        VerifyResultNoError
    End Enum

End Class
