Namespace FunctionFlags

    Public Class cAllocatePLUToKeyboardFlags
    End Class

    Public Class cBaseFunctionFlags

        <Flags>
        Public Enum ClerkDrawerFlags
            None = 1
            Clerk = 2
            enNone = 4
        End Enum

        <Flags>
        Public Enum DrawerFlags
            CashOrTill = 1
            eDrawer1 = 2
            eDrawer2 = 4
            eDrawer3 = 8
            eDrawerSecuritySystem = 16
            Float = 32
            NonCash = 64
            NONE_DRAWER = 128
        End Enum

    End Class

    Public Class cCashLift
    End Class

    Public Class cCheckGiftCardBalance

        Public Enum eGiftCardSystem
            eApollo5Interface
            eAsdaEGiftCard
            eCamelot
            eGiftCardLink
            eGiftCodeGiftCardDef
            eGiftColloLink
            eGiftGamma
            eGiftGivex
            eGiftGuestVoucher
            eGiftM10
            eGiftsAsLoyalty
            eGiftSoda
            eGiftToggle
            eGiftViva
            eGivex
            eLunaGift
            ePlaytechNeon
            ePurplePromo
            eQualitySolutions
        End Enum

    End Class

    Public Class cEditPluFlags
    End Class

    Public Class cEmployeeRewards

        Public Enum eEmployeeSearchType
            eEmployee_Barcode
            eEmployee_Name
            eNoUpdate
        End Enum

    End Class

    Public Class cKPRedirect
    End Class

    Public Class cKVRedirect
    End Class

    Public Class cLaunchApp

        Public Enum eOSKType
            eBBOSK
            eOSKTypeFirst
            eOSKTypeSecond
        End Enum

    End Class

    Public Class cLoyalty

        Public Enum eLoyaltyType
            eAtreemoCustomer
            eAtreemoLoyalty
            eComoLoyalty
            eEagleEyeRewardCard
            eEagleEyeRewards
            eEagleEyeStampCard
            eEagleEyeStamps
            eExternalLoyalty
            eGivexLoyalty
            eManagerRewards
            ePepperLoyalty
            ePepperManualCheckinLoyalty
            ePepperQRLoyalty
            ePlaytechNeon
            eStockLink5Loyalty
            eStockLinkLoyalty
        End Enum

    End Class

    Public Class cLoyaltyRewards

        Public Enum eLoyaltyType
            e5Loyalty
            eBenefactor
            eComoCodes
            eEagleEye
            eManagerRewards
            enumAllLoyaltyTypes
            enumHolePunch
            enumLoyaltyCard
            enumPepper
            enumWebVouchers
            ePepper
            eSpring
            eStockLink
        End Enum

    End Class

    Public Class cNutritionInfo
    End Class

    Public Class cOciusReport

        Public Enum eOciusReports
            None
            eCUST_RECEIPT_REPRINT
            eCustomerEFTReceiptCopy
            eCustomerSummary
            eEndOfShiftSelectReport
            EIS
            eLAST_PRINTED_REPORT
            eLIVE_STORE_REPORT
            eLocalGetTotalsReportPartB
            eMerchantEFTReceiptCopy
            eOciusReportNone
            eOFFLINE_TRANS
            eOpDetail
            ePrintNone
            ePRODUCT_LIST
            eQREPORT
            eSAGEPAY_REPORT_BACKOFFICE
            eSAGEPAY_REPORT_PERIOD
            eSAGEPAY_REPORT_UNSETTLED
            eSAGEPAY_TASK_BACKOFFICEUPLOAD
            eSAGEPAY_TASK_CLOSEBATCH
            eSAGEPAY_TASK_TIMSCALL
            eSESSION_REPORT
            eStartOfShiftSelectReport
            eSYSTEM_INFO
            eTotalReport
            eTRANSREPORT
            eXReport
            eXTransaction
            eZReport
            eZTransaction
        End Enum

    End Class

    Public Class cPrintLabels
    End Class

    Public Class cRedeemWebVoucher

        Public Enum enumVoucherSystem
            eNone
            None
            AirMiles
            Atreemo
            Como
            CustomerFavouritesApp
            DCWEB
            EagleEye
            ebrdCouponPromotion
            eChubbs
            eEagleEye
            eEventBrite
            eFishBowl
            eGiftCard
            eGuestVoucher
            eHighroadsTP
            eiCoupon
            eiCouponVoucher
            eIWebVoucher
            ePassbook
            ePepperVoucher
            ePosLinkWebVouchers
            eRPSVoucher
            eStockLink
            eTopUpVoucher1
            eVoucheriCoupon
            eVoucherSystemAtreemo
            eVoucherSystemEagleEye
            eVoucherSystemFishBowl
            eVoucherSystemFlyPay
            eVoucherSystemHuggg
            eVoucherSystemNotApplicable
            eVoucherSystemOld
            eVoucherSystemOldGrandLoyalty
            eVoucherSystemRippleEffect
            eVoucherSystemSalesiQ
            eWebVoucher
            eWebVoucher2
            eWebVoucher_iCoupon
            FiveLoyalty
            FlyPAY
            FunctionFlagsComics
            GamesHouse
            HolePunch
            Huggg
            Huuggg
            Loyalty
            PassBooks
            PepperLink
            PlayTechNeon
            PosLink
            RippleEffect
            Stocknet
            ThankQ
            WebLookup
        End Enum

    End Class

    Public Class cShowAdjustments
    End Class

    Public Class cShowTableInfo

        Public Enum eMode
            eBookingTime
            eHide
            eName
            eNoChange
            eOrderNumber
            eRoomNumber
            eTableAmount
            eTableGuests
            eTableTime
            Off
        End Enum

    End Class

    Public Class cSplitBill
    End Class

    Public Class cStockTaking

        Public Enum eEntryMethod
            eRetail_Stock_Unit
            eRetailUnit
            eStockUnit
        End Enum

    End Class

    Public Class cTrackSpendLimit
    End Class

    Public Class cVerifonePointReport

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eReport
            None
        End Enum

    End Class

    Public Class cViewKitchenOrders

        Public Enum enumShowOrders
            eInPrepOrders
            eNewOrders
            eReadyOrders
        End Enum

    End Class

    Public Class cWebBrowser

        Public Enum eOSKType
            None
            Embedded
            Windows
        End Enum

        <Flags>
        Public Enum Flags
            SHOW_SOFTKEYBOARD = 1
        End Enum

    End Class

End Namespace
