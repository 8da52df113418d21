''' <summary>
''' Holds, as nested classes, the option enums of each external interface, plus eInterfaceType,
''' which numbers the interfaces themselves. Every nested class inherits the empty cBaseInterfaceRec
''' and has no fields or methods, so all behaviour lives in the code that reads these values. Flags
''' enums give each option its own bit, combined with Or and tested with And. The other enums count
''' up from 0 by position, so an unassigned value depends on where its member sits. Several enum
''' names repeat across classes, so each must be qualified by its class.
''' </summary>
Public Class cInterfaces

    Public Class c5LoyaltyInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' No Flags attribute: members take 0 to 4 by position, from CanSearchForCustomer at 0
        ''' through UseLoyalty at 4.
        ''' </summary>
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

        ''' <summary>
        ''' StockNetNumber is 0, so it is also what an unset field of this type holds. This is a
        ''' separate type from cGenericKioskInterface.eOrderSequence.
        ''' </summary>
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

        ''' <summary>
        ''' Each option is its own bit: eSendEMenu Or UseDiscountCodes gives 10, and (value And
        ''' UseReservations) &lt;&gt; 0 tests the 16 bit.
        ''' </summary>
        <Flags> Public Enum eNumFlags
            eSend_SplitCheck_DM = 1
            eSendEMenu = 2
            eSendRemovedLines = 4
            UseDiscountCodes = 8
            UseReservations = 16
        End Enum

    End Class

    ''' <summary>
    ''' Has no members; every other nested class here inherits it, so one variable or list of this
    ''' type can hold an instance of any interface class.
    ''' </summary>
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

        ''' <summary>
        ''' eTLS (1) and msgFlg_SSL (2) are separate bits, so a value of 3 has both set; the enum
        ''' itself does not keep them exclusive.
        ''' </summary>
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

        ''' <summary>
        ''' eSameAsLive is 0, eSequencial 1 and Sequence_BillNo 2, so an unset value reads as
        ''' eSameAsLive.
        ''' </summary>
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

        ''' <summary>
        ''' eNot_Defined is 3, not 0, so a field that was never assigned reads as eDynDNS.
        ''' </summary>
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
            ''' <summary>
            ''' Alias of eSubTotal: both are 5 (AddItem being 0), so they compare equal and 5 may
            ''' convert back to either name.
            ''' </summary>
            SubTotal = eSubTotal
        End Enum

        ''' <summary>
        ''' Eight bits from 1 to 128. Enable Or ForceCheckin is 144, which the Flags attribute makes
        ''' ToString show as both names joined by a comma.
        ''' </summary>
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

        ''' <summary>
        ''' Fifteen bits, 1 to 16384, so any combination is at most 32767. eEnableProxy Or
        ''' eBypassLocal is 20, and DisableProxy and eEnableProxy can both be set at once.
        ''' </summary>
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

        ''' <summary>
        ''' Live is 0, so an unset value selects Live rather than Playpen (1) or QA (2).
        ''' </summary>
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

        ''' <summary>
        ''' cAtreeMoInterface, cEagleEyeInterface, cTabPaymentsInterface and
        ''' cTransactionXMLInterface also declare an eNumFlags in which 1 means another option, so
        ''' qualify this one by its class.
        ''' </summary>
        <Flags> Public Enum eNumFlags
            eEnableWebSocket = 1
        End Enum

        ''' <summary>
        ''' Not Flags: values run from EposManager at 0 through StockNetApi at 5, so a value names
        ''' one URL kind, not a set.
        ''' </summary>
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
            ''' <summary>
            ''' Success is 0, so a state that was never assigned compares equal to Success.
            ''' </summary>
            Success
        End Enum

        ''' <summary>
        ''' eNone and None are both 0 and enumAtreemo is 2, leaving 1 unnamed.
        ''' </summary>
        Public Enum enumLoyaltySystem
            eNone
            None = eNone
            enumAtreemo = 2
        End Enum

        ''' <summary>
        ''' Inserting a member shifts every unassigned member after it. eNone (0), eNoInterface
        ''' (13), NoInterface (36) and tblNone (42) are distinct values, so a test for one matches
        ''' none of the others.
        ''' </summary>
        Public Enum enumReservationInterface
            eNone
            alchemy
            DESIGNMYNIGHT
            ''' <summary>
            ''' dmn and eDesignMyNight alias DESIGNMYNIGHT, so all three are 2.
            ''' </summary>
            dmn = DESIGNMYNIGHT
            eDesignMyNight = DESIGNMYNIGHT
            ''' <summary>
            ''' Set to 5, skipping 3 and 4, so eEpos is 6.
            ''' </summary>
            eDMNRes = 5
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

        ''' <summary>
        ''' Five bits, 1 to 16; eLoadPreOrder Or UseMinCovers is 17.
        ''' </summary>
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

        ''' <summary>
        ''' eNone and None are 0 and eAPI is 2; the rest count on from there to SydeBex at 8.
        ''' </summary>
        Public Enum enumTimeAttendanceSystem
            eNone
            None = eNone
            eAPI = 2
            eExternalApplication
            ePeoplesHR
            ePosLink
            eQuinyxTa
            eWebserver
            SydeBex
        End Enum

        ''' <summary>
        ''' Four bits, 1 to 8; ePaperlessClocking Or ePromptForBillPrint is 12.
        ''' </summary>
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

        ''' <summary>
        ''' Values are positions 0 to 6, not percentages: eAt15Percent is 3, so a rate cannot be
        ''' read from the number.
        ''' </summary>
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

    ''' <summary>
    ''' An unassigned member takes the previous member's value plus 1, so eAdyen is 11 after
    ''' eAcrelecKiosk = 10. Many names share a value, so converting a number back to a name may give
    ''' any alias, and Select Case runs only the first branch matching that value.
    ''' </summary>
    Public Enum eInterfaceType
        AcrelecKioskInterface = 10
        Atreemo = 13
        c5LoyaltyInterface = 7
        CageUp = 3
        ciCoupon_Rest_API = 40
        ciLogicGroupInterface = 5
        DrinksExchange = 21
        e5Loyalty = 7
        ''' <summary>
        ''' c5LoyaltyInterface, e5Loyalty and every member set to e5Loyalty, such as FiveLoyalty and
        ''' Loyalty, are 7.
        ''' </summary>
        e5LoyaltyEngine = e5Loyalty
        e5LoyaltyInterface = e5Loyalty
        eAcrelecKiosk = 10
        eAdyen
        EagleEye = 22
        eAtreemo = 13
        eAtreemoInterface = eAtreemo
        eColloCard = 15
        ''' <summary>
        ''' Refers to eComo, which is set to 17 on the next line, so eCommerceOneCards,
        ''' eComoInterface, eInterfaceCOMO and iComoVoucher are all 17.
        ''' </summary>
        eCommerceOneCards = eComo
        eComo = 17
        eComoInterface = eComo
        eDMNBookingBooking = 81
        eDrinksExchane = 21
        eDrinksExchange = 21
        ''' <summary>
        ''' Counts on from eDrinksExchange = 21 to 22, the same value as EagleEye;
        ''' eEagleEyeGiftCards is then 23.
        ''' </summary>
        eEagleEye
        eEagleEyeGiftCards
        eEagleEyeInterface = eEagleEye
        eElviDor = 25
        eEpos
        eFishBowl
        eGaltatiaCubcardInterface
        eGammaRewards
        eGenericKiosk
        eGenericKioskType = eGenericKiosk
        eGivex = 32
        eGiveXEx = eGivex
        eGreeceFIIB = 34
        eGuestPay
        eGuestVoucher
        eIBWebServer
        eICMEmail = 49
        ''' <summary>
        ''' eSMSInterface also reaches 73 by counting on from eScotlandDG = 70, so the two names are
        ''' one value.
        ''' </summary>
        eIConnectSMS = 73
        eiCouponInterface = 40
        eInterfaceCOMO = eComo
        eistimeserver = 87
        eit_EagleEye = eEagleEye
        eKitchenBrains = 44
        eLiveStoreInterface
        eLoke
        eLoyalty5 = e5Loyalty
        emailInterface = 49
        eMailOption = 49
        eNoIPInterface
        enumPepper = 56
        ePassBook = 52
        ''' <summary>
        ''' ePaymentSenseApi, ePaymentSenseCloud and ePaySenseCloud are all 54.
        ''' </summary>
        ePaymentSenseApi = 54
        ePaymentSenseCloud = 54
        ePaySenseCloud = ePaymentSenseCloud
        ePepper = 56
        ePepperInterface = ePepper
        ePlaytechNeon = 58
        ePlaytechNeonInterface = ePlaytechNeon
        ePosLink = 60
        ePOSLink_AcrelecKiosk = eAcrelecKiosk
        ePosLinkLiveSupport = 62
        ePosLinkV2
        ePosUpdate
        ePROXY = 66
        eProxyInterface = 66
        eResLink
        eRetailForce
        ''' <summary>
        ''' eDMNBookingBooking, eRezlink, eTableReservation, iiTableRes and TableResInterface are
        ''' all 81.
        ''' </summary>
        eRezlink = 81
        eScotlandDG = 70
        eSemiAtmKioskPostPayTopUpType
        eSemiAtmKioskType
        eSMSInterface
        eSodaVoucher
        eSteltronic
        eSteltronicKiosk = eSteltronic
        eStockLink = 77
        eStockNet = eStockLink
        ''' <summary>
        ''' TabPaymentsInterface and TabPaymentsInterfaceV2 resolve to these same values, 138 and
        ''' 139.
        ''' </summary>
        eTAB_Payments = 138
        eTAB_PaymentsV2 = 139
        eTableReservation = 81
        ''' <summary>
        ''' Counts on to 82 and eThankQ to 83; eTimeAttendance is then set to 85, leaving 84
        ''' unnamed.
        ''' </summary>
        eTechnicolour_Telecom
        eThankQ
        eThankQInterface = eThankQ
        eTimeAttendance = 85
        eTimeAttendanceInterface = eTimeAttendance
        eTimeServer = 87
        eToggle
        eToggleInterface = eToggle
        eTransactionXML = 90
        ''' <summary>
        ''' Counts on from eTransactionXML = 90 to 91, a value shared by eVivaVouchers.
        ''' </summary>
        eVivaInterface
        eVivaVouchers = eVivaInterface
        eWebSocketServer = 93
        eXMLSender = eTransactionXML
        eYOYOInterface = 95
        ''' <summary>
        ''' Takes 96 after eYOYOInterface = 95; Zapper and ZapperInterface alias it.
        ''' </summary>
        eZapperWebInterface
        FiveLoyalty = e5Loyalty
        FLYPay = 98
        GammaV2 = eGammaRewards
        GenericKioskInterface = eGenericKiosk
        givex = eGivex
        GuestVoucher = eGuestVoucher
        Huggg = 103
        HuuuggSolutions = Huggg
        i5Loyalty = e5Loyalty
        iAtreemo = eAtreemo
        iComoVoucher = eComo
        iCoupon = eiCouponInterface
        iCouponScheme = eiCouponInterface
        iEagleEye = eEagleEye
        ieRetailForce = eRetailForce
        iGuestVoucher = eGuestVoucher
        iiTableRes = eTableReservation
        INT_PLAYTECHNEON = ePlaytechNeon
        iPlaytechNeon = ePlaytechNeon
        iSoda = eSodaVoucher
        ite_Pepper = ePepper
        KitchenBrains = eKitchenBrains
        LiveStore = eLiveStoreInterface
        LokeInterface = eLoke
        LokeService = eLoke
        Loyalty = e5Loyalty
        ''' <summary>
        ''' MEWS and OrderGenie count on to 124 and 125.
        ''' </summary>
        MenuManager = 123
        MEWS
        OrderGenie
        PassBook = ePassBook
        PaydiantQR = 127
        Pepper = ePepper
        PepperInterface = ePepper
        PLAYTECH_NEON = ePlaytechNeon
        PlaytechNeon = ePlaytechNeon
        RestApi = eStockLink
        RippleEffect = 133
        SodaGiftVouchers = eSodaVoucher
        TableCode = 135
        TableCodeInterface = TableCode
        TableResInterface = eTableReservation
        TabPaymentsInterface = 138
        TabPaymentsInterfaceV2
        TimeAttendance = eTimeAttendance
        TimeSync = eTimeServer
        Toggle = eToggle
        YOYO = eYOYOInterface
        YOYOInterface = eYOYOInterface
        Zapper = eZapperWebInterface
        ZapperInterface = eZapperWebInterface
    End Enum

End Class
