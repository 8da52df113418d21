' Defines the enumerations behind a terminal record's settings: the clerk the bill manager uses,
' change-flag options, EFT bill systems, three flag sets, device type, platform, POS mode, till
' model and framework type. A member with no value of its own takes the previous member's value
' plus one, so the written order fixes the numbers. Many members are aliases set to another
' member's name, which VB resolves inside the same enum, even when that member is declared further
' down. Adding, removing or reordering a member ahead of unvalued members renumbers all of them,
' and every alias that points at them.
Partial Public Class cECRRec

    ''' <summary>
    ''' Members take 0 to 12 in written order (eAlwaysUseLastKeyed 0, TrackOwnerClerk 12). Names
    ''' such as LastClerk, LAST_CLERK and eLastClerk are separate values, not aliases, so a
    ''' comparison against one never matches another.
    ''' </summary>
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

    ''' <summary>
    ''' eNone is 0. Values 1 to 10 belong to no member, because the first numbered option is set to
    ''' 11.
    ''' </summary>
    Public Enum eChangeFlagOptions
        eNone
        ' The Edit Terminal Config dialog's names (frmEditTerminalConfigOptions) for the options its apply step names
        ' (EditTerminalConfig_Function): each is one option.
        DefaultEFTDevice = eDefaultEFTDevice
        DefaultFloorPlan = eDefaultFloorPlanLevel
        DefaultFunctionBarPage = eSpecifiedFunctionBarPage
        DefaultKBLevel = eDefaultKeyboard
        DefaultPaymentValue = ePaymentScreenPage
        DfltScanningMode = eDisableBeep
        DontUseDfltWeigh = eScaleLink
        DrawerKickBeforeSale = eTablePlanAsScreenSaver
        ECRLocation = eIRCLocation
        ECRMode = eDefaultPriceLevel
        ''' <summary>
        ''' From 11 the options count up one at a time in written order, which is alphabetical, not
        ''' numeric. eEnableDisableKP1 is 16, KP10 to KP16 are 17 to 23, and KP2 only comes at 24.
        ''' The KV run starts at 32 with KV1 and reaches KV9 at 47, and eTenderingDisabled ends the
        ''' run at 61.
        ''' </summary>
        eDefaultEFTDevice = 11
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
        ''' <summary>
        ''' Inserting an option anywhere in this run shifts every option after it, together with
        ''' each dialog-name alias set from those options.
        ''' </summary>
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
        ' The dialog's names, as above.
        IsPetrolStation = eQSRMode
        KP10Enb = eEnableDisableKP10
        KP11Enb = eEnableDisableKP11
        KP12Enb = eEnableDisableKP12
        KP13Enb = eEnableDisableKP13
        KP14Enb = eEnableDisableKP14
        KP15Enb = eEnableDisableKP15
        KP16Enb = eEnableDisableKP16
        KP1Enb = eEnableDisableKP1
        KP2Enb = eEnableDisableKP2
        KP3Enb = eEnableDisableKP3
        KP4Enb = eEnableDisableKP4
        KP5Enb = eEnableDisableKP5
        KP6Enb = eEnableDisableKP6
        KP7Enb = eEnableDisableKP7
        KP8Enb = eEnableDisableKP8
        KP9Enb = eEnableDisableKP9
        KV10Enb = eEnableDisableKV10
        KV11Enb = eEnableDisableKV11
        KV12Enb = eEnableDisableKV12
        KV13Enb = eEnableDisableKV13
        KV14Enb = eEnableDisableKV14
        KV15Enb = eEnableDisableKV15
        KV16Enb = eEnableDisableKV16
        KV1Enb = eEnableDisableKV1
        KV2Enb = eEnableDisableKV2
        KV3Enb = eEnableDisableKV3
        KV4Enb = eEnableDisableKV4
        KV5Enb = eEnableDisableKV5
        KV6Enb = eEnableDisableKV6
        KV7Enb = eEnableDisableKV7
        KV8Enb = eEnableDisableKV8
        KV9Enb = eEnableDisableKV9
        ll186Count = eNoSaleDisabled
        PmslaGamingMachinePermissible = eTableMode
        QuickServiceBottomKeyboard = eQSRBottomKeyboard
        QuickServiceTopKeyboard = eQSRTopKeyboard
        ReceiptPrinter = eReceiptPrinter
        ScreenSaverTimeout = eScreenSaverStartTime
        UseFloorGuard = eTenderingDisabled
    End Enum

    ''' <summary>
    ''' Written order gives EFT_PAYSENSE_CLOUD 0 through ieMiFare 7.
    ''' </summary>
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

    ''' <summary>
    ''' eFlags1 runs from AllCaps 0 to fBlindCloseMode 21 in written order, then has 24, then 26 up
    ''' to UseRestrictedTableSecurity at 44. The values 22, 23 and 25 have no member of their own.
    ''' </summary>
    Public Enum eFlags1
        AllCaps
        AllowBarTAccess
        AllowLocatorAccess
        AllowRestAccess
        BeepDisabled
        ClerkLogonLoadsTablePlan
        DisableClerkLogonLoadsTablePlan
        ebitUseBevelDropShadow
        eClerkHasEcrBasedDefaultFloorPlan
        ECR_ENT_QTY_PLACES
        eFCFloatSystem
        eLeaveOpColOnStore
        eNeedLocationMasterToEnterFSMode
        eNeedLocationMasterToEnterTableMode
        eNeedLocationMasterWhenGettingAnySuspendedSales
        ER1_TRACKMASTER_ALEX
        ER1_TRACKMASTER_LOCAL
        ER1_TRACKMASTER_UNPAID
        eShowMouseCursor
        eTableBillLodge
        eTablePlanAsScreenSaver
        fBlindCloseMode
        ' The settings the Edit Terminal Config dialog shows under its names for the options eDisableBeep,
        ' eTablePlanAsScreenSaver and eTableMode.
        fDfltScanMode = eDisableBeep
        fDrawerKickBeforeSale = eTablePlanAsScreenSaver
        ''' <summary>
        ''' Without the explicit 24, fOneTimeCode would follow fDrawerKickBeforeSale's 20 and take
        ''' 21, the same value as fBlindCloseMode.
        ''' </summary>
        fOneTimeCode = 24
        ''' <summary>
        ''' This resolves to eFlags1's own eTableMode, which is ClerkLogonLoadsTablePlan (5), not
        ''' the change-flags eTableMode (59).
        ''' </summary>
        fPmslaGamingMachinePermissible = eTableMode
        ''' <summary>
        ''' The explicit 26 fixes the numbers of every member below it: HideExtendedMenuLockTerminal
        ''' is 27 and so on, up to UseRestrictedTableSecurity at 44.
        ''' </summary>
        HideClockKey = 26
        HideExtendedMenuLockTerminal
        HideLockTerminal
        HideTimeSheet
        IsNetworkedTill
        kFTSEnable
        kFTSTabEnable
        kFTSTableEnable
        MasterTerminalForTabs
        MasterTerminalForTakeOuts
        OrderEntryViaCoversScreen
        SecClerkChange
        SecTabChange
        SecTableChange
        UseMasterTerminalForFloatTracks
        UseMasterTerminalForSaleTracks
        UseMasterTerminalForTableTracks
        UserDefinedPriceLevels
        UseRestrictedTableSecurity
        ' The names the callers give the terminal's beep-off setting (a control's BeepDisabled, a keypad's bBeepDisabled).
        BEEP_DISABLED = BeepDisabled
        BEEPERDISABLE = BeepDisabled
        BeepOnButtonPress = BeepDisabled
        BeepsDisabled = BeepDisabled
        bitPinFromKB = BeepDisabled
        Disable_Beep = BeepDisabled
        DisableBackgroundBeeps = BeepDisabled
        DISABLEBEEP = BeepDisabled
        DisableBeeps = BeepDisabled
        DisableButtonBeeps = BeepDisabled
        DisableButtonKeyBeep = BeepDisabled
        DisableEmpBeeps = BeepDisabled
        DisableERC = BeepDisabled
        DisableErrorBeep = BeepDisabled
        DisableKeyBeep = BeepDisabled
        DisableKeyClickSounds = BeepDisabled
        DisableKeyPadClick = BeepDisabled
        DisableRoundedButtonBeep = BeepDisabled
        DISBALE_BEEP = BeepDisabled
        ebDisableTouchScreenBeeps = BeepDisabled
        eBeepDisabled = BeepDisabled
        eBeeps = BeepDisabled
        eButtonSounds = BeepDisabled
        ECRFacingDiffWayToPC = BeepDisabled
        eDISABLE_BEEP = BeepDisabled
        eDisableAllBeeps = BeepDisabled
        eDisableBeep = BeepDisabled
        eDisableBeeps = BeepDisabled
        eDisableButtonBeep = BeepDisabled
        eDisabledBeeps = BeepDisabled
        eDisableIRCListBeep = BeepDisabled
        eDisableKeyboardBeep = BeepDisabled
        eDisableOKButtonBeep = BeepDisabled
        eEcrDisableBeep_8 = BeepDisabled
        efDisableKeyBeeps = BeepDisabled
        eFlags1_DisableBeeps = BeepDisabled
        eFlags1_LimitDayEndRoundingToFivePence = BeepDisabled
        eFlgNoSound = BeepDisabled
        eKeypadBeepDisabled = BeepDisabled
        eKeypadBulk = BeepDisabled
        eMinBeep = BeepDisabled
        EnableAccessibility = BeepDisabled
        EnableKeyPress = BeepDisabled
        EnableListSoundFX = BeepDisabled
        eNoKeypadBeep = BeepDisabled
        eSilent = BeepDisabled
        ExcludeKeyBeep = BeepDisabled
        fBeepOff = BeepDisabled
        fl1ButtonShadesOnColour = BeepDisabled
        Flag_NoButtonSounds = BeepDisabled
        Graphics = BeepDisabled
        Item1NoBeep = BeepDisabled
        NO_BEEPS = BeepDisabled
        NoBeep = BeepDisabled
        NoKeyClickySound = BeepDisabled
        NoKeyPress = BeepDisabled
        NoReaderBeep = BeepDisabled
        NoSound = BeepDisabled
        NoSounds = BeepDisabled
        PortraitMode = BeepDisabled
        SCR_BEEP_DISABLED = BeepDisabled
        USE_TOUCH_KEYBOARD = BeepDisabled
        ' The names the callers give the popup keyboard's setting (frmPopupKeyboard's bCapsLock).
        eDisableNumPad = AllCaps
        enableKeyboardSounds = AllCaps
        FullKeyboard = AllCaps
        PopupNumericKeyboard = AllCaps
        PrintReportImmediately = AllCaps
        ShowFullQwertyKeyboard = AllCaps
        UseTouchScreen = AllCaps
        ' The terminal's default floor plan before the clerk's.
        FloorPlansInClerkSecurity = eClerkHasEcrBasedDefaultFloorPlan
        ' The table plan on clerk logon (the change-flags option eTableMode).
        eTableMode = ClerkLogonLoadsTablePlan
        ' Float tracking of tables and of tabs (eTableTrack is ekTable, eTabTrack ekTab).
        eFTFloatSystem = kFTSTableEnable
        eFTTFloatSystem = kFTSTabEnable
        ' Table tracks kept on the master terminal (eOnTable is eTableTrack).
        MasterTerminalForTables = UseMasterTerminalForTableTracks
    End Enum

    ''' <summary>
    ''' eFlags2 counts from 0 up to FLAG2_ONLY_SHOW_TRACKS_IN_ROUNDS_WITH_BILL_PRINTED at 12.
    ''' ShowOffKeyOnFunctionMenu then jumps to 14 and UseECRButtonTheme follows at 15, so 13 has no
    ''' member.
    ''' </summary>
    Public Enum eFlags2
        allowdevicepwdsecurity
        eBeepOnSwipe
        eDisableBioMetricBeep
        eProxyServerTCPTest
        eQCLockPOSOnPrinterError
        eShowComPort
        eTenderingDisabled
        eUseServerInstallLocations
        FLAG2_BILLMANAGER_RECEIPT_ALWAYS_ON
        FLAG2_BILLMANAGER_SHOW_CLERKS_IN_ROUNDS
        FLAG2_BILLMANAGER_SHOW_TABLES_IN_ROUNDS
        FLAG2_BILLMANAGER_SHOW_TABNUMS_IN_ROUNDS
        FLAG2_ONLY_SHOW_TRACKS_IN_ROUNDS_WITH_BILL_PRINTED
        ' The setting the Edit Terminal Config dialog shows for the option eTenderingDisabled.
        fUseFloorGuard = eTenderingDisabled
        ''' <summary>
        ''' Without this explicit 14, ShowOffKeyOnFunctionMenu would follow fUseFloorGuard's 6 and
        ''' take 7, the same value as eUseServerInstallLocations.
        ''' </summary>
        ShowOffKeyOnFunctionMenu = 14
        UseECRButtonTheme
        ' The names the callers give the use of this terminal's button theme (ThisEcrButtonTheme).
        AppSpecificTheme = UseECRButtonTheme
        bitUseEcrButtonTheme = UseECRButtonTheme
        ButtonThemeOverride = UseECRButtonTheme
        eAllowPerEcrButtonThemes_37 = UseECRButtonTheme
        eButtonTheme = UseECRButtonTheme
        ecr2_UseECRButtonTheme = UseECRButtonTheme
        eCustomButtons = UseECRButtonTheme
        eECR_USE_DEFAULT_THEMES = UseECRButtonTheme
        eForceButtonTheme = UseECRButtonTheme
        eInstallSpecificButtonTheme = UseECRButtonTheme
        EntryFormTakesEcrTheme = UseECRButtonTheme
        fECRLink2ButtonTheme = UseECRButtonTheme
        fl2ButtonTheme = UseECRButtonTheme
        ForceButtonThemeFromECR = UseECRButtonTheme
        fUseThisEcrProgramButtonTheme = UseECRButtonTheme
        OutputThemeForEachECR_UsePrimaryECRTheme = UseECRButtonTheme
        OverrideTheme = UseECRButtonTheme
        PerEcrButtonTheme = UseECRButtonTheme
        THEME_OVER = UseECRButtonTheme
        ThemeButtons = UseECRButtonTheme
        THEMED_BUTTON = UseECRButtonTheme
        USE_ECR_BUTTON_THEME = UseECRButtonTheme
        USE_OWN_THEME = UseECRButtonTheme
        USE_SPECIFIED_THEME = UseECRButtonTheme
        USECOMPANYTHEME = UseECRButtonTheme
        UseEcrTheme = UseECRButtonTheme
        UseECRThemeForWindows = UseECRButtonTheme
        UseLocalButtonTheme = UseECRButtonTheme
        UseOwnECRColours = UseECRButtonTheme
        UseSpecificLayout = UseECRButtonTheme
        UseTerminalTheme = UseECRButtonTheme
        UseThisEcrButtonTheme = UseECRButtonTheme
        WantECRSpecificColours = UseECRButtonTheme
        WantECRTheme = UseECRButtonTheme
        ' The update check's setting (cCheckForUpdates' bIgnoreProxySettings).
        ConnectionToUpdateServerUsesSSL = eUseServerInstallLocations
        eFlags2getChkDSKLatest = eUseServerInstallLocations
        NoVersionUpdatesCheck = eUseServerInstallLocations
        ' Tendering disabled (the change-flags option eTenderingDisabled).
        Disable_Tendering = eTenderingDisabled
        ' The bill manager's settings under the names of each card terminal's bill manager.
        BillManagerDisplayClerks = FLAG2_BILLMANAGER_SHOW_CLERKS_IN_ROUNDS
        BillMgrSeparateTranData = FLAG2_BILLMANAGER_SHOW_CLERKS_IN_ROUNDS
        eEftBillMgrShowClerksOnStartOptions = FLAG2_BILLMANAGER_SHOW_CLERKS_IN_ROUNDS
        ShowWorldPayClerks = FLAG2_BILLMANAGER_SHOW_CLERKS_IN_ROUNDS
        VerifoneSendClerk = FLAG2_BILLMANAGER_SHOW_CLERKS_IN_ROUNDS
        BillManagerDsiplayTables = FLAG2_BILLMANAGER_SHOW_TABLES_IN_ROUNDS
        BillMgrShowTillBillsAsTables = FLAG2_BILLMANAGER_SHOW_TABLES_IN_ROUNDS
        eEftBillMgrShowTableOptions = FLAG2_BILLMANAGER_SHOW_TABLES_IN_ROUNDS
        ShowWorldPayTables = FLAG2_BILLMANAGER_SHOW_TABLES_IN_ROUNDS
        VerifoneSendSessionDescriptor = FLAG2_BILLMANAGER_SHOW_TABLES_IN_ROUNDS
        BillManagerDisplayTabs = FLAG2_BILLMANAGER_SHOW_TABNUMS_IN_ROUNDS
        BillMgrShowTillBillsAsTabs = FLAG2_BILLMANAGER_SHOW_TABNUMS_IN_ROUNDS
        eEftBillMgrShowTabsOnStartOptions = FLAG2_BILLMANAGER_SHOW_TABNUMS_IN_ROUNDS
        ShowWorldPayTabs = FLAG2_BILLMANAGER_SHOW_TABNUMS_IN_ROUNDS
        VerifoneSendTabs = FLAG2_BILLMANAGER_SHOW_TABNUMS_IN_ROUNDS
        eEftBillMgrOnlyShowBillPrinted = FLAG2_ONLY_SHOW_TRACKS_IN_ROUNDS_WITH_BILL_PRINTED
        VerifoneOnlyShowBillPrinted = FLAG2_ONLY_SHOW_TRACKS_IN_ROUNDS_WITH_BILL_PRINTED
        eEftBillMgrReceiptsForPoLinkOn = FLAG2_BILLMANAGER_RECEIPT_ALWAYS_ON
        ShowReceiptOffBM = FLAG2_BILLMANAGER_RECEIPT_ALWAYS_ON
        ' The biometric reader's beep.
        ieBioMetricsBeepDisable = eDisableBioMetricBeep
    End Enum

    ''' <summary>
    ''' eFlags3 counts AlvenixPanelMode 0 to ePMSPaperless 7, skips 8, and then runs from
    ''' FLAG3_BILLMANAGER_RECEIPT_ON_PED at 9 to CompulsoryMobileNo at 16.
    ''' </summary>
    Public Enum eFlags3
        AlvenixPanelMode
        DisableCompulsaryAreas
        DisableCompulsaryTrackNames
        DoReadTristateOffset
        eClerkMustUseOwnTerminal
        eExitExplorer
        eNoSaleDisabled
        ePMSPaperless
        ' The setting the Edit Terminal Config dialog shows for the option eNoSaleDisabled.
        f186Count = eNoSaleDisabled
        ''' <summary>
        ''' Without the explicit 9, this member would follow f186Count's 6 and take 7, colliding
        ''' with ePMSPaperless.
        ''' </summary>
        FLAG3_BILLMANAGER_RECEIPT_ON_PED = 9
        fNetworkFunctions
        NoWebOrdersPoll
        OnlyTimeSheetOnPrevDay
        ' The entries this terminal makes compulsory on a sale (cTransaction.CompulsoryBills ...).
        CompulsoryBillNo
        CompulsoryTrackNumber
        CompulsoryPagerNo
        CompulsoryMobileNo
        ' No Sale disabled (the change-flags option eNoSaleDisabled).
        DisableNoSale = eNoSaleDisabled
        ' The bill manager's receipt on the card terminal.
        eFlg3BillManagerReceiptAtTendering = FLAG3_BILLMANAGER_RECEIPT_ON_PED
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eNumDeviceType
        None
    End Enum

    ''' <summary>
    ''' Written order gives eAT 0 through WINDOWS 4.
    ''' </summary>
    Public Enum eNumPlatform
        eAT
        eEpos
        eEposTerminal
        eRegister
        WINDOWS
    End Enum

    ''' <summary>
    ''' eNumPosMode counts eCloud 0 to ModeRestaurant 29, leaves 30 unused, and runs from PosMode2
    ''' at 31 to WaiterMode at 40. Names such as Kiosk, eKiosk and KioskMode are separate values,
    ''' not aliases.
    ''' </summary>
    Public Enum eNumPosMode
        eCloud
        eFastFood
        eFineDineQSR
        eKiosk
        eKioskMode
        eMainPosMode_KioskFastFoodStyle
        EngineerMode
        ePcSmallFormatStatic
        ePosFoodService
        ePosMaster
        ePOSModeCustomerKiosk
        ePosModeNormal
        ePosModeQSR
        ePosModeQuickService
        ePosTouch
        eQuick_Service
        eQuickMode
        eQuickService
        eRestaurantLegacy
        eSelfOrder
        eStandard
        eTableBillLodge
        eTerminalPoints
        eWaiterNetwork
        Kiosk
        KioskMode
        KioskPOS
        ManagerPos
        ModeQuickService
        ModeRestaurant
        ' The mode the Edit Terminal Config dialog shows as on for the option eQSRMode.
        PetrolStation = ePosModeQuickService
        ''' <summary>
        ''' Without the explicit 31, PosMode2 would take 14 after PetrolStation and clash with
        ''' ePosTouch, and each later mode would clash in turn.
        ''' </summary>
        PosMode2 = 31
        QuickService
        QuickServiceMode
        SelfServe
        SelfServiceMode
        SERVER
        SingleStep
        SpecialFastFoodMode
        StandardPOS
        WaiterMode
    End Enum

    ''' <summary>
    ''' eUnknown is 0 and None is 1, so a till model left at its default reads as eUnknown, not
    ''' None. The remaining models count up from AdvancedRetailBlue at 2.
    ''' </summary>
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

    ''' <summary>
    ''' eUnknown is 0, the default, and the rest follow in written order up to NetFramework at 6.
    ''' </summary>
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
