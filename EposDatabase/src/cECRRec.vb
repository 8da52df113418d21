Public Class cECRRec

    Public Enum eBillMgrClerkType
        eAlwaysUseLastKeyed
        eLastClerk
        eMarker
        eOpener
        eOrderOwner
        eTrackOwner
        LAST_CLERK
        LastActiveClerk
        LastClerk
        Owner
        TRACK_OWNER
        TrackOwner
        TrackOwnerClerk
    End Enum

    Public Enum eChangeFlagOptions
        eNone
        DefaultEFTDevice
        DefaultFloorPlan
        DefaultFunctionBarPage
        DefaultKBLevel
        DefaultPaymentValue
        DfltScanningMode
        DontUseDfltWeigh
        DrawerKickBeforeSale
        ECRLocation
        ECRMode
        eDefaultEFTDevice
        eDefaultFloorPlanLevel
        eDefaultKeyboard
        eDefaultPriceLevel
        eDisableBeep
        eEnableDisableKP1
        eEnableDisableKP10
        eEnableDisableKP11
        eEnableDisableKP12
        eEnableDisableKP13
        eEnableDisableKP14
        eEnableDisableKP15
        eEnableDisableKP16
        eEnableDisableKP2
        eEnableDisableKP3
        eEnableDisableKP4
        eEnableDisableKP5
        eEnableDisableKP6
        eEnableDisableKP7
        eEnableDisableKP8
        eEnableDisableKP9
        eEnableDisableKV1
        eEnableDisableKV10
        eEnableDisableKV11
        eEnableDisableKV12
        eEnableDisableKV13
        eEnableDisableKV14
        eEnableDisableKV15
        eEnableDisableKV16
        eEnableDisableKV2
        eEnableDisableKV3
        eEnableDisableKV4
        eEnableDisableKV5
        eEnableDisableKV6
        eEnableDisableKV7
        eEnableDisableKV8
        eEnableDisableKV9
        eExitExplorer
        eIRCLocation
        eNoSaleDisabled
        ePaymentScreenPage
        eQSRBottomKeyboard
        eQSRMode
        eQSRTopKeyboard
        eReceiptPrinter
        eScaleLink
        eScreenSaverStartTime
        eSpecifiedFunctionBarPage
        eTableMode
        eTablePlanAsScreenSaver
        eTenderingDisabled
        IsPetrolStation
        KP10Enb
        KP11Enb
        KP12Enb
        KP13Enb
        KP14Enb
        KP15Enb
        KP16Enb
        KP1Enb
        KP2Enb
        KP3Enb
        KP4Enb
        KP5Enb
        KP6Enb
        KP7Enb
        KP8Enb
        KP9Enb
        KV10Enb
        KV11Enb
        KV12Enb
        KV13Enb
        KV14Enb
        KV15Enb
        KV16Enb
        KV1Enb
        KV2Enb
        KV3Enb
        KV4Enb
        KV5Enb
        KV6Enb
        KV7Enb
        KV8Enb
        KV9Enb
        ll186Count
        PmslaGamingMachinePermissible
        QuickServiceBottomKeyboard
        QuickServiceTopKeyboard
        ReceiptPrinter
        ScreenSaverTimeout
        UseFloorGuard
    End Enum

    Public Enum eEFTBillSystem
        EFT_PAYSENSE_CLOUD
        EFT_PAYSENSE_ILINK
        EFT_PAYSENSE_INGENICO
        EFT_PAYSENSE_SAGEPAY
        EFT_PAYSENSE_WORLDPAY
        EFT_VERIFONE_ENGAGE
        EFT_VERIFONE_VX805
        ieMiFare
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eNumDeviceType
        None
    End Enum

    Public Enum eNumPlatform
        eAT
        eEpos
        eEposTerminal
        eRegister
        WINDOWS
    End Enum

    Public Enum eTillModels
        eUnknown
        None
        AdvancedRetailBlue
        Aurora
        AuroraS
        AurorasScanners
        AurorasScannersV2
        AurorasScannersV3
        Citizen429
        CitizenPD40
        DrinkWorksDigit
        EastrontPoYang
        EastrontVenus960
        EastrontVenus960V2
        EastrontVenus960V3
        eRaspberryPi
        eUPX500
        eVivaClassic
        i4430
        IBTAla
        IBTAlaV2
        IBTAlaV3
        IBTAlaV4
        IBTEdge
        IBTEdgeLite
        IBTEdgePlus
        IBTEdgeV2
        IBTEdgeV3
        IBTEdgeV4
        IBTMini
        IBTPos
        IBTQTGS
        IBTSuperIO
        ITLPolar
        ITLTorodd
        ITLUCiTouch
        ITLUCiTouchV2
        ITLZeus
        jFiveDMini
        MagicTouchnSync
        MVCATC2
        NCR_AnyTill
        NCR_eFusion
        NCR_iGo
        NCR_Indukey
        NCRAllScreens
        NCRCommanderPlus
        NCRRealPOS30
        NCRRealPOS40
        NCRRealPOS45
        NP3000
        OliveBug
        OposDrawer
        PCPosDragon
        PoYang2000
        PrinterDrawer
        Remote_Till
        SerialDrawer
        Simco
        SynCash
        Telnet
        TokyIntegra
        UsbDrawer
    End Enum

    Public Enum SoftwareFrameWorkTypes
        eUnknown
        Core
        eNet2_0
        eNet8_0_Core
        eWindows
        NetCore
        NetFramework
    End Enum

End Class
