''' <summary>
''' Declares the nested types a cTransaction carries and returns: result records for totals,
''' discounts, splits and pending writes, flag records for refunds, wastage, intervals and condiment
''' entry, and the enums its tracks and lines use. Refund media come in through
''' cRefundFlags.AddMedia as cRefundMediaRec entries in AllowedMedias, and GetMediaAllowedTotals
''' folds them into one cMediaAllowedTotals per media, voucher system and code. cEmployeeSpendLimit
''' and cPrintText turn themselves into ChrW(31)-separated strings and back, the form a sale line
''' keeps them in. cIntervalFlags stamps its course and printer redirects onto each new item through
''' Apply. Several enums give one value many names, so members that look different can compare
''' equal.
''' </summary>
Public Class cTransaction

    Public Class AddDiscountResult

        Public m_bError As Boolean
        Public m_szError As String
        Public m_objDiscitem As cTransItem

    End Class

    Public Class cAdjustmentResult

        ''' <summary>
        ''' Defaults to eOK (value 0) and ErrorText to empty, so a result that no step marks as
        ''' failed reads as success with no message.
        ''' </summary>
        Public Property ReturnCode As enumErrorStatus = enumErrorStatus.eOK
        Public Property ErrorText As String = String.Empty
        Public Property MsgBoxTitle As String = String.Empty
        Public Property AdjustmentGiven As Double
        Public Property AdjustmentLines As New ArrayList

    End Class

    ' The item whose condiments are being chosen, and the keyboard it was sold from.
    Public Class cActiveCondiment

        Public Property MainPluKey As String = String.Empty
        Public Property LastJournalKey As String = String.Empty
        Public Property EditLastJournalKey As String = String.Empty
        Public Property SoldFrom_KeyboardNo As Long
        Public Property SoldFrom_KeyboardPageNo As Integer
        Public Property SoldFrom_GroupsKeyboard As Boolean
        Public Property SoldFrom_NextKeyboardNo As Long
        Public Property SoldFrom_QuickServiceKeyboardNo As Long
        Public Property SetPriceFromCondiments As Boolean
        Public Property NonLoopCondiment As Boolean
        Public Property TotalItems As Double
        Public Property ItemsSold As Integer

        ' Condiments were chosen for each of the main item's quantity ("2 of 3" until the third).
        Public ReadOnly Property Complete As Boolean
            Get
                ' Math.Max lifts a TotalItems below 1 to 1, so at least one pass is always needed:
                ' TotalItems 3 with ItemsSold 2 is not complete, TotalItems 0 with ItemsSold 1 is;
                ' TotalItems is a Double, so 2.5 needs ItemsSold 3.
                Return ItemsSold >= Math.Max(1, TotalItems)
            End Get
        End Property

        ' Condiment mode ends: nothing is being chosen any more.
        Public Sub Reset()
            ' Clears every property of the class to its starting value; a property added to the
            ' class needs a line here or it carries over into the next item's condiment entry.
            MainPluKey = String.Empty
            LastJournalKey = String.Empty
            EditLastJournalKey = String.Empty
            SoldFrom_KeyboardNo = 0
            SoldFrom_KeyboardPageNo = 0
            SoldFrom_GroupsKeyboard = False
            SoldFrom_NextKeyboardNo = 0
            SoldFrom_QuickServiceKeyboardNo = 0
            SetPriceFromCondiments = False
            NonLoopCondiment = False
            TotalItems = 0
            ItemsSold = 0
        End Sub

    End Class

    ' The modifier the next item is sold with, and whether a key press chose it.
    Public Class cCurrentModifier

        Public Property ModifierNo As Long
        Public Property UserKeyPress As Boolean

    End Class

    ' The interval (course) the sale is on, and where its items go instead of their own printers.
    Public Class cIntervalFlags

        Public Property Interval As Long
        ''' <summary>
        ''' Private fields are marked JsonProperty so Newtonsoft writes them to the track file and
        ''' reads them back. Declared (16), each array has indexes 0 to 16; Apply reads 1 to 16, and
        ''' a slot past 16 given to SetSendToKP or SetSendToKV throws IndexOutOfRangeException.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty> Private m_arrSendToKP(16) As Boolean
        <Newtonsoft.Json.JsonProperty> Private m_arrSendToKV(16) As Boolean
        ''' <summary>
        ''' Set True by the first SetSendToKP or SetSendToKV and never cleared here, so once any
        ''' slot is set Apply overwrites all sixteen of the item's flags: after SetSendToKP(3, True)
        ''' alone, an item sends to KP 3 and to no other KP.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty> Private m_bKPRedirect As Boolean
        <Newtonsoft.Json.JsonProperty> Private m_bKVRedirect As Boolean

        Public Sub SetSendToKP(ByVal iSlot As Integer, ByVal bSend As Boolean)
            m_arrSendToKP(iSlot) = bSend
            m_bKPRedirect = True
        End Sub

        Public Sub SetSendToKV(ByVal iSlot As Integer, ByVal bSend As Boolean)
            m_arrSendToKV(iSlot) = bSend
            m_bKVRedirect = True
        End Sub

        ' A new item of the interval goes where the interval sends it.
        Friend Sub Apply(ByVal objItem As cTransItem)
            ' The interval number is always copied; the printer flags only when redirected, so
            ' without a SetSendTo call the item keeps the send flags it came with.
            objItem.IntervalNumber = Interval
            For i As Integer = 1 To 16
                If m_bKPRedirect Then objItem.WantKPSend(i) = m_arrSendToKP(i)
                If m_bKVRedirect Then objItem.WantKVSend(i) = m_arrSendToKV(i)
            Next
        End Sub

    End Class

    ' The seating area a pressed area key goes back to, and how often that has happened.
    Public Class cRevertBackSeatingArea

        Public Property BackToOffset As Long
        Public Property TimesTriggerd As Integer

    End Class

    Public Enum OrderKPStatuses
        eNotSet
        eSendToKP
        eSentToKP
        eHeld
    End Enum

    Public Class cApplyDiscItem

        Public m_dItemDisc As Double
        Public m_dOriginalGross As Double
        Public m_lLineKey As Long

    End Class

    Public Class cBasketTotalResult

        ''' <summary>
        ''' BasketTotal sums the lines' values here and rounds to 2 places at the end; TotalIncDrs
        ''' is summed the same way but left unrounded.
        ''' </summary>
        Public m_dTotal As Double
        Public m_lNoItemsSold As Long
        ''' <summary>
        ''' BasketTotal fills this with one cItem per item line it counts, in the order of Lines;
        ''' the ArrayList is untyped, so readers cast to cItem.
        ''' </summary>
        Public m_arrItems As New ArrayList

        ' The basket's total with the deposit return charges on its items.
        Public Property TotalIncDrs As Double

        Public Class cItem

            Public m_objItem As cTransItem
            ''' <summary>
            ''' The line's value (after its discounts when BasketTotal was asked for them) plus the
            ''' DRS charge lines linked to it by key.
            ''' </summary>
            Public Property TotalIncDrs As Double

        End Class

    End Class

    Public Class cEmployeeSpendLimit

        Public m_bReset As Boolean
        Public m_dAvailable As Double
        Public m_dLimit As Double
        Public m_dtEndDate As Date
        Public m_dtStartDate As Date
        Public m_dValue As Double
        Public m_eRuleType As Integer
        Public m_eValueType As Integer

        ' One limit as the text a sale line keeps (EmployeeSpendLimits), its values split by ChrW(31).
        Friend Function DataString() As String
            ' Booleans and numbers go in through ToString, the dates as Ticks so DecodeDataString
            ' rebuilds the exact Date with New Date(ticks); the field order here must match the
            ' indexes DecodeDataString reads.
            Return String.Join(ChrW(31), m_bReset, m_dAvailable, m_dLimit, m_dtEndDate.Ticks, m_dtStartDate.Ticks, m_dValue, m_eRuleType, m_eValueType)
        End Function

        Public Sub DecodeDataString(ByVal szData As String)
            Dim arr() As String = szData.Split(ChrW(31))
            ' A string with fewer than eight fields changes nothing, and the fields keep their
            ' values; fields past the eighth are ignored.
            If arr.Length < 8 Then Exit Sub
            m_bReset = CBool(arr(0))
            m_dAvailable = Val(arr(1))
            m_dLimit = Val(arr(2))
            m_dtEndDate = New Date(CLng(arr(3)))
            m_dtStartDate = New Date(CLng(arr(4)))
            m_dValue = Val(arr(5))
            m_eRuleType = CInt(arr(6))
            m_eValueType = CInt(arr(7))
        End Sub

    End Class

    Public Class cEndTransactionResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Class cGetPepperOrderJsonResult

        Public m_bCashedOff As Boolean
        Public m_bFound As Boolean
        Public m_bIsLocal As Boolean
        Public m_bIsTraining As Boolean
        Public m_bLocked As Boolean
        Public m_iPosLocation As Integer
        Public m_iTransPos As Integer
        Public m_lBillNo As Long
        Public m_lTrackOffset As Long
        Public m_szUserID As String
        Public m_szibsOrderID As String = String.Empty
        Public m_eTrackType As eTrackType
        Public m_objTrans As cTransaction

    End Class

    Public Class cPrintText

        Public m_bBold As Boolean
        Public m_bDBLHeight As Boolean
        Public m_bDBLWidth As Boolean
        Public m_szText As String
        Public m_eJustify As Drawing.StringAlignment

        ' One printed line as the text a sale line keeps (PrintText1), its values split by ChrW(31).
        Friend Function DataString() As String
            ' The text goes last so DecodeDataString can split into at most five parts and keep
            ' any ChrW(31) inside the text; justification is stored as its integer value.
            Return String.Join(ChrW(31), m_bBold, m_bDBLHeight, m_bDBLWidth, CInt(m_eJustify), m_szText)
        End Function

        Public Sub DecodeDataString(ByVal szData As String)
            ' The count of 5 leaves everything after the fourth separator in arr(4), text
            ' included.
            Dim arr() As String = szData.Split(New Char() {ChrW(31)}, 5)
            ' Plain text with no separators, such as "Thank you", becomes the text as it stands,
            ' and the bold, size and justify fields keep what they had.
            If arr.Length < 5 Then
                m_szText = szData
                Exit Sub
            End If
            m_bBold = CBool(arr(0))
            m_bDBLHeight = CBool(arr(1))
            m_bDBLWidth = CBool(arr(2))
            m_eJustify = CType(CInt(arr(3)), Drawing.StringAlignment)
            m_szText = arr(4)
        End Sub

    End Class

    ' The sale is booked as wastage: why, how, under which number, and what its receipt shows.
    Public Class cWastageFlags

        Public Property IsWastage As Boolean
        Public Property RequestGuid As String = String.Empty
        Public m_bDontShowPricesOnReceipt As Boolean
        Public m_bExtraReceipt As Boolean
        Public m_bPromptForComments As Boolean
        Public m_iMethod As FunctionFlags.cWastage.eWastageMethod
        Public m_lPosReference As Long
        Public m_lSelectedReason As Long
        Public m_lWastageNo As Long
        Public m_szReasonDesc As String = String.Empty

        Public ReadOnly Property JournalText As String
            Get
                ' Empty for a normal sale; with reason "Broken" it is the user text for WASTAGE, a
                ' space and "Broken"; an empty reason gives the word alone.
                If Not IsWastage Then Return String.Empty
                Return cUsrTxt.Txt("WASTAGE") & If(m_szReasonDesc.Length > 0, " " & m_szReasonDesc, String.Empty)
            End Get
        End Property

        ' Back to a sale that is not wastage.
        Public Sub Reset()
            IsWastage = False
            RequestGuid = String.Empty
            m_bDontShowPricesOnReceipt = False
            m_bExtraReceipt = False
            m_bPromptForComments = False
            ' Nothing here sets the enum to its zero value.
            m_iMethod = Nothing
            m_lPosReference = 0
            m_lSelectedReason = 0
            m_lWastageNo = 0
            m_szReasonDesc = String.Empty
        End Sub

    End Class

    Public Class cRefundFlags

        Public Class cMediaAllowedTotals

            Public m_dUsedInTrans As Double
            Public m_iVoucherSystem As Integer
            Public m_lMediaNo As Long
            Public m_szDescription As String
            Public m_szVoucherCode As String
            Public m_szCardNoHash As String
            Public m_eMediaType As cMediaRec.eNumMediaTypes
            ' What the original sale took on this media.
            Public m_dValue As Double

            ''' <summary>
            ''' What is left to refund on this media: m_dValue 20 with m_dUsedInTrans 12.5 gives
            ''' 7.5; it goes below zero when more was used than taken.
            ''' </summary>
            Public ReadOnly Property Available As Decimal
                Get
                    Return CDec(m_dValue - m_dUsedInTrans)
                End Get
            End Property

        End Class

        Public Enum eRefundTypes
            None
        End Enum

        Public Property IsRefund As Boolean
        Public Property IsAdHocRefund As Boolean
        Public Property RefundType As cTransItem.eRefundType
        Public Property OriginalTransGuid As String = String.Empty
        ' The media the original sale was paid with: a refund by transaction goes back to them.
        Public Property AllowedMedias As ArrayList
        Public m_lSelectedReason As Long
        Public m_bRefundnByTransaction As Boolean
        Public m_lClerkManagerOverride As Long
        Public m_bExtraReceipt As Boolean

        Public ReadOnly Property JournalText As String
            Get
                If Not IsRefund Then Return String.Empty
                Return cUsrTxt.Txt(If(RefundType = cTransItem.eRefundType.eVoid, "VOID", "REFUND"))
            End Get
        End Property

        Public Sub SetRefundType(ByVal eType As cTransItem.eRefundType)
            RefundType = eType
            Select Case eType
                ' These types mean no refund; every other refund type, eVoid included, sets
                ' IsRefund True, and JournalText then reads VOID or REFUND.
                Case cTransItem.eRefundType.eNone, cTransItem.eRefundType.NotSet, cTransItem.eRefundType.NoRefund, cTransItem.eRefundType.eSale, cTransItem.eRefundType.enumNone
                    IsRefund = False
                Case Else
                    IsRefund = True
            End Select
        End Sub

        Public Sub AddMedia(ByVal lMediaNo As Long, ByVal szDescription As String, ByVal iVoucherSystem As Integer, ByVal szVoucherCode As String,
                            ByVal dValue As Double, ByVal dBaseValue As Double, ByVal lLineNo As Long, ByVal eLineType As cTransItem.eLineTypes,
                            ByVal szCardNoHash As String, ByVal szReference As String, ByVal szLinkedReference As String, ByVal eMediaType As cMediaRec.eNumMediaTypes)
            ' The list is made on first use, so AllowedMedias stays Nothing until a media is
            ' added; every reader below checks for Nothing first.
            If AllowedMedias Is Nothing Then AllowedMedias = New ArrayList
            AllowedMedias.Add(New cRefundMediaRec With {.m_lMediaNo = lMediaNo, .m_szDescription = szDescription, .m_iVoucherSystem = iVoucherSystem,
                .m_szVoucherCode = szVoucherCode, .m_dValue = dValue, .m_dBaseValue = dBaseValue, .m_lLineNo = lLineNo, .m_eLineType = eLineType,
                .m_szCardNoHash = szCardNoHash, .m_szReference = szReference, .m_szLinkedReference = szLinkedReference, .m_eMediaType = eMediaType})
        End Sub

        ' A media is allowed when no media were kept from the original sale or it is one of them.
        Public Function MediaOK(ByVal lMediaNo As Long) As Boolean
            ' Nothing recorded from the original sale means no restriction: any media number
            ' passes.
            If AllowedMedias Is Nothing OrElse AllowedMedias.Count = 0 Then Return True
            For Each objRec As cRefundMediaRec In AllowedMedias
                If objRec.m_lMediaNo = lMediaNo Then Return True
            Next
            Return False
        End Function

        Public Function GetVouchers(ByVal eSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem) As ArrayList
            Dim arrRet As New ArrayList
            If AllowedMedias IsNot Nothing Then
                For Each objRec As cRefundMediaRec In AllowedMedias
                    ' Matches on the voucher system number only; an empty list comes back when
                    ' none match or nothing was added.
                    If objRec.m_iVoucherSystem = eSystem Then arrRet.Add(objRec)
                Next
            End If
            Return arrRet
        End Function

        Public Function FindMediaRec(ByVal eMediaType As cMediaRec.eNumMediaTypes, ByVal dValue As Double) As cRefundMediaRec
            If AllowedMedias IsNot Nothing Then
                For Each objRec As cRefundMediaRec In AllowedMedias
                    ' The value is compared to two places, so 10.004 matches 10.00; the first
                    ' match in the order added is returned, and later equal records never are.
                    If objRec.m_eMediaType = eMediaType AndAlso Math.Round(objRec.m_dValue - dValue, 2) = 0 Then Return objRec
                Next
            End If
            Return Nothing
        End Function

        ' What the original sale took on each media and voucher, keyed by media number and voucher code.
        Public Function GetMediaAllowedTotals() As SortedList(Of String, cMediaAllowedTotals)
            Dim arrRet As New SortedList(Of String, cMediaAllowedTotals)
            If AllowedMedias IsNot Nothing Then
                For Each objRec As cRefundMediaRec In AllowedMedias
                    ' The media number padded to nine digits makes the sorted order numeric: media
                    ' 7 with voucher system 2 and code "A1" gives "000000007:2:A1", ahead of media
                    ' 12's "000000012:…". Records with the same key merge, their values summed,
                    ' with description, type and card hash taken from the first.
                    Dim szKey As String = objRec.m_lMediaNo.ToString("D9") & ":" & objRec.m_iVoucherSystem & ":" & objRec.m_szVoucherCode
                    Dim objTotal As cMediaAllowedTotals = Nothing
                    If Not arrRet.TryGetValue(szKey, objTotal) Then
                        objTotal = New cMediaAllowedTotals With {.m_lMediaNo = objRec.m_lMediaNo, .m_szDescription = objRec.m_szDescription,
                            .m_iVoucherSystem = objRec.m_iVoucherSystem, .m_szVoucherCode = objRec.m_szVoucherCode, .m_eMediaType = objRec.m_eMediaType,
                            .m_szCardNoHash = objRec.m_szCardNoHash}
                        arrRet.Add(szKey, objTotal)
                    End If
                    ' m_dUsedInTrans is left at 0 here, so Available starts equal to the summed
                    ' value.
                    objTotal.m_dValue += objRec.m_dValue
                Next
            End If
            Return arrRet
        End Function

    End Class

    ''' <summary>
    ''' One media line of the original sale as AddMedia records it; GetMediaAllowedTotals and
    ''' FindMediaRec read m_dValue, not m_dBaseValue.
    ''' </summary>
    Public Class cRefundMediaRec

        Public m_dBaseValue As Double
        Public m_dValue As Double
        Public m_iVoucherSystem As Integer
        Public m_lLineNo As Long
        Public m_lMediaNo As Long
        Public m_szCardNoHash As String
        Public m_szDescription As String
        Public m_szReference As String
        Public m_szVoucherCode As String
        Public m_szLinkedReference As String
        Public m_eLineType As cTransItem.eLineTypes
        Public m_eMediaType As cMediaRec.eNumMediaTypes

    End Class

    ' A line the split took out of the bill, or the part of its quantity it took.
    Public Class cRemovedItemsResult

        Public m_objItem As cTransItem
        Public m_iQtyRemoved As Integer

    End Class

    Public Class cWritePendingSalesResult

        Public m_arrPlusProcessed As New ArrayList
        Public m_arrItemsWritten As New ArrayList
        Public m_szError As String = String.Empty

        Public ReadOnly Property AnyError As Boolean
            Get
                ' An error is signalled only by a non-empty message; the lists carry no failure
                ' flag.
                Return m_szError.Length > 0
            End Get
        End Property

    End Class

    Public Enum eJournalAddTypes
        eNone
        AllItems
        eAddToNextPrintQty
        eJournalAdd
        eJournalAdd_Normal
        eNoChange
        eNormal
        eTopUpAddItem
        KeepSameList
        Normal
        SPLIT_BILL
        UpdateJournalItem
    End Enum

    Public Enum eManualJournalTypes
        CheckDiskRunAtEOD
        eBreakIn
        eBreakOut
        eClockOff
        eClockOn
        eEftBillLodge
        eEFTInfo
        EFTLockReset
        eFullEcho
        eGeneralMsg
        eJnlEndOfSession
        ejtTimeAdjustment
        ektjEFTBillLodgeAbort
        ektjManual
        eMgrManualConfigUpdate
        EodCompleted
        eOverrideClerk
        ErrMsg
        ErrorLog
        eShutDownPC
        eStoreTrackMarker
        eTranServer
        eTranServiceJournal
        FunctionKey
        PaymentMediaUsed
        Report
        StartOfDay
        TimeServerTimeAdjustment
    End Enum

    ''' <summary>
    ''' eOK is 0, the value a new field of this type starts with; NotAdded is 2.
    ''' </summary>
    Public Enum enumErrorStatus
        eOK
        eError
        NotAdded
        ' The other names the till uses for an error.
        eReturnError = eError
        [Error] = eError
        ResultError = eError
        retError = eError
    End Enum

    ''' <summary>
    ''' eKioskOrder takes no number, so it follows eInstore = 1 and is 2, with Kiosk the same 2; no
    ''' member has the value 3.
    ''' </summary>
    Public Enum eNumOrderType
        Delivery = 4
        eInstore = 1
        eKioskOrder
        Kiosk = eKioskOrder
        Normal = 0
    End Enum

    ''' <summary>
    ''' Values come from position (NotSet 0, eArrived 1, and so on); with the settings JsonSettings
    ''' builds, Newtonsoft writes enums as numbers, so inserting or reordering a member changes what
    ''' stored sales read back as.
    ''' </summary>
    Public Enum eNumResStatus
        NotSet
        eArrived
        eBill
        eBillPrinted
        eClean
        eCleaned
        eCleaning
        eClosed
        ''' <summary>
        ''' GetCourseStatusNo finds eCourse5 to eCourse16 by name with Enum.Parse, so their order
        ''' here does not matter to it, but renaming one makes that call throw for its course
        ''' number.
        ''' </summary>
        eCourse10
        eCourse11
        eCourse12
        eCourse13
        eCourse14
        eCourse15
        eCourse16
        eCourse5
        eCourse6
        eCourse7
        eCourse8
        eCourse9
        eDessert
        eDessertCalled
        eDrinks
        eDrinksCalled
        eMain
        eMainCalled
        eNeutral
        eNoStatus
        eOpen
        ePaid
        ePrepaid
        eRound10Called
        eRound11Called
        eRound1Called
        eRound2Called
        eRound3Called
        eRound4Called
        eRound5Called
        eRound6Called
        eRound7Called
        eRound8Called
        eRound9Called
        eSaleFinalised
        eSeated
        eStarter
        eStarterCalled
        eStarters
        ResBillPrinted
    End Enum

    Public Enum eNumResType
        None
        Deposit
        eArrived
        eFromResTable
        eNumResType_ComeAndPay
        eResConfirmed
        eReservation
        eReservationAllocated
        eReservationArrived
        eReservationNoShow
        eReservationsUnallocated
        eReservationWalkin
        eTableReservation
        eWalkIn
    End Enum

    ''' <summary>
    ''' All three names are 1; no member is 0, the value of an unset field.
    ''' </summary>
    Public Enum eNumTransactionSource
        eWebOrder = 1
        eWebOrders = eWebOrder
        WebOrders = eWebOrder
    End Enum

    ''' <summary>
    ''' QSO follows PAT = 6, so it is 7; eCollection and eDelivery are the same values as
    ''' CollectionOrder 5 and DeliveryOrder 1.
    ''' </summary>
    Public Enum eNumWebOrderType
        CollectionOrder = 5
        DeliveryOrder = 1
        eCollection = CollectionOrder
        eDelivery = DeliveryOrder
        kiosk = 4
        not_set = 0
        PAT = 6
        QSO
    End Enum

    Public Enum eTrackStatus
        eNone
        eOK
    End Enum

    ''' <summary>
    ''' A member with no number takes the previous member's value plus one, and these values are
    ''' stored as numbers, so moving or inserting a member shifts the implicit ones after it and
    ''' changes what saved tracks mean. Where several names share a value, ToString (used by
    ''' TrackTypeDescription for kinds it does not name) may give any of them.
    ''' </summary>
    Public Enum eTrackType
        eNone
        eUnknown = eNone
        None = eNone
        [Nothing] = eNone
        Unknown = eNone
        _NoSale = 35
        _TableNo = 37
        AccountTabs = ekTab
        AddTransaction = 8
        Any = eNone
        BarT = 10
        Bill
        BillNo
        Check
        ''' <summary>
        ''' Clerk, ekSale, Sale, eCustomer, _NoSale and every other name set to 35 or ekSale are one
        ''' value at run time: TrackKind gives Clerk for each, and IsTrack cannot tell them apart.
        ''' </summary>
        Clerk = 35
        ClerkTrack = 35
        Cover = ekTab
        Covers = 17
        CT_CLERK = 35
        CT_TAB = 36
        CT_TABLE = 37
        eAdded = 21
        eAll = eNone
        eBarTab = 23
        eBooked
        eCachedBill
        eCashier
        eCashSale = ekSale
        eCheckInGuest = 28
        eCheckTrack
        eClerk = 35
        eClerkTrack = 35
        eCustomer = 35
        eFastTrack = ekTab
        eFloatTrack = ekTab
        ekSale = 35
        ''' <summary>
        ''' No number given, so ekTab is ekSale + 1 = 36 and ekTable is 37, the same values CT_TAB
        ''' and CT_TABLE set outright.
        ''' </summary>
        ekTab
        ekTable
        ''' <summary>
        ''' eKVNetwork is 38 with no other name, so TrackTypeDescription's fallback shows the user
        ''' text for "KVNetwork", the leading e trimmed.
        ''' </summary>
        eKVNetwork
        eNo = ekSale
        ENormalTrade = 40
        eNoTypeEntered = ekTable
        eOnTable = ekTable
        ePayZoneBilled = 43
        ePayZoneTransaction
        ePed
        ePos
        ePreReceiptOrChit
        eQuickSale
        eRegularSale = ekSale
        eRestaurant = 50
        eRetail
        eSale = ekSale
        eSaleTrack = ekSale
        eStaffClerk = 54
        ''' <summary>
        ''' Follows eStaffClerk = 54, so eta_GlobalTable is 55, eta_LocalTable 56 and eta_NamedTab
        ''' 57: values apart from Table's 37 and Tab's 36, which TrackKind folds them into.
        ''' </summary>
        eta_GlobalTable
        eta_LocalTable
        eta_NamedTab
        eTab = ekTab
        eTabCompress = 59
        eTable = ekTable
        eTableAndTab = 61
        eTableNumber = ekTable
        eTablePlan = 63
        eTables = ekTable
        eTableTrack = ekTable
        eTabs = ekTab
        eTabTrack = ekTab
        etClerkTrack = ekSale
        eTrackChecks = 69
        eTrackClerkSale = ekSale
        eTrackOnly = 71
        eTrackSaveCheck
        eTrackTableNo = ekTable
        eTransactionHistory = ekSale
        eTransactionHistorySeatingArea = 75
        eTTOpenTable = ekTable
        eTTRunningTotal = 77
        eWaiterTrack = ekTable
        eWebTrack = 79
        InternalCleckTrack = ekSale
        Locator = 81
        NormalSale = ekSale
        not_set = eNone
        NotUsed = 84
        Pass
        Pos
        QSR
        RestaurantTable = ekTable
        Sale = ekSale
        Sales = ekSale
        SeatingArea = 91
        Suspend
        Tab = ekTab
        Table = ekTable
        TableTrack = ekTable
        Tabs = ekTable
        TabTrack = ekTab
        Till = 98
        TRACK_TYPE_CLERK = ekSale
        TRACK_TYPE_NONE = eNone
        TRACK_TYPE_TAB = ekTab
        TRACK_TYPE_TABLE = ekTable
        trtClerk = ekSale
        trtCustomer = 104
        trtTable = ekTable
        TT_ALEX = eFloatTrack
        TT_LOCAL = eTableTrack
        TT_UNPAID = eSaleTrack
        UserTab = ekTab
        UserTrack = ekSale
        WaiterTrack = 111
    End Enum

End Class
