''' <summary>
''' Keeps the till's on/off global flags as a shared, case-insensitive set of eFlagOptions names
''' mirrored from the GlobalFlags table. GetOption loads the set on first use, and Cache loads it
''' again. BuildTree shows the set as ticks in a tree, and SaveTree reads the ticks back into the
''' set and, on request, rewrites the table from it. The set is always replaced by a newly built one
''' and never edited in place, so a reader holds either the old flags or the new ones, never a
''' mixture.
''' </summary>
Public Class cGlobalFlags
    Inherits cRecordset

    ' The GlobalFlags table holds one row a flag that is on, by its eFlagOptions name.

    ''' <summary>The columns of keys across the main keyboard and the function bar beside it.</summary>
    Public Const KeyboardCols As Integer = 6
    ''' <summary>
    ''' Together with KeyboardCols this gives 6 + 2 = 8 columns across.
    ''' </summary>
    Public Const FunctionCols As Integer = 2

    ''' <summary>
    ''' Nothing until the first GetOption or Cache call. It is ignore-case, so a row whose name
    ''' differs from the member's only in letter case still turns the flag on.
    ''' </summary>
    Private Shared m_colFlags As HashSet(Of String)

    ''' <summary>
    ''' Binds the recordset to the GlobalFlags table and registers its program item as a linked item
    ''' that can be sent.
    ''' </summary>
    Public Sub New()
        MyBase.New("GlobalFlags")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramGlobalFlagDetails, .Description = "Global Flags", .LinkedItem = True, .CanSend = True})
    End Sub

    ''' <summary>
    ''' Uses a recordset of its own, so the row position of the instance a caller is using is left
    ''' alone.
    ''' </summary>
    Private Shared Function Load() As HashSet(Of String)
        Dim colFlags As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim objRs As New cGlobalFlags
        ' If Find returns False, the set stays empty and every flag reads as off.
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                ' Duplicate rows for one name add nothing more, since the set keeps each name
                ' once.
                colFlags.Add(objRs.StringValue("FlagName"))
                objRs.MoveNext()
            Loop
        End If
        ' Closed whether or not any row was found.
        objRs.Close()
        ' Assigned only once fully filled, so a concurrent GetOption never sees a half-built set.
        m_colFlags = colFlags
        Return colFlags
    End Function

    ''' <summary>Reads the flags again, dropping changes not saved.</summary>
    Public Overrides Sub Cache()
        ' Also discards ticks that SaveTree took without saving, since the set is rebuilt from the
        ' table alone.
        Load()
    End Sub

    ''' <summary>True when the flag is on.</summary>
    Public Shared Function GetOption(ByVal eFlag As eFlagOptions) As Boolean
        ' Reading the field once means the Nothing check and the lookup use the same set, even if
        ' another call replaces m_colFlags in between.
        Dim colFlags As HashSet(Of String) = m_colFlags
        If colFlags Is Nothing Then colFlags = Load()
        ' The member's name is the key: eFlagOptions.eCashBack looks up "eCashBack", which also
        ' matches a row holding "ECASHBACK".
        Return colFlags.Contains(eFlag.ToString())
    End Function

    ''' <summary>Lists every flag in the tree, ticked when it is on; each node's Tag is its flag.</summary>
    Public Shared Sub BuildTree(ByVal objTree As CustomControl.TriStateTreeViewEx)
        ' Cleared first, so building twice doesn't list a flag twice.
        objTree.Clear()
        ' GetValues returns members in value order; the members here take implicit values, so this
        ' is declaration order. GetOption loads the set on the first pass if needed.
        For Each eFlag As eFlagOptions In [Enum].GetValues(GetType(eFlagOptions))
            ' Every flag becomes a top-level node, with the enum value boxed in the Tag; SaveTree
            ' relies on that Tag to recognise flag nodes.
            objTree.AddTreeNode(objTree.Nodes, EnumText(eFlag), 0, If(GetOption(eFlag), CustomControl.CheckBoxState.CheckedCheckBox, CustomControl.CheckBoxState.UnCheckedCheckBox), eFlag)
        Next
    End Sub

    ''' <summary>Takes the flags from the tree's ticks; with bSave they are also written to the table.</summary>
    Public Sub SaveTree(ByVal objTree As CustomControl.TriStateTreeViewEx, ByVal bSave As Boolean)
        ' A new set, so flags that were on but are no longer ticked drop out.
        Dim colFlags As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Only top-level nodes are read, which is where BuildTree puts every flag.
        For Each objNode As TreeNode In objTree.Nodes
            ' Nodes whose Tag isn't an eFlagOptions value are skipped. Both the CheckedCheckBox
            ' and the Checked states count as on, and Tag.ToString gives the member name that
            ' GetOption looks up.
            If TypeOf objNode.Tag Is eFlagOptions AndAlso (objTree.GetTreeNodeState(objNode) = CustomControl.CheckBoxState.CheckedCheckBox OrElse objTree.GetTreeNodeState(objNode) = CustomControl.CheckBoxState.Checked) Then colFlags.Add(objNode.Tag.ToString())
        Next
        ' GetOption sees the new flags from here, even when nothing is saved.
        m_colFlags = colFlags
        ' Without bSave the table is untouched and this recordset is not closed.
        If Not bSave Then Return
        ' The table is rewritten from the set: DeleteALL, then one AddNew, SetFields and Update
        ' per ticked flag, so a flag ends up on exactly when its name has a row.
        DeleteALL(String.Empty)
        For Each szFlag As String In colFlags
            AddNew()
            SetFields("FlagName", szFlag)
            Update()
        Next
        ' Closed after the last row is written; with no flags ticked, only the DeleteALL has run.
        Close()
    End Sub

    ''' <summary>
    ''' Only member names are stored, never their values. Adding or reordering members changes just
    ''' the tree's order, and a new member starts off. Renaming a member turns its saved flag off,
    ''' because the old row's name no longer matches.
    ''' </summary>
    Public Enum eFlagOptions
        ''' <summary>
        ''' A VB identifier can't begin with a digit, hence the leading underscore; the stored name
        ''' includes it.
        ''' </summary>
        _028_Total_First_Continue_Menu_Choice
        AllowAmendedTranToBeStartedIfBonuskeyCodeIsPressed
        AllowBroadcasting
        AllowKeyboardEntry
        AllowMixingBarTTracks
        AllowMixingLocatorTracks
        AllowMixingOfTrainingTables
        AllowNewCountDownPluFeature
        AllowReceiptInPrintStream
        AlowLessCountDownLevelOldAPI
        AlwaysPromptSaleItemCode
        Anywhere_SendTransFileCompressed
        Append_Items
        AutoCompleteOpenTransGlobal
        AutoPreviewKitchenReportOnLogOff
        AutoRebootAfterEOD
        AzureSendChunked
        BarcodeIsPluNumber
        BarCodeScanning
        BasketSaleAddMediaNoSigning
        Bill_PrintBillNumber
        Bill_PrintCovers
        Bill_ShowServiceChargeTotals
        BillByBillPrinter
        BillPrintTimeout
        BroadcastStockChanges
        bUpdateTableplanStatusOnTrackOpen
        cAllocateBillNumbersOnTrackmaster
        Cards_CutGratuityOnDuplicateStatement
        CashBackNotCashable
        cGFE_CashBackPre_AuthorisedCard
        CheckForWindowsUpdatesAtEOD
        CLERK_TIME
        ClerkOns_ID
        ClerkOns_Name
        CLOSE_PENDING_SALE_MESSAGE_ON_REPORTS
        ConfirmCoversEntry
        CurrencyConversion_DisplayTotalInSecondCurrency
        DefaultPriceLevelOn_ZeroPriceProducts
        DeleteMasterTabsIfNotOnLocalDB
        DeleteMasterTakeTypeIfNotOnLocalDB
        DeleteMasterTracksIfNotOnLocalDB
        DisableCompulsonsOnly
        DisableKeepAlive
        DisableKeepAliveForWebService
        DisableKeepAliveOnWebServices
        DISABLEKEEPALIVEWEBSERVICE
        DisableKeepAliveWebservices
        disableKPVPassControl
        DisableWebServiceKeepalive
        DisCommsKeepAlive
        DISPLAY_PLU_ALLERGENS_FROM_PLU
        DISPLAY_PRICE_ON_KEYBOARD
        DisplayAllocationRegionOnKitchenPrinter
        DoKitchenPrintBeforeTenderEdit
        Dolphin_ShiftMasterNumberIsZero
        DoNotKeepAliveWebServices
        DontPrintFromMerge
        DontRemoveAmountsOnVoidCorrect
        DontShowCoversSeatsOnJournal
        DrinksExchanges_LiveScan
        e115_AllPluToTransZeroPrice
        e120_HideLoyaltyNumberOnScreen
        e200_AllowNegativeStockWhenMakingPLUs
        e48_DisableCardNoEntry
        e5LoyaltyAdditionalInfoRequired
        eAddCustomerDetailsUsingID
        eAdvancedSKUCountdown
        eAllowAnonymousLedgerDepositReceived
        eAllowBarcodeAdd
        eAllowPriceOverRide
        eAllowRedeemingPointsTwice
        eAllowScanOnSegments
        eAllowTransactionRewind
        eAskToPrintReceipt
        eAuditTrailAssignUserNoOnComo
        eAutoCondiment
        eAutoLoadLoyaltyMedia
        eAutoMixMatch
        eBackupCompulsion
        eBarcodeHouseAccounts
        eBillFooterText
        eBillHeaderText
        eBillRegisteredText
        eBillTempPromotionalText
        eBlockIfNoCustomerID
        eBroadcastLiveSales
        eCashBack
        eChainStoresAreClusters
        eCloudNotifyPort
        eClubcardObfuscatetHotline
        eCompulsoryReceipt
        eCondimentPriceOnKP
        eCondimentsOnSeparateLines
        eConsoleCommsTrace
        eCreateNewPrimarySecondsColumns
        eDataDumpFalsePOS
        eDepositManagement
        eDisableClerkKeyLogoff
        eDisableCoversLine
        eDisableEftPosStayConnected
        eDisableHttpClientKeepAlive
        eDontRecieptCustomerLoyaltyAccountBalance
        eDontSendClerkChangedMsg
        eDontSendGlobalKPToKitchen
        eEFTCashBackFlag
        eEftSendChunked
        eEnableChangeOfBusDateTimedEvents
        eEposIgnoreSSLErrors
        eFlagBillTotalTranslations
        eFreeCashBack
        eFTHoldClerkBackUntilSent
        EFTPosPrintOwnText
        eFTTHoldClerkBackUntilSent
        eFunctionKeysOnChangeScreen
        eHide_Swipe
        eHideEngineerCode
        eHideKeypadHintGiftCardNumber
        eHideLoyaltyPointsTillRoll
        ehideZeroPricedItemsOnFunctionKeyErrorCorrectOrVoidCondiment
        eIgnoreSSLErrors
        eIncludeZeroPriceMixMatchTriggers
        eIngenicoRoomsCorrectPnrDatatype
        eIRCHelpAlertingDoubleSend
        eIRCServerProxy
        eKeepSeparateTrainingTracks
        eKPSPreview
        eKVNoPasschangeUpdateSend
        eLeaveBillOpenOnTableWhenStored
        eLeaveBillOpenOnTabWhenStored
        eLeaveSubTotalsOffReceipts
        eLedgerAccountFinancialDetailsDealerHidden
        eLedgerAccountManagement
        eLegacyRedeemPoints
        eLocationMasterTerminal
        eLogErrors
        eLogFullSchemeXMLs
        eLogicGroupKeypadEntryV1
        eLogRoomsComms
        eLogRoomsCommsDetail
        eLokeSendChunked
        eLoyaltyEmailReceipts
        eManuGroupBasketTracking
        eMewsUseFirstKeyValueAsServiceDeliveredBy
        eMewsUseTypeAsRevenueCenter
        EnableCategoryTaxRates
        ENABLECHUNKING
        EnableDebug
        EnableNegitiveStockLevels
        enableSendToKPsPreview
        eNoZeroPricedModifiersAllowed
        enRoomsWebLogging
        enRoomsWebTracing
        enumAllowManualSeatNumberAssign
        enumMultiplePLUsByRefundAmount
        enumShowStartOrderTableMessage
        eoCustomerLoyaltyDisplayOnCustomerDisplay
        EODsRemoveAccessKey
        EODSwitchesOffClockInBookingStation
        eOffLineComoLoyalty
        eONE_POSLINK_COMMAND_FILE
        eOnlyNumericTables
        eoPrintMemberNumberOnReceipt
        eOption_Flag_3_Off_DisableKeepAliveLoyaltyWebServices
        eOption_Flag_4_3_On_UseChunkedDataLinkLoyaltyCalls
        eOptionDisableKeepAliveOnWebServices
        eOptionNoKeepAlives
        eOptionSendChunked
        eOptionSendDataWebServicesInChunks
        eOTSCompulsoryReceipt
        ePendingSalesFlag
        ePlaytechDebugFile
        ePlaytechNeonDoNotAccessDB
        ePlaytechProfileStateMachine
        ePosGlobalsRemoteEcrNo
        EposLedgerSettlementManualEtry
        ePrintBillNoAtKP
        ePrinterTextReplacesHeaderText
        ePrintLoyaltyHistoryPrompt
        ePrintReceiptOnCondimentChange
        ePrintTotalsOnFirst
        ePrintZeroQtyLines
        ePrnControl_PrintBold_Alt_SiteFlag
        ePrnControl_PrintBold_When_Condiment
        ePrnControl_PrintDblH_Alt_SiteFlag
        ePrnControl_PrintDblH_When_Condiment
        ePrnControl_PrintDblW_Alt_SiteFlag
        ePrnControl_PrintDblW_When_Condiment
        ePrnControl_PrintInRed_When_Condiment
        ePrnControl_PrintRed_Alt_SiteFlag
        ePrnControl_PrintRed_OnRefund
        ePutConnectionInSecureMode
        eQueueFunctionsForIR
        eRandomiseUDPMulticast
        eReceiptFooterText
        eReceiptHeaderText
        eReceiptPromotionalText
        eRegisteredSiteText
        eRemoveVoidFromInterval
        eRemoveZeros
        eRequireMasterTerminalToEnterFastService
        eRoomsConvertAccentsToCaps
        eRoomsUseLogging
        eRoundTaxPerLine
        eSearch
        eSearchType_ID
        eSeatAreaTaxRates
        eSelectCardType
        eSendDataChunked
        eShowCashierOnChitHeader
        eShowChangeAfterPayment
        eShowCustomerCreditAllowance
        eShowCustomerDebitsCredits
        eShowOldLedgerNumber
        eShowOpTimeOnReceipts
        eShowToggleGiftCardCaption
        eSoftCashDrawer
        eSoundOnTrackChange
        eSplitBillTracking
        eStockNetLedgerNumericCustNo
        eSwipeCardinPluWhereAppropriate
        eTaxInclusivePricing
        eThrowExceptions
        eTrackChange
        eUseBillLodge
        eUseBillLodgeOff
        eUseBridgePos
        eUseCKOUTDateForPostDate
        eUseCurrencyFeed
        eUseFastJournalUpdate
        eUsePosLinkEOD
        eUseRedirect
        eUseTableDescriptions
        eWebOrderCustomerOnReceipt
        eWebOrderInformationOnReceipt
        eWebOrderPhoneOnReceipt
        FileImportDisableExpect100Continue
        fl_CondimentsToFollowCommon
        fl_Hide_Trans_Desc_On_KP
        fl_Kitchen_Grp_CondimentsgroupedUnderLine
        fl_Kitchen_Grp_PrintGroupedLine
        fl_Kitchen_OnlyPrintKPBill_Engineer
        fl_Kitchen_OnlyPrintKPBill_Training
        fl_Kitchen_OnlyPrintKPBill_Wastage
        fl_Kitchen_PrependCourseNumber
        fl_KitchenPrint_ShowRunNo
        fl_KV_Cover_Bold
        fl_PrepentCourseNumber_ForceOrderInDescendingCourses
        fl_WastageSettings_NoKPorKV
        FLAG_GENERAL101_CLOSE_WEB
        FLAG_GENERAL105_SEND_CHUNKED
        FLAG_MASTER_LEVEL2_LISTS_PRIMEALEX
        FLAG_MASTER_LEVEL2_LISTS_PRIMELOCAL
        FLAG_MASTER_LEVEL2_LISTS_PRIMEUNPAID
        FlagKeyPadSpecials
        FlagPosWideValue
        FLG_MEWS_GET_SERVICES
        FLG_MEWS_LAST_ACTIVITIES
        FlgOptCONCATCONSOLIDATIONS
        FlgOptCONDSTONEWGROUP
        FlgOptCONSOLIDATEKPKV2CONDSINCLUDE
        FlgOptDoNotPrintAtBill
        FlgOptDoNotPrintAtCovers
        FlgOptDoNotPrintAtTable
        FlgOptPrintKPsWithWastage
        FlgOptPrintSpacesAboveWith
        FlgOptTicketTypesToPrint
        FlgOptWantDeliveryLocationPrinting
        FloatTrackForInforOrderNosFromExternalSystems
        ForceNetwork
        ForceSendPendingSales
        General_CalcExtraVatOnOffer
        General_EnableReceiptTrackName
        General_FormatBillNo
        General_FormatBillTotals
        General_FormatCovers
        General_PrintDayTimeInsteadOfClerk
        General_ShowCoversWhenZero
        General_ShowTakings
        General_ShowTotalsWhenZero
        General_SortItemsByType
        GetCustomerAddToTransToFirstCard
        GetStockLinkUpdateAllSites
        gf_Gamma_Use_Cache
        gf_Gamma_Use_Proxy
        gfWebReqSendChunked
        GiftCardDoNotMaskCard
        GivexPointsWithAllLines
        glWelcomeDebug
        glWelcomeTestMode
        GRATUITY_UNMODIFIED
        HANDHELD_UNLOCK_STANDARD_KEYBOARD
        HAS_BICYCLES
        HEADER_CLERK_DETAILS
        HIDE_ZERO_PRICE_PLUS_IN_ADD_ORDER
        HidePaymentNewJECRFlag
        HidePointValuesReceipt
        HMQLiveProdPlayTech
        HMQNoAuthorise
        IgnoreCondimentValue
        IRC_ClerkMaintenance
        IRC_ReplyPort
        IRCBroadcastDelay
        IssueSalesReceiptNotSignedOn
        kDISABLEKEEPALIVEONWEBSERVICES
        kFTSLocTab
        kFTSLocTable
        kFTSLocTill
        KpPrintBillNo
        KPPrintCondBold
        KPPrintCondDblHeight
        KPPrintCondDblWidth
        KPPrintCondRed
        KPPrintNormalBold
        KPPrintNormalDblHeight
        KPPrintNormalDblWidth
        KPPrintNormalRed
        kSENDDATAINCHUNKSONWEBSERVICES
        kTabAutoAssign
        kTableAutoAssign
        kTillAutoAssign
        kTrackMasterUsePrimaryMastersCache
        KvShowCustomerOccupancy
        KvShowWebOrderPhone
        LastPopItem
        Loyalty_PrintLoyaltyDetailsOnReceiptOnlyIfValuesAwarded
        Loyalty_UsePointsAdds
        MaxPriceReplayGoesToKP
        MediaOnlyIfSomeItemsSold
        mEnableUDPResponse
        Money_Print_Delimiters
        Money_Printed_Zeros
        MustBeInPayModeToFireGiftCards
        NewPayments_SendTransactionSales
        NewScanDoesntClerkOff
        NoCurrencyOnLines
        NoKeepAlives
        OPT_ApplyTaxByAppName
        OPT_LineVatPriceLevel
        OPT_VatApplyToDiscount
        optCashBalanceResetsWeighments
        optCashDec_EODFloatCash
        optHideJournalTotal
        OptHospitalAreaPlaner
        OptionLocalLan
        OptOutKitchenPrinter
        optPendingSalesInBackground
        OptWidebodyPrint
        OverwriteLoyaltyID
        PackageRatesPassword
        PackageRatesUsername
        PERPOSETAXRATES
        Playtech_NeonHosp_SendNonZeroPrices
        PlaytechLogPasswords
        PlaytechLogUserNames
        PlaytechNeonHosp_UseNonStaging
        PlaytechNeonUseStagingCashDeskID
        PlaytechNeonUseStagingCasinoID
        PLU_SENDGT1ASGT2
        PLUIgnoreZeroPriceFlag
        POSLINK_CONDIMENTPRICE_EQUALTO_SALEPRICE
        PostWithContentLength
        Print1KPCondimentOver1
        Printing_PrintClerkNameOnBill
        Printing_PrintHereServerReceiptHeader
        Printing_UseReceiptRefAsBarCode
        PrintOnlyKPQTYOver1
        PrintTicketCounterOnLabels
        psr_useadvancedbalancesOn
        RealTimeKVSend
        Receipt_PrintBillNumber
        Receipt_PrintCovers
        Receipt_ShowAgeRestriction
        Receipt_ShowServiceChargeTotals
        RedeemMaxBalAvailableNoPromptNw
        RemoveNewLine
        ResendTerminalBroadcast
        ReStartBioMetricsAtEOD
        ReturnToFirstKeyboardOfLevelOnBackButton
        RunChkDskAtEOD
        SaleTrackForInforOrderNosFromExternalSystems
        SCROLLLISTTOLAST
        SendAsChunkedEncoding
        SendChunked
        SendDataInChunksOnWebServices
        SendFilesToMaster
        SendRequestStreamChunked
        SendRevenueTotals
        SendWebServeceDataInChunks
        ShowAdjustedTimesOnReceipt
        ShowBillNoReceipt
        ShowCorrectionsInRed
        ShowDateOnHeader
        ShowFullTillRollNoOnItems
        ShowKPPreview
        ShowPepperPointsBalance
        ShowPLUStockCountDownSelectFromDescriptions
        ShowPointsBalance
        ShowPointsInTotalAtEndOfTransaction
        ShowSurchargeBillNo
        ShowTillRollNoOnHeader
        SmartPriceAdjustment_AdjustPrice
        Spends1Pt
        STBykdsLoggingToFile
        Stock_CountDown
        StopClerkDallasUpdates
        StopClerkRestrictionsOverwritten
        StopClerkSwipeCardUpdates
        SubTotalWithBillLodging
        Suffix
        SyncTime
        SyncWithTimeServer
        Tables_NotUsedSchemeExcludeFromSales
        Tables_ShowPlanDescription
        TableTrackForInforOrderNosFromExternalSystems
        TaxAdjustTaxRate
        TaxDefIncTaxRate
        ThankQBasketLevelDisc
        ThankQBasketLevelRedeem
        TOBACCO_RELIEF
        TrackResetAllowOverWrite
        TrackStore_ForceGenerate_XEJ_Update
        TranTaxModeNetGross
        UseGlobalSignOnNumbers
        UseKitchenOnline
        UseNewMenu
        VoucherSignOnCheck
        WastageGoesToKP
        Web_Service_Disable_KeepAlive
        WebServiceSendChunk
        WebServSendInChunks
        WigleyDepartment
    End Enum

End Class
