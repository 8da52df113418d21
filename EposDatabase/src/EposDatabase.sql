-- The till's database: one CREATE TABLE block a table, one column a line, each line ending with a
-- comma (cRecordset drops the comma before ");"). Tables in name order, columns in name order after
-- an ID key. A database file that is missing is created from this file when it is first opened.

CREATE TABLE AdjustMentGroups (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AdjustMentNo INTEGER,
    Description TEXT,
    DontAddCondiments BIT,
    ModifierNo INTEGER,
);

CREATE TABLE AdjustMentGroupsDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AdjustMentNo INTEGER,
    IsExclusion BIT,
    LineNum INTEGER,
    LinkOffset INTEGER,
    LinkType INTEGER,
    ModifierNo INTEGER,
);

CREATE TABLE Adjustments (
    AdjustmentNo INTEGER,
    ApplysToTrack INTEGER,
    AutoApplyMethod INTEGER,
    Description TEXT,
    Disabled BIT,
    DiscountUsing INTEGER,
    EndDate DATETIME,
    Flags1 INTEGER,
    Flags3 INTEGER,
    LinkedAdjustment INTEGER,
    LoyaltyScheme INTEGER,
    MaxAdjustmentQty INTEGER,
    MaxCovers INTEGER,
    MaxSubTotal DOUBLE,
    MinCovers INTEGER,
    MinSubTotal DOUBLE,
    PrintFlag INTEGER,
    Priority INTEGER,
    ReasonCode INTEGER,
    ReceiptDescription TEXT,
    RewardMaxValue DOUBLE,
    RewardMethod INTEGER,
    RewardMinValue DOUBLE,
    RewardValue DOUBLE,
    RoomChargeCode INTEGER,
    RoundMethod INTEGER,
    StartDate DATETIME,
    UseDates BIT,
    ValidationCode TEXT,
);

CREATE TABLE AdjustmentWatches (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AdjustMentGroupNo INTEGER,
    AdjustMentNo INTEGER,
    ChargeExtraOver DOUBLE,
    Description TEXT,
    LineNum INTEGER,
    RequireMentMaxValue DOUBLE,
    RequireMentMethod INTEGER,
    RequireMentMinValue DOUBLE,
    RequireMentValue DOUBLE,
    RewardMaxValue DOUBLE,
    RewardMethod INTEGER,
    RewardMinValue DOUBLE,
    RewardValue DOUBLE,
);

CREATE TABLE Allergens (
    Description TEXT,
    IconURL TEXT,
    LinkedAllergen INTEGER,
    Offset INTEGER,
    Shortname TEXT,
    ThumbURL TEXT,
    Tooltip TEXT,
);

CREATE TABLE Barcodes (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BarCode TEXT,
    Location TEXT,
    PLU INTEGER,
    PLUNo INTEGER,
);

CREATE TABLE BatchReportsDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CustomOperator INTEGER,
    CustomTotalizer INTEGER,
    HideQty BIT,
    HideSection BIT,
    MultiSelectOffset1 BIT,
    MultiSelectOffset2 BIT,
    MultiSelectOffset3 BIT,
    ReportDesc TEXT,
    ReportNo INTEGER,
    ReportOffset INTEGER,
    ReportSeq INTEGER,
    ReportSubOffset INTEGER,
    ReportSubOffset2 INTEGER,
    ReportType INTEGER,
    ShowPercent BIT,
    ShowTotal BIT,
);

CREATE TABLE BatchReportsHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CashDec BIT,
    CashDrawer INTEGER,
    CheckForOpenDeposits BIT,
    CheckForOpenTracks BIT,
    CheckForUnallocatedTables BIT,
    Consolidate BIT,
    Description TEXT,
    DontAllowIfOpenTracks BIT,
    DontAllowIfOpenWastageEntrys BIT,
    EMailReportTo TEXT,
    LevelNo INTEGER,
    NoTerminalSelection BIT,
    PrintReportCopies INTEGER,
    ReportNo INTEGER,
    SelectLocation INTEGER,
    SendToStockNet BIT,
    ShowDateOnHeader BIT,
    ViewType INTEGER,
    ZClearLevel BIT,
    ZResetAllReports BIT,
);

CREATE TABLE BioConsent (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ClerkID INTEGER,
    ConsentDate DATETIME,
    LastReadDate DATETIME,
);

CREATE TABLE CashOffTables (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BillNo INTEGER,
    Covers INTEGER,
    Ecr INTEGER,
    FinalClerkID INTEGER,
    ItemCount INTEGER,
    OpenedClerkID INTEGER,
    TableNo INTEGER,
    TimeOff DATETIME,
    TimeOn DATETIME,
    TotalMinutes INTEGER,
    TotalSale DOUBLE,
    TrackDesc TEXT,
    TransGUID TEXT,
);

CREATE TABLE CIDTypes (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CIDNo INTEGER,
    CurrencySymbol TEXT,
    Description TEXT,
);

CREATE TABLE ClerkMessages (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ClerkNo INTEGER,
    FileName TEXT,
    FromStockNet BIT,
    FromUser TEXT,
    HasRead BIT,
    Received DATETIME,
    Subject TEXT,
);

CREATE TABLE Clerks (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CashDrawer INTEGER,
    ClerkDisabled BIT,
    ClerkDoesNotOpenDrawer BIT,
    ClerkID INTEGER,
    ClockOnDisabled BIT,
    DallasCode TEXT,
    Description TEXT,
    JobRate01 DOUBLE,
    JobRate02 DOUBLE,
    JobRate03 DOUBLE,
    JobRate04 DOUBLE,
    JobRate05 DOUBLE,
    JobRate06 DOUBLE,
    JobRate07 DOUBLE,
    JournalOnRight BIT,
    NoClerkOnDisplay BIT,
    OnlyAllowedOnEcr INTEGER,
    OnlyAllowedOnPosLocation INTEGER,
    PaymentOnlyOnECR INTEGER,
    SecurityLevel INTEGER,
    SecurityLevelHandHeld INTEGER,
    SignOnCode INTEGER,
    SwipeCardCode TEXT,
    TAJobCodes TEXT,
    TrainingClerk BIT,
);

CREATE TABLE ClerkSecurity (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    Flags1 INTEGER,
    Flags2 INTEGER,
    Flags3 INTEGER,
    Flags4 INTEGER,
    FloorPlan INTEGER,
    KeyboardLevel INTEGER,
    PriceLevel INTEGER,
    SecurityLevel INTEGER,
);

CREATE TABLE CondimentOptionsDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BtnImagePos INTEGER,
    ButtonNo INTEGER,
    Factor INTEGER,
    FactorPrice DOUBLE,
    Flags1 INTEGER,
    FontBold BIT,
    FontFamily TEXT,
    FontSize INTEGER,
    GroupGUID TEXT,
    ImageFileName TEXT,
    IsDefault BIT,
    KeyColour INTEGER,
    KeyOffset INTEGER,
    KeysRight INTEGER,
    KeyText TEXT,
    Modifier INTEGER,
    Offset INTEGER,
    RowNo INTEGER,
    SectionNo INTEGER,
    TextColour INTEGER,
);

CREATE TABLE CondimentOptionsHeader (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    Offset INTEGER,
);

CREATE TABLE CondimentOptionsSections (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BackColour INTEGER,
    BtnImagePos INTEGER,
    Description TEXT,
    Flags1 INTEGER,
    FontBold BIT,
    FontFamily TEXT,
    FontSize INTEGER,
    FreeItems INTEGER,
    ImageFileName TEXT,
    Offset INTEGER,
    SectionNo INTEGER,
    TextColour INTEGER,
);

CREATE TABLE Control (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    NextNo INTEGER,
    SeqType TEXT,
);

CREATE TABLE CustomCashDec (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CustomCashNo INTEGER,
    Description TEXT,
    EnterByValue BIT,
    Factor TEXT,
    MediaNo INTEGER,
);

CREATE TABLE DateRestrictions (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Enabled BIT,
    FromDate DATETIME,
    Offset INTEGER,
    RestrictType INTEGER,
    ToDate DATETIME,
);

CREATE TABLE DeliveryLocationMappings (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Code TEXT,
    DeliveryLocation TEXT,
    MappingOffset INTEGER,
    MappingType INTEGER,
    Offset INTEGER,
);

CREATE TABLE DietaryRequirements (
    AppliesToAll BIT,
    Description TEXT,
    ImageFileName TEXT,
    InUse BIT,
    Offset INTEGER,
);

CREATE TABLE DietarySuitability (
    Description TEXT,
    IconURL TEXT,
    Offset INTEGER,
    Shortname TEXT,
    ThumbURL TEXT,
    Tooltip TEXT,
);

CREATE TABLE DRSValues (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    Offset INTEGER,
    Rate DOUBLE,
);

CREATE TABLE EFTCardMappings (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Flags1 INTEGER,
    MappingNo INTEGER,
    MediaNo INTEGER,
    MediaString TEXT,
);

CREATE TABLE EFTDevices (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BaudRate INTEGER,
    CommsType INTEGER,
    ComPort INTEGER,
    Description TEXT,
    DeviceLocked BIT,
    DontShowInDeviceSelection BIT,
    EftMode INTEGER,
    EFTNo INTEGER,
    EFTPrinting INTEGER,
    EFTSystem INTEGER,
    Flags1 INTEGER,
    IntegrationVersion INTEGER,
    IPAddress TEXT,
    LastLoggedInPass TEXT,
    LastLoggedInUser TEXT,
    LogoffType INTEGER,
    MgrPin TEXT,
    PaySenseTerminal INTEGER,
    PortNo INTEGER,
    PrinterPickupFolder TEXT,
    RegisterAccountOnFile INTEGER,
    TerminalID TEXT,
    UserID TEXT,
    UserPin TEXT,
    WorldPayInstanceNo INTEGER,
    WorldPayType INTEGER,
);

CREATE TABLE EFTTransactionsComplete (
    HeaderID INTEGER,
);

CREATE TABLE EFTTransactionsDet (
    HeaderID INTEGER,
);

CREATE TABLE EFTTransactionsHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Complete BIT,
    DateTimeSent DATETIME,
    Deleted BIT,
    EFTReference TEXT,
);

CREATE TABLE ExternalAppConfig (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AppType INTEGER,
    EnabledKps INTEGER,
    EnabledKvs INTEGER,
);

CREATE TABLE ExternalDevices (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BaudRate INTEGER,
    CardTagAsHex BIT,
    CDPort INTEGER,
    CommsMode INTEGER,
    ComPort INTEGER,
    DataBits INTEGER,
    DeviceType INTEGER,
    DtrEnable BIT,
    IPAddress TEXT,
    IPPort INTEGER,
    OPOSPort TEXT,
    Parity INTEGER,
    RTSEnable BIT,
    StopBits INTEGER,
    StringData1 TEXT,
    USBPort INTEGER,
);

CREATE TABLE FiscalisationClientID (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ClientId TEXT,
    EcrNo INTEGER,
    IdType INTEGER,
    Location TEXT,
    SearchText TEXT,
    TssInit BIT,
);

CREATE TABLE FiscalisationErrors (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ClientId TEXT,
    DocNo TEXT,
    DocRevision INTEGER,
    DocStartTime INTEGER,
    DocType INTEGER,
    ErrorMessage TEXT,
    FileName TEXT,
);

CREATE TABLE FiscalisationVatId (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Rate DOUBLE,
    VatId INTEGER,
);

CREATE TABLE FunctionBarDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BtnImagePos INTEGER,
    ButtonGroupNo INTEGER,
    FontBold INTEGER,
    FontFamily TEXT,
    FontSize DOUBLE,
    ImageFileName TEXT,
    KeyboardNo INTEGER,
    KeyCol INTEGER,
    KeyColour INTEGER,
    KeyOffset INTEGER,
    KeyRow INTEGER,
    KeysDown INTEGER,
    KeysRight INTEGER,
    KeyText TEXT,
    KeyType INTEGER,
    Modifier INTEGER,
    PageNo INTEGER,
    PromptGroup INTEGER,
    SecurityEnabled BIT,
    SecurityGroups TEXT,
    TextAlignment INTEGER,
    TextColour INTEGER,
    UseItemDescription BIT,
);

CREATE TABLE Functions (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    DoubleValue1 DOUBLE,
    DoubleValue2 DOUBLE,
    DropDownValue1 INTEGER,
    DropDownValue2 INTEGER,
    Flag1 INTEGER,
    FunctionNo INTEGER,
    FunctionType INTEGER,
    StringValue1 TEXT,
    StringValue2 TEXT,
);

CREATE TABLE GlobalFlags (
    FlagName TEXT,
);

CREATE TABLE GlobalSettings (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ColourVal1 INTEGER,
    ColourVal2 INTEGER,
    Combo1 INTEGER,
    Combo10 INTEGER,
    Combo11 INTEGER,
    Combo12 INTEGER,
    Combo13 INTEGER,
    Combo14 INTEGER,
    Combo15 INTEGER,
    Combo2 INTEGER,
    Combo3 INTEGER,
    Combo4 INTEGER,
    Combo5 INTEGER,
    Combo6 INTEGER,
    Combo7 INTEGER,
    Combo8 INTEGER,
    Combo9 INTEGER,
    Flags1 INTEGER,
    SettingsType INTEGER,
    StringVal1 TEXT,
    StringVal10 TEXT,
    StringVal2 TEXT,
    StringVal3 TEXT,
    StringVal4 TEXT,
    StringVal5 TEXT,
    StringVal6 TEXT,
    StringVal7 TEXT,
    StringVal8 TEXT,
    StringVal9 TEXT,
);

CREATE TABLE InStoreOrders (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BillNo INTEGER,
    BusinessDate DATETIME,
    CollectedTime DATETIME,
    CollectionTime DATETIME,
    CookingTimeMins DOUBLE,
    DisplayOrderId TEXT,
    IntegratorId TEXT,
    KPPrintTime DATETIME,
    KPStatus INTEGER,
    OrderId TEXT,
    OrderTime DATETIME,
    OrderType INTEGER,
    StatusCode INTEGER,
    TerminalNo INTEGER,
    TrackGUID TEXT,
    TrackOffset INTEGER,
    TrackType INTEGER,
    Training BIT,
);

CREATE TABLE Interfaces (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ColourVal1 INTEGER,
    ColourVal2 INTEGER,
    Combo1 INTEGER,
    Combo10 INTEGER,
    Combo11 INTEGER,
    Combo12 INTEGER,
    Combo13 INTEGER,
    Combo14 INTEGER,
    Combo15 INTEGER,
    Combo2 INTEGER,
    Combo3 INTEGER,
    Combo4 INTEGER,
    Combo5 INTEGER,
    Combo6 INTEGER,
    Combo7 INTEGER,
    Combo8 INTEGER,
    Combo9 INTEGER,
    Flags1 INTEGER,
    InterfaceType INTEGER,
    StringVal1 TEXT,
    StringVal10 TEXT,
    StringVal2 TEXT,
    StringVal3 TEXT,
    StringVal4 TEXT,
    StringVal5 TEXT,
    StringVal6 TEXT,
    StringVal7 TEXT,
    StringVal8 TEXT,
    StringVal9 TEXT,
);

CREATE TABLE IntervalAreas (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AddBillNumber BIT,
    AreaNo INTEGER,
    Description TEXT,
    JournalDescription TEXT,
    KPFlag INTEGER,
    KPRedirect BIT,
    KVFlag INTEGER,
    KVRedirect BIT,
);

CREATE TABLE IRC (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    DefaultKeyboardLevel INTEGER,
    DefaultPriceLevel INTEGER,
    Description TEXT,
    EcrNo INTEGER,
    EcrOnLine BIT,
    HostName TEXT,
    IpAddress TEXT,
    IsHandHeld BIT,
    IsMaster BIT,
    LastTrackStoredTime DATETIME,
    LicenceNo INTEGER,
    Location INTEGER,
    Platform INTEGER,
    PosLinkVersion TEXT,
    PosMode INTEGER,
    ReceiptPrinter INTEGER,
    SoftwareFrameWork INTEGER,
    VLanNo INTEGER,
);

CREATE TABLE KeyboardDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BtnImagePos INTEGER,
    ButtonGroupNo INTEGER,
    FontBold INTEGER,
    FontFamily TEXT,
    FontSize DOUBLE,
    ImageFileName TEXT,
    KeyboardNo INTEGER,
    KeyCol INTEGER,
    KeyColour INTEGER,
    KeyOffset INTEGER,
    KeyRow INTEGER,
    KeysDown INTEGER,
    KeysRight INTEGER,
    KeyText TEXT,
    KeyType INTEGER,
    Modifier INTEGER,
    PageNo INTEGER,
    PromptGroup INTEGER,
    SecurityEnabled BIT,
    SecurityGroups TEXT,
    TextAlignment INTEGER,
    TextColour INTEGER,
    UseItemDescription BIT,
);

CREATE TABLE KeyboardGroups (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ButtonColour INTEGER,
    ButtonTextColour INTEGER,
    Description TEXT,
    GroupNo INTEGER,
    KeybFontName TEXT,
    KeybFontSize DOUBLE,
    KeybFontStyle INTEGER,
    KeybTheme INTEGER,
);

CREATE TABLE KeyboardHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Backimage TEXT,
    ClearOnMaxItems BIT,
    Description TEXT,
    ExcludeFromMenuExport BIT,
    ImageScale INTEGER,
    KeyboardNo INTEGER,
    KeyboardType INTEGER,
    KioskText TEXT,
    MaxItems INTEGER,
    MinItems INTEGER,
    NextKeyboard INTEGER,
    PriceLevel INTEGER,
    ScreenMode INTEGER,
    Theme INTEGER,
    UntilClear BIT,
);

CREATE TABLE KioskOrders (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BillNo INTEGER,
    BusinessDate DATETIME,
    CollectedTime DATETIME,
    CollectionTime DATETIME,
    CookingTimeMins DOUBLE,
    DisplayOrderNo TEXT,
    IntegratorId TEXT,
    KioskID TEXT,
    KioskLocation TEXT,
    KioskOrderRef TEXT,
    KPPrintTime DATETIME,
    KPStatus INTEGER,
    OrderTime DATETIME,
    OrderType INTEGER,
    StatusCode INTEGER,
    TableNo INTEGER,
    TerminalNo INTEGER,
    TrackGUID TEXT,
    TrackOffset INTEGER,
    TrackType INTEGER,
);

CREATE TABLE KitchenVideoNetwork (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AttachedToECR INTEGER,
    BackupMethod INTEGER,
    BackupPrinterNo INTEGER,
    BaudRate INTEGER,
    CommPort INTEGER,
    CommsType INTEGER,
    Description TEXT,
    IPAddress TEXT,
    KVNo INTEGER,
    ModelNo INTEGER,
    PrinterFlags1 INTEGER,
    Timeout INTEGER,
);

CREATE TABLE KPKVOptions (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Flags1 INTEGER,
    Mapping INTEGER,
    Offset INTEGER,
    RecType INTEGER,
);

CREATE TABLE LastMaster (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    DateChanged DATETIME,
    TerminalNo INTEGER,
);

CREATE TABLE Locations (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    LocationNo INTEGER,
);

CREATE TABLE LocationsRestrict (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    LocationNo INTEGER,
    Offset INTEGER,
    RestrictType INTEGER,
);

CREATE TABLE LoyaltyBonusOffer (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AdjustmentGroup INTEGER,
    ApplyToScheme INTEGER,
    BonusType INTEGER,
    Description TEXT,
    Enabled BIT,
    FilterType INTEGER,
    FromDate DATETIME,
    MaxSpend DOUBLE,
    MinSpend DOUBLE,
    Offset INTEGER,
    RewardFactor DOUBLE,
    ToDate DATETIME,
);

CREATE TABLE LoyaltyCard (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CardNo TEXT,
    Customer INTEGER,
    SchemeNo INTEGER,
);

CREATE TABLE LoyaltyScheme (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AddPointsOnRedeem BIT,
    AdjustmentNo INTEGER,
    AmountSpent DOUBLE,
    CashDailyAllowance DOUBLE,
    CashDailyTolerance DOUBLE,
    CashPeriod INTEGER,
    CustomerValidationRequired BIT,
    Description TEXT,
    Flags1 INTEGER,
    LoyaltySchemeType INTEGER,
    MaxCreditLimit DOUBLE,
    MaxDailySpend DOUBLE,
    MaxPoints DOUBLE,
    MaxPointsPerTrans DOUBLE,
    MaxRedeemPerTrans DOUBLE,
    Message1 TEXT,
    Message2 TEXT,
    Message3 TEXT,
    Message4 TEXT,
    Message5 TEXT,
    MinSpend DOUBLE,
    Points DOUBLE,
    PointsRule1 DOUBLE,
    PointsRule2 DOUBLE,
    PriceLevel INTEGER,
    RedeemBasketNo INTEGER,
    RedPercOnSale DOUBLE,
    RedValue DOUBLE,
    SchemeChange1 INTEGER,
    SchemeChange2 INTEGER,
    SCHEMENO INTEGER,
    SchemeNotUsedMessage1 TEXT,
    SchemeNotUsedMessage2 TEXT,
    SchemeNotUsedMessage3 TEXT,
    SchemeNotUsedMessage4 TEXT,
    SchemeNotUsedMessage5 TEXT,
    SchemeRule1 INTEGER,
    SchemeRule2 INTEGER,
);

CREATE TABLE LoyaltySchemeCardRange (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CardFrom INTEGER,
    CardTo INTEGER,
    SchemeNo INTEGER,
);

CREATE TABLE LoyaltySchemeStampOffers (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    LoyaltyStampOffset INTEGER,
    SchemeNo INTEGER,
);

CREATE TABLE LoyaltyStampCardHeader (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    MaxRewardMethod INTEGER,
    MaxRewardPerVisit INTEGER,
    MaxRewardsPerQty INTEGER,
    MinSpend DOUBLE,
    Offset INTEGER,
    QualifyMethod INTEGER,
    RewardActiveFrom DATETIME,
    RewardActiveTo DATETIME,
    RewardVaildDays INTEGER,
    StampDescription TEXT,
    TotalStamps INTEGER,
);

CREATE TABLE LoyaltyStampCardQualifyItems (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ItemOffset INTEGER,
    ItemType INTEGER,
    Offset INTEGER,
);

CREATE TABLE LoyaltyStampCardRewards (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Adjustment INTEGER,
    Offset INTEGER,
    StampPos INTEGER,
);

CREATE TABLE MacroDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    KeyOffset INTEGER,
    KeyType INTEGER,
    MacroLineNo INTEGER,
    MacroNo INTEGER,
);

CREATE TABLE MacroHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    MacroNo INTEGER,
);

CREATE TABLE MagCardConfig (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ContainsString TEXT,
    Description TEXT,
    EndCheck INTEGER,
    FixedLengthOf INTEGER,
    OffsetEndCheck INTEGER,
    OffsetEndCheck2 INTEGER,
    OffsetRangeFrom INTEGER,
    OffsetRangeTo INTEGER,
    OffsetStartCheck INTEGER,
    OffsetStartCheck2 INTEGER,
    ReaderType INTEGER,
    RuleDisabled BIT,
    RuleNo INTEGER,
    RuleType INTEGER,
    StartCheck INTEGER,
    TrackForOffset INTEGER,
    TrackForOffset2 INTEGER,
    TrackForVLAN INTEGER,
    TrackNo INTEGER,
    VLANEndCheck INTEGER,
    VLANStartCheck INTEGER,
);

CREATE TABLE MainMenuKeybDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BtnImagePos INTEGER,
    ButtonGroupNo INTEGER,
    FontBold INTEGER,
    FontFamily TEXT,
    FontSize DOUBLE,
    ImageFileName TEXT,
    KeyboardNo INTEGER,
    KeyCol INTEGER,
    KeyColour INTEGER,
    KeyOffset INTEGER,
    KeyRow INTEGER,
    KeysDown INTEGER,
    KeysRight INTEGER,
    KeyText TEXT,
    KeyType INTEGER,
    Modifier INTEGER,
    PageNo INTEGER,
    PromptGroup INTEGER,
    SecurityEnabled BIT,
    SecurityGroups TEXT,
    TextAlignment INTEGER,
    TextColour INTEGER,
    UseItemDescription BIT,
);

CREATE TABLE MajorGroups (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    Flags1 INTEGER,
    MajorGroupNo INTEGER,
    PrimaryGroupNo INTEGER,
    PrinterFlags INTEGER,
    RoomChargeCode INTEGER,
);

CREATE TABLE MediaPromptGroupsDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ButtonOffset INTEGER,
    ButtonText TEXT,
    ButtonType INTEGER,
    LineNum INTEGER,
    PromptGroupNo INTEGER,
);

CREATE TABLE MediaPromptGroupsHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    DialogPrompt TEXT,
    Flags1 INTEGER,
    PromptGroupNo INTEGER,
);

CREATE TABLE Medias (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AllowZeroBalanceSale BIT,
    AutoReceiptPrint BIT,
    ChangeMediaNo INTEGER,
    CIDTotal INTEGER,
    CurrencySymbol TEXT,
    Description TEXT,
    DontShowInCashDec BIT,
    DrawerLiftValue DOUBLE,
    EnforceAmountTendered BIT,
    EnforceCashDec BIT,
    ExchRate DOUBLE,
    ExchUpdateDate DATETIME,
    Flags2 INTEGER,
    InhibitOverTendering BIT,
    InhibitPartialTender BIT,
    LiveStoreMediaMapping INTEGER,
    MandatoryAdjustment INTEGER,
    MaxTenderValue DOUBLE,
    MediaNo INTEGER,
    MediaRounding INTEGER,
    MediaType INTEGER,
    MinTenderValue DOUBLE,
    NoChangeGiven BIT,
    OpensDrawerNo INTEGER,
    OtherCurrency BIT,
    OtherCurrencyType TEXT,
    OverTenderingType INTEGER,
    PrePayMedia BIT,
    PrintExtraWithSigStrip BIT,
    PrintOnBills BIT,
    PromptGroup INTEGER,
    PromptTrackType INTEGER,
    QtyFactor DOUBLE,
    ReceiptCopies INTEGER,
    RefundType INTEGER,
    RoomChargeCode INTEGER,
);

CREATE TABLE MembershipSchemes (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    Offset INTEGER,
    SchemeCode TEXT,
);

CREATE TABLE MembershipSchemesAdjustments (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AdjustmentNo INTEGER,
    LineNum INTEGER,
    Offset INTEGER,
);

CREATE TABLE Modifiers (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    Factor DOUBLE,
    ItemPrefix TEXT,
    ItemSuffix TEXT,
    ModifierNo INTEGER,
);

CREATE TABLE Options (
    AdjustmentSavingText TEXT,
    AllergenAndDietarySuitabilityMethod INTEGER,
    AtTableWebOrdersKPNo INTEGER,
    AtTableWebOrdersPrinterNo INTEGER,
    BackGround1 INTEGER,
    BackGround2 INTEGER,
    BarcodePriceAtPosition INTEGER,
    BatchReportToRunAtEOD INTEGER,
    BiometricScore INTEGER,
    BusDayStartHour INTEGER,
    BusDayStartMin INTEGER,
    ButtonColour INTEGER,
    ButtonTextColour INTEGER,
    CashBackMediaNo INTEGER,
    CollectionsWebOrdersKPNo INTEGER,
    CollectionsWebOrdersPrinterNo INTEGER,
    CompanyCode TEXT,
    CustomerMasterError1 TEXT,
    CustomerMasterError2 TEXT,
    DefaultCardType INTEGER,
    DefaultFontName TEXT,
    DefaultFontSize DOUBLE,
    DefaultFontStyle INTEGER,
    DefaultTaxRate INTEGER,
    DefaultTheme INTEGER,
    DelayEODUntilEOSHours INTEGER,
    DeliveriesWebOrdersKPNo INTEGER,
    DeliveriesWebOrdersPrinterNo INTEGER,
    DialogTimeoutSeconds INTEGER,
    DontUseDepositsAfterXDaysOfPartyDate INTEGER,
    EmailReceiptType INTEGER,
    EmbeddedBarCodeType INTEGER,
    EnabledAlternativeStore BIT,
    EposDataImportTimeout INTEGER,
    FeedBackIDType INTEGER,
    FeedBackQRCode TEXT,
    FileImportServiceTimeout INTEGER,
    FileImportServiceURL TEXT,
    GiftCardDescription TEXT,
    HeaderBackGround1 INTEGER,
    HeaderFontName TEXT,
    HeaderFontSize INTEGER,
    HeaderFontStyle INTEGER,
    HeaderTextColour INTEGER,
    JournalBackGroundColour INTEGER,
    JournalDisplay INTEGER,
    JournalFontName TEXT,
    JournalFontSize INTEGER,
    JournalFontStyle INTEGER,
    JournalHilightColour INTEGER,
    JournalItemGap INTEGER,
    JournalTextColour INTEGER,
    KeyGap INTEGER,
    KeyPadTextFontName TEXT,
    KeyPadTextFontSize INTEGER,
    KeyPadTextFontStyle INTEGER,
    KioskAdminKeyboard INTEGER,
    KioskJournalFontSize INTEGER,
    KioskOrderFontColour INTEGER,
    KioskOrderNoFontSize INTEGER,
    KioskStartKeyboard INTEGER,
    LocationCode TEXT,
    LoyaltyWebServiceTimeout INTEGER,
    LoyaltyWebServiceURL TEXT,
    MaxBillNo INTEGER,
    MaxCovers INTEGER,
    MaxMultiplyNo INTEGER,
    MaxTableNo INTEGER,
    MaxTabNo INTEGER,
    MealDealModifier INTEGER,
    MinCookingTimeMins INTEGER,
    MinimumErrorCorrectSeconds INTEGER,
    NonRoomSalesSiteId INTEGER,
    PayPalServiceURL TEXT,
    PayPalWebServiceTimeout INTEGER,
    PlayLinkBandColours1 INTEGER,
    PlayLinkBandColours10 INTEGER,
    PlayLinkBandColours2 INTEGER,
    PlayLinkBandColours3 INTEGER,
    PlayLinkBandColours4 INTEGER,
    PlayLinkBandColours5 INTEGER,
    PlayLinkBandColours6 INTEGER,
    PlayLinkBandColours7 INTEGER,
    PlayLinkBandColours8 INTEGER,
    PlayLinkBandColours9 INTEGER,
    PlayLinkBandInUse1 BIT,
    PlayLinkBandInUse10 BIT,
    PlayLinkBandInUse2 BIT,
    PlayLinkBandInUse3 BIT,
    PlayLinkBandInUse4 BIT,
    PlayLinkBandInUse5 BIT,
    PlayLinkBandInUse6 BIT,
    PlayLinkBandInUse7 BIT,
    PlayLinkBandInUse8 BIT,
    PlayLinkBandInUse9 BIT,
    PlayLinkDefaultArea INTEGER,
    PlayLinkEndHour INTEGER,
    PlayLinkEndMin INTEGER,
    PlayLinkMaxCapacity INTEGER,
    PlayLinkSlotDuration INTEGER,
    PlayLinkStartHour INTEGER,
    PlayLinkStartMin INTEGER,
    PlayLinkUnitDescription TEXT,
    PriceLevelToUseWhenZeroValue INTEGER,
    PullProgramWhenOffLineDays INTEGER,
    ReceiptPrintSystem INTEGER,
    ReceiptTaxFormat INTEGER,
    RedeemToleranceForOffLineLoyalty DOUBLE,
    ReportFontName TEXT,
    ReportTimeZone INTEGER,
    RowNo INTEGER,
    SalesPostingServiceURL TEXT,
    SavingTextBold BIT,
    SavingTextDBLHeight BIT,
    SavingTextDBLWidth BIT,
    ScreenBackgroundColour INTEGER,
    SentToKPColour INTEGER,
    ShowTableInfo INTEGER,
    StatusBarTheme INTEGER,
    StockLinkDataBaseOwner TEXT,
    StockLinkDataBasePass TEXT,
    StockLinkDataBasePath TEXT,
    StockLinkDataBaseUser TEXT,
    StockLinkLocationCode TEXT,
    StockQtyFlashMin INTEGER,
    StorePostCode TEXT,
    SubTotalFontSize INTEGER,
    TableInactivityBill INTEGER,
    TableInactivityMain INTEGER,
    TableStatus1Colour INTEGER,
    TableStatus2Colour INTEGER,
    TableStatus3Colour INTEGER,
    TableStatus4Colour INTEGER,
    TableStatus5Colour INTEGER,
    TableStatusFlashColour INTEGER,
    TableStatusHoldColour INTEGER,
    TALocationCode TEXT,
    TaxCalcSystem INTEGER,
    TextColour INTEGER,
    TotalizerText1 TEXT,
    TotalizerText2 TEXT,
    TotalizerText3 TEXT,
    TotalizerText4 TEXT,
    TotalizerText5 TEXT,
    TrackNumberDescription TEXT,
    UnknownPrinterGroup INTEGER,
    WebOrderFlag1 INTEGER,
    WebOrderReceiptCopies INTEGER,
    WebOrdersAPIWebServiceTimeout INTEGER,
    WebOrdersPollTerminal INTEGER,
    WebOrdersPollType INTEGER,
    WebOrdersServiceURL TEXT,
    WebServicePassword TEXT,
    WebServiceUserName TEXT,
    Weight INTEGER,
    WIFIManagementType INTEGER,
    YourServerIsTextLine1 TEXT,
    YourServerIsTextLine2 TEXT,
);

CREATE TABLE Pagers (
    Description TEXT,
    PagerDeviceType INTEGER,
    PagerID INTEGER,
    PagerOffset INTEGER,
);

CREATE TABLE PagerTypes (
    AttachedToDevice INTEGER,
    BaudRate INTEGER,
    CommsType INTEGER,
    ComPort INTEGER,
    DataBits INTEGER,
    Description TEXT,
    DeviceType INTEGER,
    DTREnable BIT,
    Handshake INTEGER,
    IPAddress TEXT,
    PagerMode INTEGER,
    PagerTypeOffset INTEGER,
    Parity INTEGER,
    RTSEnable BIT,
    StopBits INTEGER,
    SystemID INTEGER,
    Token TEXT,
);

CREATE TABLE PaymentKeybDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BtnImagePos INTEGER,
    ButtonGroupNo INTEGER,
    FontBold INTEGER,
    FontFamily TEXT,
    FontSize DOUBLE,
    ImageFileName TEXT,
    KeyboardNo INTEGER,
    KeyCol INTEGER,
    KeyColour INTEGER,
    KeyOffset INTEGER,
    KeyRow INTEGER,
    KeysDown INTEGER,
    KeysRight INTEGER,
    KeyText TEXT,
    KeyType INTEGER,
    Modifier INTEGER,
    PageNo INTEGER,
    PromptGroup INTEGER,
    SecurityEnabled BIT,
    SecurityGroups TEXT,
    TextAlignment INTEGER,
    TextColour INTEGER,
    UseItemDescription BIT,
);

CREATE TABLE PlayLinkAreas (
    BookingEndHour INTEGER,
    BookingEndMin INTEGER,
    BookingStartHour INTEGER,
    BookingStartMin INTEGER,
    Description TEXT,
    Flags1 INTEGER,
    MaxBookingsPerSlot INTEGER,
    MaxCapacity INTEGER,
    MaxSeatsPerTable INTEGER,
    MaxTables INTEGER,
    MinBookingQty INTEGER,
    Offset INTEGER,
    PlayDuration INTEGER,
    ReceiptText01 TEXT,
    ReceiptText02 TEXT,
    ReceiptText03 TEXT,
    ReceiptText04 TEXT,
    ReceiptText05 TEXT,
    ReceiptText06 TEXT,
    ReceiptText07 TEXT,
    ReceiptText08 TEXT,
    ReceiptText09 TEXT,
    ReceiptText10 TEXT,
);

CREATE TABLE PlayLinkBookingsHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Address1 TEXT,
    Address2 TEXT,
    Address3 TEXT,
    Address4 TEXT,
    ArriveTime DATETIME,
    BookingArea INTEGER,
    BookingRef INTEGER,
    BusDate DATETIME,
    ClerkID INTEGER,
    CustomerID INTEGER,
    Duration INTEGER,
    Forename TEXT,
    LocalTrans BIT,
    Phone TEXT,
    Postcode TEXT,
    StartTimeBand INTEGER,
    Status INTEGER,
    Surname TEXT,
    Title TEXT,
    TotalUnits INTEGER,
);

CREATE TABLE PlayLinkGroups (
    CapacityUnit INTEGER,
    DepositPerc DOUBLE,
    DepositType INTEGER,
    Description TEXT,
    Flags1 INTEGER,
    Offset INTEGER,
);

CREATE TABLE PLUAllergens (
    ContainsAllergens TEXT,
    IsAllergenPresent TEXT,
    LinkedAllergen INTEGER,
    Offset INTEGER,
    Plu INTEGER,
);

CREATE TABLE PLUCountDownGroups (
    Description TEXT,
    Offset INTEGER,
);

CREATE TABLE PLUCountDownGroupsDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Offset INTEGER,
    PluNo INTEGER,
);

CREATE TABLE PLUDietarySuitability (
    ContainsDietarySuitability TEXT,
    IsDietarySuitabilityPresent BIT,
    Offset INTEGER,
    Plu INTEGER,
);

CREATE TABLE PLUDietReq (
    DietRecOffset INTEGER,
    PluNo INTEGER,
);

CREATE TABLE PluInfo (
    PluImage TEXT,
    PluNo INTEGER,
    PluNotes TEXT,
);

CREATE TABLE PluPrices (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CondimentPrice DOUBLE,
    ModifierNo INTEGER,
    PLUNo INTEGER,
    Price DOUBLE,
    PriceLevel INTEGER,
);

CREATE TABLE PLUS (
    AgeLimit INTEGER,
    AltKPDescription TEXT,
    AltReceiptDescription TEXT,
    BonusPoints INTEGER,
    ChargeTime INTEGER,
    CookingTimeMins DOUBLE,
    CoversFactor DOUBLE,
    CreditPluType INTEGER,
    Description TEXT,
    DRSValue INTEGER,
    EmployeePoints INTEGER,
    Flag1 INTEGER,
    Flag2 INTEGER,
    IsMealDeal BIT,
    KeybGroup INTEGER,
    KPFlag INTEGER,
    KVFlag INTEGER,
    KVPriorityPrinter INTEGER,
    MaxMultiPly INTEGER,
    MaxOpenValue DOUBLE,
    MaxQtyPerSale INTEGER,
    MinMultiPly INTEGER,
    MinOpenValue DOUBLE,
    Modifier1Prefix TEXT,
    Modifier1Suffix TEXT,
    NonLoopCondimentAfterXItems INTEGER,
    PlayLinkGroup INTEGER,
    PluDisabled BIT,
    PLUNo INTEGER,
    PluOptionsList INTEGER,
    PrinterFlags INTEGER,
    PrintGroupNo INTEGER,
    PriorityPrinter INTEGER,
    PromptGroup INTEGER,
    QSRItemType INTEGER,
    ReportQtyFactor INTEGER,
    RoomChargeCode INTEGER,
    SalesGroupNo INTEGER,
    SecondaryReceiptDesc TEXT,
    ShelfLife INTEGER,
    TaxCode INTEGER,
    TicketsToPrint INTEGER,
    TriggerList01 INTEGER,
    TriggerList02 INTEGER,
    TriggerList03 INTEGER,
    TriggerList04 INTEGER,
    TriggerList05 INTEGER,
    TriggerList06 INTEGER,
    TriggerList07 INTEGER,
    TriggerList08 INTEGER,
    TriggerList09 INTEGER,
    TriggerList10 INTEGER,
    UsePrinterControlFlags INTEGER,
);

CREATE TABLE PluStock (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CountDownQty DOUBLE,
    CountDownType INTEGER,
    EnableCountDown BIT,
    LastUpdated DATETIME,
    PluNo INTEGER,
    ProhibitSaleBelowZero BIT,
);

CREATE TABLE PluStockBuffer (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    PluNo INTEGER,
    StockBuffer INTEGER,
);

CREATE TABLE PLUVariants (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    PLUNo INTEGER,
    VariantPlu INTEGER,
);

CREATE TABLE PresetItemsDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ItemText TEXT,
    ItemValue1 TEXT,
    ItemValue2 TEXT,
    LineNum INTEGER,
    PresetType INTEGER,
);

CREATE TABLE PresetItemsHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    PresetType INTEGER,
);

CREATE TABLE PriceLevelRestrictions (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Offset INTEGER,
    PriceLevel INTEGER,
    RestrictType INTEGER,
);

CREATE TABLE PriceLevels (
    Description TEXT,
    PriceLevelNo INTEGER,
);

CREATE TABLE PrimaryGroups (
    Description TEXT,
    Flags1 INTEGER,
    PrimaryGroupNo INTEGER,
    PrinterFlags INTEGER,
    RoomChargeCode INTEGER,
);

CREATE TABLE Printers (
    AttachedToECR INTEGER,
    BackupMethod INTEGER,
    BackupPrinterNo INTEGER,
    BaudRate INTEGER,
    CodePageOption INTEGER,
    CommPort INTEGER,
    CommsType INTEGER,
    Description TEXT,
    FeedLines INTEGER,
    HandShake INTEGER,
    IPAddress TEXT,
    LabelSize INTEGER,
    ModelNo INTEGER,
    OPOSPort TEXT,
    PrinterFlags1 INTEGER,
    PrinterNo INTEGER,
    PrinterType INTEGER,
    TimeOut INTEGER,
    USBPortNo INTEGER,
    WindowsPort TEXT,
);

CREATE TABLE PrinterTextDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Bold BIT,
    DBLHeight BIT,
    DBLWidth BIT,
    Justification INTEGER,
    LineNum INTEGER,
    LineText TEXT,
    TextType INTEGER,
);

CREATE TABLE PrinterTextHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    TextType INTEGER,
);

CREATE TABLE PrintingGroups (
    Description TEXT,
    Flags1 INTEGER,
    JournalText TEXT,
    KPFlag INTEGER,
    KVFlag INTEGER,
    KVTicketType INTEGER,
    PrintGroupNo INTEGER,
    PrintOrder INTEGER,
    ResStatusCode INTEGER,
    StatusColour INTEGER,
);

CREATE TABLE PrintSpooler (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ReportDateTime DATETIME,
    ReportFileName TEXT,
    ReportTitle TEXT,
    ReporType INTEGER,
    SpooledByClerk INTEGER,
);

CREATE TABLE ProgramKeybDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BtnImagePos INTEGER,
    ButtonGroupNo INTEGER,
    FontBold INTEGER,
    FontFamily TEXT,
    FontSize DOUBLE,
    ImageFileName TEXT,
    KeyboardNo INTEGER,
    KeyCol INTEGER,
    KeyColour INTEGER,
    KeyOffset INTEGER,
    KeyRow INTEGER,
    KeysDown INTEGER,
    KeysRight INTEGER,
    KeyText TEXT,
    KeyType INTEGER,
    Modifier INTEGER,
    PageNo INTEGER,
    PromptGroup INTEGER,
    SecurityEnabled BIT,
    SecurityGroups TEXT,
    TextAlignment INTEGER,
    TextColour INTEGER,
    UseItemDescription BIT,
);

CREATE TABLE PromptGroupsDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ButtonOffset INTEGER,
    ButtonText TEXT,
    ButtonType INTEGER,
    LineNum INTEGER,
    PromptGroupNo INTEGER,
);

CREATE TABLE PromptGroupsHead (
    Description TEXT,
    DialogPrompt TEXT,
    Flags1 INTEGER,
    PromptGroupNo INTEGER,
);

CREATE TABLE QuickServiceKeyboardDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BtnImagePos INTEGER,
    ButtonGroupNo INTEGER,
    FontBold INTEGER,
    FontFamily TEXT,
    FontSize DOUBLE,
    ImageFileName TEXT,
    KeyboardNo INTEGER,
    KeyCol INTEGER,
    KeyColour INTEGER,
    KeyOffset INTEGER,
    KeyRow INTEGER,
    KeysDown INTEGER,
    KeysRight INTEGER,
    KeyText TEXT,
    KeyType INTEGER,
    Modifier INTEGER,
    PageNo INTEGER,
    PromptGroup INTEGER,
    SecurityEnabled BIT,
    SecurityGroups TEXT,
    TextAlignment INTEGER,
    TextColour INTEGER,
    UseItemDescription BIT,
);

CREATE TABLE RearImagesDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    DurationSeconds INTEGER,
    ImageName TEXT,
    LineNum INTEGER,
    Offset INTEGER,
);

CREATE TABLE RearImagesHead (
    Description TEXT,
    Enabled BIT,
    Offset INTEGER,
    ShowType INTEGER,
);

CREATE TABLE ReasonCodes (
    Description TEXT,
    Disabled BIT,
    ItemData TEXT,
    ItemData2 TEXT,
    ReasonNo INTEGER,
    ReasonType INTEGER,
);

CREATE TABLE ReceiptDesignDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    DoubleHeight BIT,
    DoubleWidth BIT,
    FieldType INTEGER,
    FontStyle INTEGER,
    Justification INTEGER,
    LineType INTEGER,
    ObjectCol INTEGER,
    ObjectRow INTEGER,
    ObjectText TEXT,
    ObjectWidth INTEGER,
    Orintation INTEGER,
    TemplateNo INTEGER,
    Zone INTEGER,
);

CREATE TABLE ReceiptDesignHead (
    Description TEXT,
    TemplateNo INTEGER,
    TotalCols INTEGER,
    TotalRows INTEGER,
    Zone1Height INTEGER,
    Zone1Row INTEGER,
    Zone2Height INTEGER,
    Zone2Row INTEGER,
    Zone3Height INTEGER,
    Zone3Row INTEGER,
    Zone4Height INTEGER,
    Zone4Row INTEGER,
    Zone5Height INTEGER,
    Zone5Row INTEGER,
    Zone6Height INTEGER,
    Zone6Row INTEGER,
    Zone7Height INTEGER,
    Zone7Row INTEGER,
);

CREATE TABLE ReceiptHistory (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Adjusted BIT,
    ClerkNo INTEGER,
    FileName TEXT,
    MediaNo INTEGER,
    PrintCount INTEGER,
    SaleDate DATETIME,
    TerminalNo INTEGER,
    TrackOffset INTEGER,
    TrackType INTEGER,
    TransGUID TEXT,
    TransPos INTEGER,
);

CREATE TABLE ReceiptVoucherDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    IsBold BIT,
    IsDoubleHeight BIT,
    IsDoubleWidth BIT,
    IsUnderLine BIT,
    Justification INTEGER,
    LineNum INTEGER,
    ReceiptText TEXT,
    VoucherNo INTEGER,
);

CREATE TABLE ReceiptVoucherHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BarCodeType INTEGER,
    BasketGroup INTEGER,
    Description TEXT,
    Enabled BIT,
    ExpireDate DATETIME,
    Expiredays INTEGER,
    ExpireType INTEGER,
    IssueMaxSpend DOUBLE,
    IssueOnTransactionCount INTEGER,
    IssueQtyPerBasketUsed INTEGER,
    IssueType INTEGER,
    LinkedAdjustment INTEGER,
    MaxVouchersPerLocation INTEGER,
    OffsetValue DOUBLE,
    RunFromDate DATETIME,
    RunToDate DATETIME,
    SubTotalMin DOUBLE,
    TimesAllowed INTEGER,
    TimesAllowedRule INTEGER,
    VoucherCode TEXT,
    VoucherMethod INTEGER,
    VoucherNo INTEGER,
    VoucherType INTEGER,
);

CREATE TABLE ReportsKeybDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BtnImagePos INTEGER,
    ButtonGroupNo INTEGER,
    FontBold INTEGER,
    FontFamily TEXT,
    FontSize DOUBLE,
    ImageFileName TEXT,
    KeyboardNo INTEGER,
    KeyCol INTEGER,
    KeyColour INTEGER,
    KeyOffset INTEGER,
    KeyRow INTEGER,
    KeysDown INTEGER,
    KeysRight INTEGER,
    KeyText TEXT,
    KeyType INTEGER,
    Modifier INTEGER,
    PageNo INTEGER,
    PromptGroup INTEGER,
    SecurityEnabled BIT,
    SecurityGroups TEXT,
    TextAlignment INTEGER,
    TextColour INTEGER,
    UseItemDescription BIT,
);

CREATE TABLE ReportTotals (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ReportOffset INTEGER,
    ReportType INTEGER,
    RepQuantityL1 REAL,
    RepQuantityL2 REAL,
    RepQuantityL3 REAL,
    RepQuantityL4 REAL,
    RepStockQuantityL1 REAL,
    RepStockQuantityL2 REAL,
    RepStockQuantityL3 REAL,
    RepStockQuantityL4 REAL,
    RepValueL1 REAL,
    RepValueL2 REAL,
    RepValueL3 REAL,
    RepValueL4 REAL,
    RepWeightL1 REAL,
    RepWeightL2 REAL,
    RepWeightL3 REAL,
    RepWeightL4 REAL,
    SubReportOffset INTEGER,
    SubReportOffset2 INTEGER,
    TerminalNo INTEGER,
);

CREATE TABLE Reservations (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Covers INTEGER,
    CustomerName TEXT,
    Status INTEGER,
    TableNo INTEGER,
);

CREATE TABLE RoomChargeCodeMappings (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CodeType INTEGER,
    MappedChargeCode TEXT,
    PosChargeCode INTEGER,
    SeatingArea INTEGER,
    ShiftNumber INTEGER,
    SiteId INTEGER,
);

CREATE TABLE RoomShiftNumbers (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    EndTime TEXT,
    ShiftNumber INTEGER,
    SiteId INTEGER,
    StartTime TEXT,
);

CREATE TABLE RoomSiteChargeCodes (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    CodeType INTEGER,
    Description TEXT,
    RezChargeCode TEXT,
    SiteId INTEGER,
);

CREATE TABLE RoomSiteIdDetail (
    BaudRate INTEGER,
    CommsMode INTEGER,
    ComPort INTEGER,
    ConnectedToEcr INTEGER,
    DataBits INTEGER,
    DefaultGuestNo INTEGER,
    DefaultRevenueCentre INTEGER,
    DefaultServingTime INTEGER,
    DefaultShiftNo INTEGER,
    DTREnable BIT,
    Flags1 INTEGER,
    GuestLineHeaderFormat INTEGER,
    Handshake INTEGER,
    Interface INTEGER,
    IPPort INTEGER,
    PaidOutPostingCode INTEGER,
    Parity INTEGER,
    Password TEXT,
    PostingMethod INTEGER,
    RoomNumberMask TEXT,
    RoomsPrinter INTEGER,
    RTSEnable BIT,
    ServiceChargePostingCode INTEGER,
    SiteId INTEGER,
    StopBits INTEGER,
    TimeOut INTEGER,
    TipsPostingCode INTEGER,
    URL TEXT,
    UserName TEXT,
);

CREATE TABLE SalesGroups (
    Description TEXT,
    Flags1 INTEGER,
    MajorGroupNo INTEGER,
    PrinterFlags INTEGER,
    RoomChargeCode INTEGER,
    SalesGroupNo INTEGER,
);

CREATE TABLE SeatingAreaDefaultKeyboards (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AreaNo INTEGER,
    KeyboardNo INTEGER,
    Position INTEGER,
);

CREATE TABLE SeatingAreaRestrictions (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AreaNo INTEGER,
    Offset INTEGER,
    RestrictType INTEGER,
);

CREATE TABLE SeatingAreas (
    AdjustPreviousPrices BIT,
    AreaNo INTEGER,
    Description TEXT,
    Flags1 INTEGER,
    Flags2 INTEGER,
    MainKeyboardNo INTEGER,
    PriceLevelNo INTEGER,
    QuickServiceKeyboardNo INTEGER,
    ResCode TEXT,
    TransPrinterNo INTEGER,
    TransPrintMode INTEGER,
);

CREATE TABLE SeatingAreasPrinterAssignment (
    AreaNo INTEGER,
    KP01MapsTo INTEGER,
    KP02MapsTo INTEGER,
    KP03MapsTo INTEGER,
    KP04MapsTo INTEGER,
    KP05MapsTo INTEGER,
    KP06MapsTo INTEGER,
    KP07MapsTo INTEGER,
    KP08MapsTo INTEGER,
    KP09MapsTo INTEGER,
    KP10MapsTo INTEGER,
    KP11MapsTo INTEGER,
    KP12MapsTo INTEGER,
    KP13MapsTo INTEGER,
    KP14MapsTo INTEGER,
    KP15MapsTo INTEGER,
    KP16MapsTo INTEGER,
    KV01MapsTo INTEGER,
    KV02MapsTo INTEGER,
    KV03MapsTo INTEGER,
    KV04MapsTo INTEGER,
    KV05MapsTo INTEGER,
    KV06MapsTo INTEGER,
    KV07MapsTo INTEGER,
    KV08MapsTo INTEGER,
    KV09MapsTo INTEGER,
    KV10MapsTo INTEGER,
    KV11MapsTo INTEGER,
    KV12MapsTo INTEGER,
    KV13MapsTo INTEGER,
    KV14MapsTo INTEGER,
    KV15MapsTo INTEGER,
    KV16MapsTo INTEGER,
    OverRideKPAssignment BIT,
    OverRideKVAssignment BIT,
    UseIfBillDivide INTEGER,
);

CREATE TABLE SeatingAreaTableZones (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AreaNo INTEGER,
    TableFrom INTEGER,
    TableTo INTEGER,
);

CREATE TABLE Session (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    SessionNo INTEGER,
);

CREATE TABLE SteltronicOrdersDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    LineType INTEGER,
    OrderRef TEXT,
);

CREATE TABLE SteltronicOrdersHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    DateReceived DATETIME,
    OrderJson TEXT,
    OrderRef TEXT,
    StatusCode INTEGER,
);

CREATE TABLE StockTakingCountValues (
    Category INTEGER,
    ItemType INTEGER,
    LineNum INTEGER,
    Location TEXT,
    ProductNo INTEGER,
    RUCount DOUBLE,
    RUSize DOUBLE,
    RUUnit TEXT,
    SKCount DOUBLE,
    SKSize DOUBLE,
    SKUnit TEXT,
);

CREATE TABLE StockTakingLocations (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    Location TEXT,
);

CREATE TABLE StockTakingOrderDetail (
    Category INTEGER,
    DelSize DOUBLE,
    DelUnit TEXT,
    Discount DOUBLE,
    LineNum INTEGER,
    Location TEXT,
    OrderNo TEXT,
    OrderType INTEGER,
    Price DOUBLE,
    ProdNum INTEGER,
    Qty DOUBLE,
    SupLineNum INTEGER,
    Supplier TEXT,
    TaxNo INTEGER,
    Temperature DOUBLE,
    VAT DOUBLE,
);

CREATE TABLE StockTakingOrderHeader (
    AutoDelivery BIT,
    ChargeDate DATETIME,
    Comments TEXT,
    DeliveryNum INTEGER,
    Discount DOUBLE,
    ExpectedDate DATETIME,
    Location TEXT,
    LocationTo TEXT,
    Locked BIT,
    Net DOUBLE,
    OrderDate DATETIME,
    OrderNo TEXT,
    OrderType INTEGER,
    Posted BIT,
    PurNo TEXT,
    Supplier TEXT,
    Vat DOUBLE,
);

CREATE TABLE StockTakingProducts (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BarCode TEXT,
    Category INTEGER,
    Description TEXT,
    DontShowInCountSheet BIT,
    InUse BIT,
    LineNum INTEGER,
    Location TEXT,
    ProdCost DOUBLE,
    ProductNo INTEGER,
    RUSize DOUBLE,
    RUUnit TEXT,
    SKSize DOUBLE,
    SKUnit TEXT,
    SubCat INTEGER,
    Supplier TEXT,
);

CREATE TABLE StockTakingRecipies (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BarCode TEXT,
    Category INTEGER,
    Description TEXT,
    InUse BIT,
    KeyRecipe BIT,
    Location TEXT,
    PortionPrice DOUBLE,
    PortionQty DOUBLE,
    PortionUnit TEXT,
    RecipieNo INTEGER,
);

CREATE TABLE StockTakingSubCategories (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Category INTEGER,
    Description TEXT,
    SubCat INTEGER,
);

CREATE TABLE StockTakingTaxRates (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    Rate DOUBLE,
    TaxCode INTEGER,
);

CREATE TABLE StockTakingTransferLocations (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    FromLocation TEXT,
    ToLocation TEXT,
);

CREATE TABLE TableBookings (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BookingDate DATETIME,
    BookingRef TEXT,
    Covers INTEGER,
    CustomerName TEXT,
    TableNo INTEGER,
);

CREATE TABLE TablePlanDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AutoSizeTable BIT,
    Description TEXT,
    Height INTEGER,
    LevelNo INTEGER,
    ResTableRef TEXT,
    SeatsAccross INTEGER,
    SeatsDown INTEGER,
    TableDisabled BIT,
    TableJoinNo INTEGER,
    TableNo INTEGER,
    TableType INTEGER,
    Width INTEGER,
    xPos INTEGER,
    yPos INTEGER,
);

CREATE TABLE TablePlanHead (
    Description TEXT,
    IgnoreTableReservations BIT,
    ImageFileName TEXT,
    LevelNo INTEGER,
    ScreenHeight INTEGER,
    ScreenWidth INTEGER,
);

CREATE TABLE TaxGroupLinks (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    LinkType INTEGER,
    LinkTypeOffset INTEGER,
    SeatingArea INTEGER,
    TaxGroup INTEGER,
);

CREATE TABLE TaxGroupsDetail (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AddOn BIT,
    LineNum INTEGER,
    TaxGroupNo INTEGER,
    TaxNo INTEGER,
    TaxOrder INTEGER,
);

CREATE TABLE TaxGroupsHeader (
    Description TEXT,
    TaxGroupNo INTEGER,
);

CREATE TABLE TaxRates (
    Description TEXT,
    Flags1 INTEGER,
    MinVal DOUBLE,
    RoundMethod INTEGER,
    ShiftTaxRate1 DOUBLE,
    ShiftTaxRate2 DOUBLE,
    ShiftTaxRate3 DOUBLE,
    ShiftTaxRate4 DOUBLE,
    TaxNo INTEGER,
    TaxRate DOUBLE,
);

CREATE TABLE TerminalConfig (
    BillManagerCashMediaNo INTEGER,
    BillManagerClerkType INTEGER,
    BillManagerEFTSystem INTEGER,
    BillManagerIP TEXT,
    BillManagerMediaNo INTEGER,
    BillManagerPortNo INTEGER,
    BillManagerPrinterNo INTEGER,
    BillManagerRetrys INTEGER,
    BillManagerTimeout INTEGER,
    BilManagerEFTBillReleaseTimeout INTEGER,
    BusinessDay DATETIME,
    ButtonTheme INTEGER,
    ClerkLogoffAfterSale INTEGER,
    ClerkLogonLoadsTablePlan INTEGER,
    ClerkTimeOut INTEGER,
    CompulsoryTables INTEGER,
    DefaultEFTDevice INTEGER,
    DefaultFloorPlan INTEGER,
    DefaultFunctionBarPage INTEGER,
    DefaultKeyboardLevel INTEGER,
    DefaultPaymentScreenPage INTEGER,
    DefaultPriceLevel INTEGER,
    DefaultSeatArea INTEGER,
    EcrDescription TEXT,
    EcrNo INTEGER,
    EnabledKVs INTEGER,
    EnabledPrinters INTEGER,
    Flags1 INTEGER,
    Flags2 INTEGER,
    Flags3 INTEGER,
    FontSize INTEGER,
    HandHeldQtrScreen BIT,
    HeaderFontSize INTEGER,
    IsMaster BIT,
    JournalFontSize INTEGER,
    KeyGap INTEGER,
    KeyTextFontSize INTEGER,
    KioskTableNo INTEGER,
    LastEndOfDay DATETIME,
    LicenceNo INTEGER,
    LocalApp1 TEXT,
    LocalRange INTEGER,
    Location INTEGER,
    MainMenuKeyboard INTEGER,
    MasterConnectAutoRetrys INTEGER,
    MasterConnectTimeout INTEGER,
    NetWorkInterface TEXT,
    OciusAccountID TEXT,
    OciusAccountNo TEXT,
    OciusUserID TEXT,
    OciusUserPin TEXT,
    OverrideGlobalFlagsReceipt BIT,
    PepperTerminalCode TEXT,
    PosMode INTEGER,
    QSBottomKeyboard INTEGER,
    QSTopKeyboard INTEGER,
    RearJournalFontSize INTEGER,
    RearLCDDisplayType INTEGER,
    ReceiptHeader1 TEXT,
    ReceiptHeader2 TEXT,
    ReceiptHeader3 TEXT,
    ReceiptHeader4 TEXT,
    ReceiptHeader5 TEXT,
    ReceiptPrinter INTEGER,
    RoomSiteID INTEGER,
    SalesModeTimeOut INTEGER,
    ScreenSaver INTEGER,
    ScreenSaverPlanLevel INTEGER,
    ScreenSaverStartTime INTEGER,
    SubTotalFontSize INTEGER,
    TillModel INTEGER,
    VLanNo INTEGER,
);

CREATE TABLE TillRestrictions (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Offset INTEGER,
    RestrictType INTEGER,
    TerminalNo INTEGER,
);

CREATE TABLE TimedEvents (
    Description TEXT,
    DisableOnBusDay DATETIME,
    EndTime DATETIME,
    EventNo INTEGER,
    EventType INTEGER,
    Offset1 INTEGER,
    Offset2 INTEGER,
    StartTime DATETIME,
);

CREATE TABLE TimeRestrictions (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Days INTEGER,
    Description TEXT,
    EndTime DATETIME,
    Offset INTEGER,
    RestrictType INTEGER,
    StartTime DATETIME,
);

CREATE TABLE TrackingMaster (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BillNo INTEGER,
    ClerkForNextPickup INTEGER,
    ClerkLastUsed INTEGER,
    CourseStatus INTEGER,
    Covers INTEGER,
    EFTLockedByECR INTEGER,
    Engineer BIT,
    FailedToStore BIT,
    FirstClerkSoldItem INTEGER,
    IsBackup BIT,
    ItemCount INTEGER,
    LastEcrStored INTEGER,
    LocalTrack BIT,
    Location INTEGER,
    LockedToClerk INTEGER,
    MediaTotal DOUBLE,
    Offset INTEGER,
    OnEcr INTEGER,
    OrderKPStatus INTEGER,
    OrderPrintTime DATETIME,
    SaleSuspend BIT,
    SeatsAssigned TEXT,
    SubTotal DOUBLE,
    TimeBillPrinted DATETIME,
    TimeCreated DATETIME,
    TimeLastStored DATETIME,
    TotalJournalItems INTEGER,
    TrackDesc TEXT,
    TrackFileName TEXT,
    TrackType INTEGER,
    Training BIT,
);

CREATE TABLE UpSellRulesDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    RuleCat INTEGER,
    RuleNo INTEGER,
    RuleOffset INTEGER,
    RuleType INTEGER,
);

CREATE TABLE UpSellRulesHead (
    ChangeRule BIT,
    Description TEXT,
    ItemsFontSize INTEGER,
    MaxItemsToShow INTEGER,
    RuleNo INTEGER,
    SecondsToShow INTEGER,
    TitleFontSize INTEGER,
);

CREATE TABLE USBPortMappings (
    PortNo INTEGER,
    USBPort TEXT,
);

CREATE TABLE WaitingList (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AreaNo INTEGER,
    BillNo TEXT,
    Covers INTEGER,
    CustomerName TEXT,
    DateAdded DATETIME,
    GUID TEXT,
    Notes TEXT,
    PagerID INTEGER,
    PhoneNo TEXT,
    TableNo INTEGER,
);

CREATE TABLE WastageBookDet (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Description TEXT,
    HeaderID INTEGER,
    ModifierFactor DOUBLE,
    ModifierNo INTEGER,
    PluNo INTEGER,
    PriceLevel INTEGER,
    Quantity INTEGER,
    RetailPrice DOUBLE,
    StockQty DOUBLE,
    TotalValue DOUBLE,
    Weight DOUBLE,
);

CREATE TABLE WastageBookHead (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Busdate DATETIME,
    ClerkID INTEGER,
    Comments TEXT,
    ReasonCode INTEGER,
    ReasonDesc TEXT,
);

CREATE TABLE WebOrdersHeader (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AcceptStatus INTEGER,
    AtreemoSendStatus INTEGER,
    CanceledStatus INTEGER,
    ConfirmOnPos INTEGER,
    CurrentTransNo INTEGER,
    Customer INTEGER,
    DeliveryDate DATETIME,
    OrderNo INTEGER,
    OrderStatus INTEGER,
    OrderType INTEGER,
    PrintOrderStatus INTEGER,
    RoomsSendStatus INTEGER,
    StockDeducted BIT,
    TransactionGuid TEXT,
);

CREATE TABLE WebOrdersPayments (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Customer INTEGER,
    MediaNo INTEGER,
    OrderNo INTEGER,
    Takings DOUBLE,
);

CREATE TABLE WIFIAccessPoints (
    Offset INTEGER,
    Password TEXT,
    SSID TEXT,
    Threshold INTEGER,
);
