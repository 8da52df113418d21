Public Class cTransaction

    Public Class AddDiscountResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Class cAdjustmentResult
    End Class

    Public Class cApplyDiscItem

        Public m_dItemDisc As Double
        Public m_dOriginalGross As Double
        Public m_lLineKey As Long

    End Class

    Public Class cBasketTotalResult

        Public m_dTotal As Double
        Public m_lNoItemsSold As Long

        Public Class cItem
        End Class

    End Class

    Public Class cEmployeeSpendLimit

        Public m_bReset As Boolean
        Public m_dAvailable As Double
        Public m_dLimit As Double
        Public m_dtEndDate As Date
        Public m_dtStartDate As Date
        Public m_dValue As Double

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

    End Class

    Public Class cPrintText

        Public m_bBold As Boolean
        Public m_bDBLHeight As Boolean
        Public m_bDBLWidth As Boolean
        Public m_szText As String

    End Class

    Public Class cRefundFlags

        Public Class cMediaAllowedTotals

            Public m_dUsedInTrans As Double
            Public m_iVoucherSystem As Integer
            Public m_lMediaNo As Long
            Public m_szDescription As String
            Public m_szVoucherCode As String

        End Class

        Public Enum eRefundTypes
            None
        End Enum

    End Class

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

    End Class

    Public Class cRemovedItemsResult
    End Class

    Public Class cWritePendingSalesResult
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

    Public Enum enumErrorStatus
        eError
        eReturnError
        [Error]
        NotAdded
        ResultError
        retError
    End Enum

    Public Enum eNumOrderType
        Delivery
        eInstore
        eKioskOrder
        Kiosk
        Normal
    End Enum

    Public Enum eNumResStatus
        NotSet
        eArrived
        eBill
        eBillPrinted
        eClean
        eCleaned
        eCleaning
        eClosed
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

    Public Enum eNumTransactionSource
        eWebOrder
        eWebOrders
        WebOrders
    End Enum

    Public Enum eNumWebOrderType
        CollectionOrder
        DeliveryOrder
        eCollection
        eDelivery
        kiosk
        not_set
        PAT
        QSO
    End Enum

    Public Enum eTrackStatus
        eNone
        eOK
    End Enum

    Public Enum eTrackType
        eNone
        eUnknown
        None
        [Nothing]
        Unknown
        _NoSale
        _TableNo
        AccountTabs
        AddTransaction
        Any
        BarT
        Bill
        BillNo
        Check
        Clerk
        ClerkTrack
        Cover
        Covers
        CT_CLERK
        CT_TAB
        CT_TABLE
        eAdded
        eAll
        eBarTab
        eBooked
        eCachedBill
        eCashier
        eCashSale
        eCheckInGuest
        eCheckTrack
        eClerk
        eClerkTrack
        eCustomer
        eFastTrack
        eFloatTrack
        ekSale
        ekTab
        ekTable
        eKVNetwork
        eNo
        ENormalTrade
        eNoTypeEntered
        eOnTable
        ePayZoneBilled
        ePayZoneTransaction
        ePed
        ePos
        ePreReceiptOrChit
        eQuickSale
        eRegularSale
        eRestaurant
        eRetail
        eSale
        eSaleTrack
        eStaffClerk
        eta_GlobalTable
        eta_LocalTable
        eta_NamedTab
        eTab
        eTabCompress
        eTable
        eTableAndTab
        eTableNumber
        eTablePlan
        eTables
        eTableTrack
        eTabs
        eTabTrack
        etClerkTrack
        eTrackChecks
        eTrackClerkSale
        eTrackOnly
        eTrackSaveCheck
        eTrackTableNo
        eTransactionHistory
        eTransactionHistorySeatingArea
        eTTOpenTable
        eTTRunningTotal
        eWaiterTrack
        eWebTrack
        InternalCleckTrack
        Locator
        NormalSale
        not_set
        NotUsed
        Pass
        Pos
        QSR
        RestaurantTable
        Sale
        Sales
        SeatingArea
        Suspend
        Tab
        Table
        TableTrack
        Tabs
        TabTrack
        Till
        TRACK_TYPE_CLERK
        TRACK_TYPE_NONE
        TRACK_TYPE_TAB
        TRACK_TYPE_TABLE
        trtClerk
        trtCustomer
        trtTable
        TT_ALEX
        TT_LOCAL
        TT_UNPAID
        UserTab
        UserTrack
        WaiterTrack
    End Enum

End Class
