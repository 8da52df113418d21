Public Class cTransItem

    Public Class cAddAdjustmentTotal

        Public m_dValue As Double

    End Class

    Public Class cCalcTaxValueResult

        Public m_dTaxRateUsed As Double
        Public m_dTotalTax As Double

    End Class

    Public Class cEmployeeRedemption

        Public m_dPointsRedemptionValue As Double
        Public m_dSingleItemVal As Double
        Public m_iPLUQtyUsed As Integer
        Public m_iSinglePointsVal As Integer
        Public m_lSchemeID As Long
        Public m_szEmployeeID As String
        Public m_szTransGUID As String

    End Class

    Public Class cRoomPostTotals
    End Class

    Public Enum eAddSource
        eNone
        eUnknown
        Unknown
        eCode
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

    Public Enum eApiStatus
        eSettled
        Redeemed
    End Enum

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
        Givex
        HyPay
        LoyaltyCard
        PlayTechNeon
        Quartzeo
        Room
        StockLink
        ThankQ
    End Enum

    Public Enum eComoIdentifier
        None
        [Alias]
        AppClientId
        AppID
        CardNo
        ClientApp
        ClientID
        Coupon
        CustomeIdentifier
        CustomerID
        eMail
        eMember
        Member
        MemberNumber
        MemberSale
        MobileNumber
        NoIdentifier
        Phone
    End Enum

    Public Enum eCorrectionType
        eNone
        None
        ctCorrect
        ctDelete
        eCancelItem
        eCancelUndoMix
        eCorrected
        eCorrectLastItem
        eCorrectWithModify
        eCorrectWithRefunds
        eError
        eErrorCorrectAdjustment
        eErrorCorrected
        eItemCorrectedBeforeStore
        eItemCreditedAfterStore
        eItemVoided
        eMinus
        eNotSpecified
        eRemove
        eSingleItem
        eVoid
        eVoidItem
        FullCorrect
        FullCorrection
        Item
        NotCorrected
        PreviousItem
        PriceLevel
        VoidLine
    End Enum

    Public Enum eCreditType
        eNone
        none
        CanNotCredit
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
        eCreditUnknown
        eDeposit
        eDepositLedgerCredit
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
        LedgerSettlements
        LoyaltyCard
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

    Public Enum eItemSplitType
        eSharedItem
        eSplitItem
    End Enum

    Public Enum eLineSalesMode
        eSalesModeNormal
    End Enum

    Public Enum eLineSaleType
        AccountPayment
        eLineSoldOrRefunded
        eLineWastage
        eNoSale
        eRefund
        eSale
        eVoid
        Goods
        HotelAccommodation
        HotelPhoneCall
        ltPickupTelephone
        meFuel
        Ticket
    End Enum

    Public Enum eLineTypes
        eNone
        _AddLoyalty
        _Adjustment
        _Media
        _PawsPointsCustomer
        _Plu
        _POPMedia
        _TableServiceBill
        _TrackSpendLimit
        ABOTyp
        Account
        AddLedgerSettlement
        AddLoyaltyCustomer
        AddPLU
        AddReasonCode
        AddTableCode
        AddToDeposit
        Adjustment
        AtreemoCustomer
        AutoGratuity
        Cashback
        Change
        ChargeToRoom
        Charity
        CharityDonation
        ClubDiscount
        Column23
        Como
        Condiment
        CorrectItem
        creditLine
        Deposit
        Discount
        DiscountCard
        DiscountItem
        DiscountTyp
        DRSItem
        DRSPaidOut
        e5Loyalty
        e5LoyaltyCustomer
        e5LoyaltyGroupcard
        e5LoyaltyRewardProposition
        eAdjust
        eAdjustment
        eAdjustMentLine
        eAdjustments
        eAgeCheck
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
        eComoLoyaltyItem_B
        eCorrection
        ecrChange
        eCredit
        eCreditScheme
        ecrInternalItem
        ecrMediaItem
        ecrPluItem
        eCustFavourite
        eCustomer
        eDepositTakenLine
        eDiscount
        eDiscountItem_B
        eDRSPaidOut
        eDRSTotal
        eEagleEyeRewardCard
        eEagleEyeRewardCustomer
        eEagleEyeStampCard
        eEagleEyeStampCustomer
        eEFTCharityDonation
        eEFTPayment
        eEmployee
        eEmployeeCard
        eEmployeeID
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
        eItem
        eitemLine
        eItemTransfer
        eItemWithPrices
        eKioskItem
        eKPKVTextMessage
        eLinePayment
        eLineProduct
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
        eMediaSale
        eMediaType
        eMobileNumber
        Employee
        eNamedGuest
        eNewspaperReturn
        eNormalItem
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
        ePayment
        ePepperCustomer
        ePepperMenuItem
        ePepperPresentUser
        ePepperTip
        ePepperVoucherRewardCode
        ePinCode
        ePlaytechNeonCustomer
        ePlu
        ePluLine
        EposSale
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
        eSaleItem
        eSales
        eSeperator
        eServiceCharge
        eSold
        eStock
        eSuspendOptions
        eSvcCharge
        eTableCode
        eTaxSubLine
        eTender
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
        Item
        LedgerTopUp
        LineComment
        LineItem
        LogicGroupDetails
        Loyalty
        LoyaltyBonusReward
        LoyaltyCardUsed
        LoyaltyLine
        LoyaltyRefund
        LoyaltySchemeNoUsed
        LoyaltyStampGained
        LoyaltyStampUsed
        ltChangeTender
        ltCharges
        ltLoyaltyInfoText
        ltMobileNumEntered
        ltNoSale
        ltPagerNo
        ltPelviVioLoyalty
        ltPepperCustomer
        ltPlu
        ltTender
        ltTip
        Media
        MediaSalesItem
        MobileNo
        MoniesPaid
        Neg
        NeonMemberLineItem
        NODISPLAY
        Normal
        NoSale
        OnAccount
        OptionalFOC
        OtherMedia
        PaidIn
        PaidOut
        PaidOutTyp
        Pay
        PayAtTableCharge
        PayCrdStampCardPoints
        PayIntyp
        PayLineTyp
        Payment
        Pepper
        PepperCheckIn
        PepperItemTotal
        PepperReward
        PickupCard
        Playtech_Statement
        PlaytechNeon
        PLBooking
        PLU
        PLUItem
        PluLine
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
        RoomSettlement
        RootItem
        Sale
        SALEITEM
        salesItem
        SecurityLine
        SendToPager
        SERVICE_CHARGE
        ServiceCharge
        SERVICEITEM
        SERVICETOTAKEAWAY
        SubTotal
        SubtotalLine
        TableCode
        TableCodeLine
        TakeawayDeposit
        Tax
        TaxID
        TaxLine
        TaxShift
        TaxSubLine
        Tender
        Text
        ThankQ
        Tip
        TipChargeOrGratuity
        TipTransfer
        TOp_UP
        Total
        TotalTender
        TradingPLU
        TransactionBarcodeLine
        TransactionCodeLine
        ttCardName
        ttCustomer
        ttVoucher
        Voucher
        VoucherLine
        VoucherSettlement
        XDeposit
        XPaidOut
        XPayIn
    End Enum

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

    Public Enum ePosLinkVoucher
        ePepper
    End Enum

    Public Enum eRefundType
        eNone
        NotSet
        eCorrected
        eFullAutomaticRefund
        eItemRefund
        eNormal
        enumNone
        eRefund
        eRefundBackToStock
        eSale
        eVoid
        IsRefund
        NoRefund
        TreatAsRefundNoLinkText
    End Enum

    Public Enum eVerifyMethod
        e5Loyalty
        e5LoyaltyClub
        eByMagStripe
        eVerifyAssociatedLC
        eVerifyManually
        VerifyMethodNotVerified
    End Enum

    Public Enum eVerifyResult
        eIsNotStudent
        eIsStudent
        eNotChecked
        eVerifyNotCarriedOut
        VerifyResultNoError
    End Enum

End Class
