Namespace FunctionFlags

    Public Class cAddBarcode
    End Class

    Public Class cAddBill
    End Class

    Public Class cAddCustomer
    End Class

    Public Class cAddGiftCard
    End Class

    Public Class cAddLoyaltyPoints
    End Class

    Public Class cAddMember
    End Class

    Public Class cAllocateBioMetricDevice
    End Class

    Public Class cAllocateClerkPin
    End Class

    Public Class cAllocateClerkSettings
    End Class

    Public Class cAllocatePLUToKeyboardFlags
    End Class

    Public Class cAutoSetPrinterGroup
    End Class

    Public Class cBaseFunctionFlags

        <Flags> Public Enum ClerkDrawerFlags
            None = 1
            Clerk = 2
            enNone = 4
        End Enum

        <Flags> Public Enum DrawerFlags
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

    Public Class cBuzzPager
    End Class

    Public Class cCashDec
    End Class

    Public Class cCashLift
    End Class

    Public Class cChangePrintGroup
    End Class

    Public Class cCharityDonation
    End Class

    Public Class cCheckCashLessBalance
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

    Public Class cCheckLoyaltyBalance
    End Class

    Public Class cCheckRoomBalance
    End Class

    Public Class cCheckStockBalance
    End Class

    Public Class cComplimentary
    End Class

    Public Class cCustomerValidation
    End Class

    Public Class cDepositTaken
    End Class

    Public Class cDRSPaidOut
    End Class

    Public Class cDutchPrint
    End Class

    Public Class cEditPluFlags
    End Class

    Public Class cEditTerminalConfig
    End Class

    Public Class cEFTBillLodging
    End Class

    Public Class cEMailReport
    End Class

    Public Class cEmployeeRewards

        Public Enum eEmployeeSearchType
            eEmployee_Barcode
            eEmployee_Name
            eNoUpdate
        End Enum

    End Class

    Public Class cEnableDisableTimedEvent
    End Class

    Public Class cEnterFloat
    End Class

    Public Class cErrorCorrect
    End Class

    Public Class ceServiceEFTReport
    End Class

    Public Class cExtraCharge
    End Class

    Public Class cHoldResume
    End Class

    Public Class cInstantKPMessage

        ' 003 names no member of this enum: it holds only the zero value.
        <Flags> Public Enum Flags
            None = 1
        End Enum

    End Class

    Public Class cIntelligentMedia
    End Class

    Public Class cKPRedirect

        ' 003 names no member of this enum: it holds only the zero value.
        <Flags> Public Enum Flags
            None = 1
        End Enum

    End Class

    Public Class cKVCourseAway
    End Class

    Public Class cKVRedirect

        ' 003 names no member of this enum: it holds only the zero value.
        <Flags> Public Enum Flags
            None = 1
        End Enum

    End Class

    Public Class cLaunchApp

        Public Enum eOSKType
            eBBOSK
            eOSKTypeFirst
            eOSKTypeSecond
        End Enum

    End Class

    Public Class cLedgerSettlement
    End Class

    Public Class cLinkCheckedInCustomer
    End Class

    Public Class cLockTerminal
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

    Public Class cLoyaltyCustomerSearch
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

    Public Class cMakeBackupAMaster
    End Class

    Public Class cMobileNumber
    End Class

    Public Class cNextSeat
    End Class

    Public Class cNOSale
    End Class

    Public Class cNutritionInfo
    End Class

    Public Class cOciusOffLine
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

    Public Class cOnAccount
    End Class

    Public Class cOpenTable
    End Class

    Public Class cPagerNumber
    End Class

    Public Class cPaidIn
    End Class

    Public Class cPaidOut
    End Class

    Public Class cPaySenseReport
    End Class

    Public Class cPLUInfo
    End Class

    Public Class cPluSearch
    End Class

    Public Class cPluStockQtyReport
    End Class

    Public Class cPreBookedTransaction
    End Class

    Public Class cPreFixPLU
    End Class

    Public Class cPresetTender
    End Class

    Public Class cPriceCheck
    End Class

    Public Class cPriceLevels
    End Class

    Public Class cPrintBill
    End Class

    Public Class cPrintLabels
    End Class

    Public Class cPrintReceipt
    End Class

    Public Class cPrintReceiptWithTemplate
    End Class

    Public Class cPrintReport
    End Class

    Public Class cPrintStockCount
    End Class

    Public Class cPrintVoucher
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

    Public Class cRefund
    End Class

    Public Class cRefundTransaction
    End Class

    Public Class cRemoteAssistance
    End Class

    Public Class cReOrder
    End Class

    Public Class cReprintEFTReceipt
    End Class

    Public Class cSagePayReport
    End Class

    Public Class cSeatingAreaDefaultKeyboard
    End Class

    Public Class cSeatingAreas
    End Class

    Public Class cSeatView
    End Class

    Public Class cSendToKPS
    End Class

    Public Class cSetPLUStockQty
    End Class

    Public Class cSetTerminalKPEnabled
    End Class

    Public Class cSetTerminalKVEnabled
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

    Public Class cShowWebOrders
    End Class

    Public Class cSplitBill
    End Class

    Public Class cStockNetEOD
    End Class

    Public Class cStockNetEOS
    End Class

    Public Class cStockTaking

        Public Enum eEntryMethod
            eRetail_Stock_Unit
            eRetailUnit
            eStockUnit
        End Enum

    End Class

    Public Class cStoreTable
    End Class

    Public Class cSuffixPLU
    End Class

    Public Class cTablePlanLevel
    End Class

    Public Class cTableReservationFunction
    End Class

    Public Class cTALogonLogoff
    End Class

    Public Class cTaxShift
    End Class

    Public Class cTrackSpendLimit
    End Class

    Public Class cTransactionName
    End Class

    Public Class cUpdateTableStatus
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

    Public Class cViewReceipts
    End Class

    Public Class cViewTimeAttendance
    End Class

    Public Class cVoidTransaction
    End Class

    Public Class cWaitingList
    End Class

    Public Class cWastage

        Public Enum eWastageMethod
            eIndividual
        End Enum

    End Class

    Public Class cWebBrowser

        Public Enum eOSKType
            None
            Embedded
            Windows
        End Enum

        <Flags> Public Enum Flags
            SHOW_SOFTKEYBOARD = 1
        End Enum

    End Class

    Public Class cWorldPayReport
    End Class

End Namespace
