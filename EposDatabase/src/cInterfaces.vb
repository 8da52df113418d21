Public Class cInterfaces

    Public Class c5LoyaltyInterface
        Inherits cBaseInterfaceRec

        Public Enum eNumFlags1
            CanSearchForCustomer
            e5LoyaltyOffLineMode
            enumTransactionCodeSameAsReceiptNumber
            MustLookup
            UseLoyalty
        End Enum

    End Class

    Public Class cAcrelecKioskInterface
        Inherits cBaseInterfaceRec

        Public Enum eOrderSequence
            StockNetNumber
        End Enum

        Public Enum eVersion
            eVersion_1
            Version2
        End Enum

    End Class

    Public Class cAtreeMoInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eNumFlags
            eSend_SplitCheck_DM = 1
            eSendEMenu = 2
            eSendRemovedLines = 4
            UseDiscountCodes = 8
            UseReservations = 16
        End Enum

    End Class

    Public Class cBaseInterfaceRec
    End Class

    Public Class cComoInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cDrinkExchangeInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cEagleEyeInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eNumFlags
            eef_Reuest_Pin = 1
            eEnterPinWhenCheckGift = 2
        End Enum

    End Class

    Public Class ceMailInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eEmailFlags
            eTLS = 1
            msgFlg_SSL = 2
        End Enum

    End Class

    Public Class cFishBowlInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cFLYPayInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cGaltatiaCubcardInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cGammaInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cGenericKioskInterface
        Inherits cBaseInterfaceRec

        Public Enum eOrderSequence
            eSameAsLive
            eSequencial
            Sequence_BillNo
        End Enum

    End Class

    Public Class cGivexInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eNumGivexFlags
            eAlphaNumericNumbers = 1
        End Enum

    End Class

    Public Class cGuestVoucherInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cHugggInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class ciCouponInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cKitchenBrainsInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cLiveStoreInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cLogicGroupInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cLokeInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cMenuManagerInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cNoIPInterface
        Inherits cBaseInterfaceRec

        Public Enum eNoIPSystem
            eDynDNS
            ehe_net_IPv4
            eNO_IPSystem
            eNot_Defined
        End Enum

    End Class

    Public Class cOLDRoomsInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cOrderGenie
        Inherits cBaseInterfaceRec
    End Class

    Public Class cPassBookInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cPaydiantQRScanInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cPaymentSenseCloud
        Inherits cBaseInterfaceRec
    End Class

    Public Class cPepperInterface
        Inherits cBaseInterfaceRec

        Public Enum eNumAutoApplyMetods
            AddItem
            eActivate
            eAlwaysApply
            eAutoApplyBasedOnOffer
            eNeverApply
            eSubTotal
            SubTotal
        End Enum

        <Flags> Public Enum eNumPepperFlags
            BlockTransferToCustomerTrack = 1
            Disable_Photo_Display = 2
            eAllowMultipleCheckins = 4
            eManualCheckInButtonEnabled = 8
            Enable = 16
            eNameOnMagCardForCheckins = 32
            eNameOnMagCardForRefunds = 64
            ForceCheckin = 128
        End Enum

    End Class

    Public Class cPlaytechNeonInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cProxyInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eProxyFlags
            DisableProxy = 1
            eAutoDetect = 2
            eBypassLocal = 4
            eEnableAuthentication = 8
            eEnableProxy = 16
            eEnableProxyBypass = 32
            eEnableProxySelection = 64
            eUseCustom = 128
            eUseDefault = 256
            eUseProxyProfile = 512
            eUsesSocks5 = 1024
            eUseSysLoginDetails = 2048
            eUseSystemWideProxy = 4096
            SOCKSAddress = 8192
            SOCKSVersion5 = 16384
        End Enum

    End Class

    Public Class cRetailForceInterface
        Inherits cBaseInterfaceRec

        Public Enum eIdentificationType
            eTaxNumber
            eVatNumber
        End Enum

    End Class

    Public Class cRippleEffectInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cSMSInterface
        Inherits cBaseInterfaceRec

        Public Enum eTextService
            eComAPI
            eEposManager
            eTextLocal
        End Enum

    End Class

    Public Class cSodaVouchersInterface
        Inherits cBaseInterfaceRec

        Public Enum eEnviroment
            Live
            Playpen
            QA
        End Enum

    End Class

    Public Class cSteltronicInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cStockLinkInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eNumFlags
            eEnableWebSocket = 1
        End Enum

        Public Enum UrlType
            EposManager
            eWebSocket
            OrdersApi
            PosServicesApi
            Service
            StockNetApi
        End Enum

    End Class

    Public Class cTableCodeInterface
        Inherits cBaseInterfaceRec

        Public Enum enumQRCode
            NotPrinted
        End Enum

    End Class

    Public Class cTableResInterface
        Inherits cBaseInterfaceRec

        ''' <summary>How a reservation system's request ended, as the booking screens test it (Success: no error).</summary>
        Public Enum ceErrorState
            Success
        End Enum

        Public Enum enumLoyaltySystem
            eNone
            None
            enumAtreemo
        End Enum

        Public Enum enumReservationInterface
            eNone
            alchemy
            DESIGNMYNIGHT
            dmn
            eDesignMyNight
            eDMNRes
            eEpos
            eInternal
            eMatrixReservations
            eMiniPC
            eMyCheck
            eMyCheckCloud
            eNewEposRes
            eNoInterface
            enumResyLink
            ePlanday
            eQueueBuster_TCP
            eRCloud
            eRCloudExchange
            eRCloudJSON
            eRCloudRes
            eResDiary
            eResDiaryWeb
            eRestaurantCo
            eRestaurantDiary
            eRestaurantSquare
            eResult
            eRtouches
            eThirdPartyInterface
            eZentavio
            eZonalBookingProtocol
            iiDirect
            iiOpenTable
            iiStartTimes
            iiTableRes
            MYCHECK
            NoInterface
            PARS_TS
            RCLOUD
            rcloudv4
            rcloudv5
            StockNetReservation
            tblNone
        End Enum

        <Flags> Public Enum eTableResFlags
            eLoadPreOrder = 1
            eResFlagAllowDynamicsCancel = 2
            eResFlagDontAllowTableTransfer = 4
            eResFlagIgnoreOpenStatus = 8
            UseMinCovers = 16
        End Enum

    End Class

    Public Class cTabPaymentsInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eNumFlags
            AutoCloseOnTabComplete = 1
            BulkChargeHotelGuestsOnCheckIn = 2
        End Enum

    End Class

    Public Class cThankQInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cTimeAttendanceInterface
        Inherits cBaseInterfaceRec

        Public Enum enumBreakSystem
            eShowAll
        End Enum

        Public Enum enumTimeAttendanceSystem
            eNone
            None
            eAPI
            eExternalApplication
            ePeoplesHR
            ePosLink
            eQuinyxTa
            eWebserver
            SydeBex
        End Enum

        <Flags> Public Enum eTAFlags
            eBioMetricsOnlyOnTouchScreen = 1
            eDontAllowClockOffIfOpenTrack = 2
            ePaperlessClocking = 4
            ePromptForBillPrint = 8
        End Enum

    End Class

    Public Class cTimeServerInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cToggleInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cTransactionXMLInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eNumFlags
            eNoCompression = 1
        End Enum

    End Class

    Public Class cVivaInterface
        Inherits cBaseInterfaceRec
    End Class

    Public Class cYOYOInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eNumYOYOFlags
            AddHistoricTransactions = 1
            Payment_Screen_only = 2
        End Enum

    End Class

    Public Class cZapperInterface
        Inherits cBaseInterfaceRec

        <Flags> Public Enum eNumZapperFlags
            DontShowReturnURL = 1
        End Enum

        Public Enum eZapperTipOption
            eNone
            eAt10Percent
            eAt12And5Percent
            eAt15Percent
            eAt17And5Percent
            eAt18Percent
            eAt20Percent
        End Enum

    End Class

    Public Enum eInterfaceType
        AcrelecKioskInterface
        Atreemo
        c5LoyaltyInterface
        CageUp
        ciCoupon_Rest_API
        ciLogicGroupInterface
        DrinksExchange
        e5Loyalty
        e5LoyaltyEngine
        e5LoyaltyInterface
        eAcrelecKiosk
        eAdyen
        EagleEye
        eAtreemo
        eAtreemoInterface
        eColloCard
        eCommerceOneCards
        eComo
        eComoInterface
        eDMNBookingBooking
        eDrinksExchane
        eDrinksExchange
        eEagleEye
        eEagleEyeGiftCards
        eEagleEyeInterface
        eElviDor
        eEpos
        eFishBowl
        eGaltatiaCubcardInterface
        eGammaRewards
        eGenericKiosk
        eGenericKioskType = eGenericKiosk
        eGivex = 32
        eGiveXEx
        eGreeceFIIB
        eGuestPay
        eGuestVoucher
        eIBWebServer
        eICMEmail
        eIConnectSMS
        eiCouponInterface
        eInterfaceCOMO
        eistimeserver
        eit_EagleEye
        eKitchenBrains
        eLiveStoreInterface
        eLoke
        eLoyalty5
        emailInterface
        eMailOption
        eNoIPInterface
        enumPepper
        ePassBook
        ePaymentSenseApi
        ePaymentSenseCloud
        ePaySenseCloud
        ePepper
        ePepperInterface
        ePlaytechNeon
        ePlaytechNeonInterface
        ePosLink
        ePOSLink_AcrelecKiosk
        ePosLinkLiveSupport
        ePosLinkV2
        ePosUpdate
        ePROXY
        eProxyInterface
        eResLink
        eRetailForce
        eRezlink
        eScotlandDG
        eSemiAtmKioskPostPayTopUpType
        eSemiAtmKioskType
        eSMSInterface
        eSodaVoucher
        eSteltronic
        eSteltronicKiosk
        eStockLink
        eStockNet
        eTAB_Payments
        eTAB_PaymentsV2
        eTableReservation
        eTechnicolour_Telecom
        eThankQ
        eThankQInterface
        eTimeAttendance
        eTimeAttendanceInterface
        eTimeServer
        eToggle
        eToggleInterface
        eTransactionXML
        eVivaInterface
        eVivaVouchers
        eWebSocketServer
        eXMLSender
        eYOYOInterface
        eZapperWebInterface
        FiveLoyalty
        FLYPay
        GammaV2
        GenericKioskInterface = eGenericKiosk
        givex = 101
        GuestVoucher
        Huggg
        HuuuggSolutions
        i5Loyalty
        iAtreemo
        iComoVoucher
        iCoupon
        iCouponScheme
        iEagleEye
        ieRetailForce
        iGuestVoucher
        iiTableRes
        INT_PLAYTECHNEON
        iPlaytechNeon
        iSoda
        ite_Pepper
        KitchenBrains
        LiveStore
        LokeInterface
        LokeService
        Loyalty
        MenuManager
        MEWS
        OrderGenie
        PassBook
        PaydiantQR
        Pepper
        PepperInterface
        PLAYTECH_NEON
        PlaytechNeon
        RestApi
        RippleEffect
        SodaGiftVouchers
        TableCode
        TableCodeInterface
        TableResInterface
        TabPaymentsInterface
        TabPaymentsInterfaceV2
        TimeAttendance
        TimeSync
        Toggle
        YOYO
        YOYOInterface
        Zapper
        ZapperInterface
    End Enum

End Class
