Public Class cMagCardConfig
    Inherits cRecordset

    Public Class cCheckManualEntry

        Public Class cRulesResult

            Public m_szOffset As String

        End Class

    End Class

    Public Class cGetCardTypeResult

        Public m_szRuleDesc As String

    End Class

    Public Enum eNumCardTypes
        eNone
        eUnKnown
        None
        NotSet
        UNKNOWN
        All
        BarCode
        CARDTYPE_NONE
        Clerk
        CTO_NONE
        Custom
        e5
        e5Loyalty
        eAFullNumberOfCards
        eAlphaNumericNoSpace
        eAny
        eAnyMagCard
        eApollo5InterfaceGift
        eAreemoCode
        eAsdaEMoneyCard
        eAtreemo
        eAtreemoLoyalty
        eAutologPlatinum
        eBallyHooLoyalty
        eBarcode
        eBlackhawk
        eBooking4Aday
        eCamelotGiftCard
        eCardAll
        eCardIsStaffNumber
        eCardNone
        eCardTypeAphaNumeric
        eCardTypeGiftCardDef
        eCardTypeGiftFresh
        eCardTypeNonGivex
        eCardTypeNumeric
        eCardTypeToggle
        eCardTypeVivaVoucher
        eCashless
        eCashlessCard
        ecCASH
        eCDS
        eChubbies
        eClerk
        eClerkCard
        eClockingCard
        eCode
        eCollectionDelivery
        eComo
        eComoLoyaltyCard
        eDecimal
        eDidixCard
        eEagleEye
        eEagleEyeRewards
        eEmpCard
        eEmployeeBarcode
        eEmployeeRewards
        eEnterNumber
        eEpay
        eEventBrite
        eExternalLoyaltyCard
        eFidelityCard
        eGaltatiaClubcardVoucher
        eGaltatiaVoucher
        eGenieMediaCard
        eGift
        eGiftCard
        eGiftCard1
        eGiftCardBarcode
        eGiftCardNo_VarLen
        eGiftMediaCard
        eGiftMediaCard2
        eGiftsAsLoyalty
        eGivex
        eGivexGiftCard
        eGivexGiftCardNumber
        eGivexLoyalty
        eGivexLoyaltyCardNumber
        eGuestVoucher
        eHighroadsTP
        eIBUTTON_NO_CHECKSUM
        eIbuttonCard
        eiCouponVoucher
        eLedgerSettlementCard
        eLogicGroup
        eLogicGroupCard
        eLoyalty
        eLoyaltyCard
        eLoyaltyCardNumber
        eLoyaltyMediaCard
        eLunaGiftCard
        eMacro
        eMagCard
        eMagneticCard
        eMagstripe
        eMedia2
        eMedia3
        eMedia7
        eMedia8
        eMedia9
        eMiddlewareLoyalty
        eNegative
        eNoCard
        eNoExtraData
        eNoLength
        eNoMagstripe
        eNotUsed
        eNumbers
        eNumCardNumber
        eNumCards
        eNumeric
        eNumericNoDot
        eNumGiftCardOnly
        eNumMagAccount
        eNumManualCardOnly
        enumNone
        eNumNotUsed
        eNumValueOnly
        eOpenBarcode
        eOpenMedia
        eOpenTable
        ePayByCard
        ePayCard
        ePayMedia
        ePayRunnerCard
        ePepper
        ePepperGiftCard
        ePepperTaflovnaRezervation
        ePlaytech
        ePlaytechNeon
        ePlaytechNeonCard
        ePlaytechNeonCode
        ePlaytechNeonGiftCard
        ePluPrice
        ePostOffice
        ePowerBoardLoyalty
        ePreSalesBarcode
        eProxCard
        ePurplePromo
        eQualitySolutionsGift
        eRoom
        eRoomCard
        eRPSVoucher
        eRunningTotalTable
        eSellPluAsPriceKey
        eStarChef
        eStockLinkGiftCard
        eStringUpTo40Chars
        eSVS
        eSwipe
        eTextType
        eThankQ_ScannedCard
        eThankQCard
        eThreeTracks
        eToggle
        eToggleCard
        eTopUpVoucher1
        eTouchGift
        eTrackPickup
        eTrackPickupCard
        eUnset
        eValueLink
        eVivaCode
        eVivamoney
        eVoucherABCT08
        eVoucherArgos
        eVoucherCode
        eVoucherCode2
        eVoucherCode3
        eVoucherCode4
        eVoucherCode5
        eVoucherCode6
        eVoucherCode7
        eVoucherLCCT01
        eVoucherVerifone
        eWebGiftCard
        eWebVoucher
        eWebVoucher2
        eWithDrawalCard
        eYoYo
        GiveX
        ItemValue
        MagCardNotSet
        MoneySquid
        No7LenNumberOnly
        NO_CARD_SWIPE
        NoCardNo
        NOT_SET
        NotKnown
        NotNumeric
        Number
        numCard_TradingAccount_43174437_Ref
        Offset
        Pin
        WaiterNo
        YOYOBarcode
    End Enum

End Class
