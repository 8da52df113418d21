Public Class cFunctions
    Inherits cRecordset

    ''' <summary>Function types a clerk need not be signed on for.</summary>
    Private Shared ReadOnly m_arrNoSignOn() As FunctionKey = {FunctionKey.eNoFunction, FunctionKey.eClerkLogon, FunctionKey.eExit, FunctionKey.kcExitMode,
        FunctionKey.eTerminalLock, FunctionKey.eLockTerm, FunctionKey.frkLockTerminal, FunctionKey.eLocksCreen, FunctionKey.eTimeAttendance,
        FunctionKey.eTALogonLogoff, FunctionKey.eTABreakInBreakOut, FunctionKey.eEmployeeClocking, FunctionKey.eBreakInOut, FunctionKey.eBackspace,
        FunctionKey.eNumber0, FunctionKey.eNumber00, FunctionKey.eNumber1, FunctionKey.eNumber2, FunctionKey.eNumber3, FunctionKey.eNumber4,
        FunctionKey.eNumber5, FunctionKey.eNumber6, FunctionKey.eNumber7, FunctionKey.eNumber8, FunctionKey.eNumber9, FunctionKey.eShutDownPC,
        FunctionKey.ePCReboot, FunctionKey.eHelpCall, FunctionKey.eMinimizeApp, FunctionKey.eRemoteSupport, FunctionKey.eRemoteAssistance,
        FunctionKey.eMag_Dallas_Key, FunctionKey.eChangeLanguage, FunctionKey.eBrightness, FunctionKey.eEcrStatusView}

    ''' <summary>Function types that may be used while a wastage entry is open.</summary>
    Private Shared ReadOnly m_arrWastage() As FunctionKey = {FunctionKey.eEnterWastage, FunctionKey.eViewWastageRecord, FunctionKey.eEnterQty,
        FunctionKey.eErrorCorrect, FunctionKey.eVoidTran, FunctionKey.eBackspace, FunctionKey.eKeyboard, FunctionKey.ePageSelectKeyboard, FunctionKey.eKBBack,
        FunctionKey.ePLUInfo, FunctionKey.ePluSearch, FunctionKey.eManualPluEntry, FunctionKey.eManualBarCodeEntry, FunctionKey.ePrefixPLU,
        FunctionKey.eSuffixPLU, FunctionKey.eCondListNext, FunctionKey.eCondListOK, FunctionKey.eCondListPrev, FunctionKey.eExit, FunctionKey.kcExitMode,
        FunctionKey.eOperatorLogoff, FunctionKey.eClerkLogon, FunctionKey.eNumber0, FunctionKey.eNumber00, FunctionKey.eNumber1, FunctionKey.eNumber2,
        FunctionKey.eNumber3, FunctionKey.eNumber4, FunctionKey.eNumber5, FunctionKey.eNumber6, FunctionKey.eNumber7, FunctionKey.eNumber8, FunctionKey.eNumber9}

    ''' <summary>The condiment list keys, whose key offset is the function type itself.</summary>
    Private Shared ReadOnly m_arrCondimentKeys() As FunctionKey = {FunctionKey.eCondListPrev, FunctionKey.eCondListNext, FunctionKey.eCondListOK}

    Private Shared ReadOnly m_objCache As New cTableCache(Of cFunctionsRec)(Function() New cFunctions, Function(objRec) objRec.m_lFunctionNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("Functions")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramFunctions, .Description = "Functions", .SetupForm = "frmFunctions", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "FunctionNo"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The function record of a function key's number, Nothing when there is none.</summary>
    Public Function FindCache(ByVal lFunctionNo As Long) As cFunctionsRec
        Return m_objCache.Find(lFunctionNo)
    End Function

    ''' <summary>Every function record of the type, by number.</summary>
    Public Function GetFunctionsFromType(ByVal eType As FunctionKey) As ArrayList
        Return New ArrayList(m_objCache.Items.Values.Cast(Of cFunctionsRec).Where(Function(objRec) objRec.m_eFunctionType = eType).ToList())
    End Function

    ''' <summary>The first function record of the type, Nothing when there is none.</summary>
    Public Function FindFunctionByType(ByVal eType As FunctionKey) As cFunctionsRec
        Return m_objCache.Items.Values.Cast(Of cFunctionsRec).FirstOrDefault(Function(objRec) objRec.m_eFunctionType = eType)
    End Function

    ''' <summary>
    ''' What a function type is: its description (its name in words) and its key-flag class, the
    ''' FunctionFlags class named after it. Every type may be used on the programming and reports screens.
    ''' </summary>
    Public Function GetFunction(ByVal eType As FunctionKey) As cFunctionKeyTypes
        Dim objType As New cFunctionKeyTypes
        objType.m_eFunction = eType
        objType.m_szDescription = EnumText(eType)
        objType.m_bProgramming = True
        objType.m_bReportsScreen = True
        ' Each name the type goes by (one meaning under several names shares a value) may name its class.
        Dim arrNames = [Enum].GetNames(GetType(FunctionKey)).Where(Function(szN) CType([Enum].Parse(GetType(FunctionKey), szN), FunctionKey) = eType).Select(Function(szN) "c" & System.Text.RegularExpressions.Regex.Replace(szN, "^e(?=[A-Z])", String.Empty)).ToList()
        Dim objClass As Type = GetType(FunctionFlags.cBaseFunctionFlags).Assembly.GetTypes().FirstOrDefault(Function(objT) objT.IsSubclassOf(GetType(FunctionFlags.cBaseFunctionFlags)) AndAlso arrNames.Contains(objT.Name, StringComparer.OrdinalIgnoreCase))
        If objClass IsNot Nothing Then objType.m_objFlagClass = CType(Activator.CreateInstance(objClass), FunctionFlags.cBaseFunctionFlags)
        Return objType
    End Function

    ''' <summary>What the function of a function key's number is, Nothing when the number has no function.</summary>
    Public Function GetFunctionFromOffset(ByVal lFunctionNo As Long) As cFunctionKeyTypes
        Dim objRec As cFunctionsRec = FindCache(lFunctionNo)
        If objRec Is Nothing Then Return Nothing
        Return GetFunction(objRec.m_eFunctionType)
    End Function

    ''' <summary>True unless the function key's function needs a clerk signed on (a number with no function needs none).</summary>
    Public Function MustBeSignedOn(ByVal lFunctionNo As Long) As Boolean
        Dim objRec As cFunctionsRec = FindCache(lFunctionNo)
        Return objRec IsNot Nothing AndAlso Not m_arrNoSignOn.Contains(objRec.m_eFunctionType)
    End Function

    ''' <summary>Whether a key may be used during a wastage entry: PLUs and other keys may, function keys only of the wastage types.</summary>
    Public Function AllowedInWastageMode(ByVal objKey As CustomControl.KeyboardControl.cButton) As Boolean
        If objKey.KeyType <> CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunctionKey Then Return True
        Dim objRec As cFunctionsRec = FindCache(objKey.KeyOffset)
        Return objRec IsNot Nothing AndAlso m_arrWastage.Contains(objRec.m_eFunctionType)
    End Function

    ''' <summary>Lists the function keys (number, description) in a ListView or ListBoxEx; every function key may go on any screen.</summary>
    Public Sub InitListView(ByVal objList As Object, ByVal eScreenType As ScreenType)
        StartList(objList)
        For Each objRec As cFunctionsRec In m_objCache.Items.Values
            AddListItem(objList, objRec.m_lFunctionNo, objRec.m_szDescription)
        Next
    End Sub

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        For Each objRec As cFunctionsRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.m_szDescription, objRec.m_lFunctionNo)
        Next
    End Sub

    ''' <summary>
    ''' Lists every function type for the function screen, which lays out no columns of its own: column 1 the
    ''' type's value, 2 its name (the screen's search column); ItemData its value, ItemData2 its cFunctionKeyTypes.
    ''' </summary>
    Public Sub InitFunctionTypesListView(ByVal objList As CustomControl.RoundedListview)
        StartList(objList, True)
        For Each eType As FunctionKey In [Enum].GetValues(GetType(FunctionKey)).Cast(Of FunctionKey).Distinct()
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            Dim objType As cFunctionKeyTypes = GetFunction(eType)
            objItem.SetItem(1, 1, CInt(eType))
            objItem.SetItem(2, 1, objType.m_szDescription)
            objItem.ItemData = CInt(eType)
            objItem.ItemData2 = objType
            objList.AddItem(objItem)
        Next
    End Sub

    ''' <summary>Lists the page keys (their ePageKeys value, named) in a ListView or ListBoxEx.</summary>
    Public Sub InitPageKeys(ByVal objList As Object)
        StartList(objList)
        For Each eKey As ePageKeys In [Enum].GetValues(GetType(ePageKeys))
            AddListItem(objList, eKey, EnumText(eKey))
        Next
    End Sub

    Public Sub InitPageKeysCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(ePageKeys))
    End Sub

    ''' <summary>Lists the condiment list keys (their function type, named) in a ListView or ListBoxEx.</summary>
    Public Sub InitCondimentKeys(ByVal objList As Object)
        StartList(objList)
        For Each eKey As FunctionKey In m_arrCondimentKeys
            AddListItem(objList, eKey, EnumText(eKey))
        Next
    End Sub

    Public Class cFunctionKeyTypes

        Public m_bIsToggleKey As Boolean
        Public m_bNeedsCurrentTransaction As Boolean
        Public m_bProgramming As Boolean
        Public m_bReportsScreen As Boolean
        Public m_szDescription As String = String.Empty
        Public m_eFunction As FunctionKey
        ''' <summary>The key-flag class of the function type (its options on the function screen), Nothing when it has none.</summary>
        Public m_objFlagClass As FunctionFlags.cBaseFunctionFlags

    End Class

    Public Enum FunctionErrorTypes
        ResultOK
        ResultError
    End Enum

    Public Enum eFileTypes
        eAutoDis
    End Enum

    Public Enum ePageKeys
        eDown = 1
        eNextPageKey = eDown
        ePage1 = 24
        ePage10 = 3
        ePage11
        ePage12
        ePage13
        ePage14
        ePage15
        ePage16
        ePage17
        ePage18
        ePage19
        ePage2
        ePage20
        ePage21
        ePage3
        ePage4
        ePage5
        ePage6
        ePage7
        ePage8
        ePage9
        ePrevPageKey = 2
        eUp = 2
        namExit = 25
        NextPage = eDown
        PreviousPage = eUp
        PrevPage = eUp
    End Enum

    ''' <summary>The kinds of function key (a function record's FunctionType); eNoFunction is none.</summary>
    ' Names the callers give one function type share its value. 003 writes two as numbers, as key offsets
    ' that name a function type: 1 clerk logon (the "Sign On Now ?" key), 13 exit mode.
    Public Enum FunctionKey
        eNoFunction
        FK_EXTRA_CHARGE = 90
        OPTION_138 = 196
        OPT_141 = 117
        PageDown = 4
        PageUp
        PluNote_btn = 153
        SetTerminalKPsEnabled = 221
        SetTerminalKVsEnabled = 220
        StoreTableorTab = 9
        eAccessTeamviewer
        eAddBarCode
        eAddCustomer
        eAddGiftCard = 283
        eAddLoyaltyPoints = 14
        eAddMember
        eAdjustmentsSelect = 222
        eAllocateBiometricDevice = 17
        eAllocateClerkPin
        eAllocatePLUToKeyboard
        eAllocateTrackPickupCard
        eAutoSetPrinterGroup
        eBackspace
        eBackupProgram
        eBackupSQLDatabase
        eBillNumber
        eBillPayments
        eBreakInOut
        eBrightness
        eBuzzPager
        eCaptureCreditCardDetails
        eCashDeclaration
        eCashback
        eChangeDefaultKeyboard
        eChangeLanguage
        eChangePrintGroup
        eChangeQuickServiceLayout
        eChangeTrackOwner
        eCharityDonation
        eCheckCashLessBalance
        eCheckGiftCardBalance
        eCheckLoyaltyPoints
        eCheckStockBalance
        eClearAllSalesData
        eClearAllTracks
        eClerkLogon = 1
        eClerkMessages = 46
        eCommideaLogOut
        eCommideaReport
        eCommideaStayOffline
        eCommideaUpdateApp
        eComp
        eCondListNext
        eCondListOK
        eCondListPrev
        eCustomerTransactions
        eCustomerValidation
        eDRSPaidOut
        eDeductEmployeeBalance
        eDeleteAllPlus
        eDepositTaken
        eDisableTimedEvents
        eDisplayItem
        eDisplayNewOrdersCount = 226
        eDoNotAllowPast12am = 64
        eDutchBill
        eEFTInfo
        eEcrStatusView
        eEditPLU
        eEditSeatingAreaPrinterRedirect
        eEditTablePlan
        eEditTerminalConfig
        eEmailReport
        eEmployeeClocking
        eEmployeeInfo
        eEmployeeRewards
        eEnableDisableTable
        eEndOfDay
        eEndOfSession
        eEnterCashLift
        eEnterCovers
        eEnterFloatAmount
        eEnterPaymentCode
        eEnterQty
        eEnterWastage
        eErrorCorrect
        eExit = 13
        eExternalAPIFunction = 87
        eExternalAllergens
        eExternalOrder
        eExtraCharge
        eGetProgramFromStockNet
        eGetStockNetTillUpdates
        eHelpCall
        eHideItem
        eHoldResume
        eHoldTable
        eHotelCheckRoomBalance
        eHotelEnterRoomNo
        eInitRemoteConnection
        eInstantKPMessage
        eIntelligentMedia
        eIntervalDrinks
        eJoinTables
        eJournalItemInfo
        eKBBack
        eKPRedirect
        eKVCourseAway
        eKVRedirect
        eKVTicketInfo
        eKeyboard = 13
        eKioskAdmin = 111
        eLaunchApplication
        eLedgerSettlement
        eLinkCheckedCustomer
        eListPlayLinkCheckins
        eLoadBusinessSheet
        eLockTerm
        eLocksCreen = eLockTerm
        eLoyalty = 119
        eLoyaltyCustomerSearch
        eMag_Dallas_Key
        eMakeBackupAMaster
        eManualBarCodeEntry
        eManualPluEntry
        eMediaIntelligent
        eMinimizeApp
        eMobileNumber
        eMoveTable
        eNextSeat
        eNextTable
        eNoSale
        eNoServiceChange
        eNumber0
        eNumber00
        eNumber1
        eNumber2
        eNumber3
        eNumber4
        eNumber5
        eNumber6
        eNumber7
        eNumber8
        eNumber9
        eNutritionInfo
        eOnAccount
        eOpenTab
        eOpenTable
        eOpenTrackWithCode
        eOperatorLogoff
        ePAXReport
        ePCReboot
        ePLUDisabled
        ePLUInfo
        ePLUOptions
        ePLUShift
        ePLUStockQty
        ePageSelectKeyboard
        ePagerNumber
        ePaidIn
        ePaidOut
        ePaperFeed
        ePaySenseReport
        ePaymentScreen
        ePlayLinkTimeBookings
        ePluSearch
        ePreBookedTransaction
        ePrefixPLU
        ePresetMedia
        ePresetTender
        ePresetTrackPickup
        ePriceCheck
        ePriceLevelChange
        ePriceOverride
        ePrintBill
        ePrintLabels
        ePrintProgram
        ePrintReceipt
        ePrintReceiptWithTemplate
        ePrintReport
        ePrintSpooler
        ePrintStockCount
        ePrintVoucher
        ePriorityOrder
        eQuickKPSend
        eQuickTicketPrint
        eReOrder
        eRecallTransaction
        eReceiptHistory
        eReceiptOnOff
        eRedeemLogicGroupVoucher
        eRedeemReceiptVoucher
        eRedeemWebVoucher
        eRefund
        eRefundTransaction
        eRemoteAssistance = 196
        eRemoteSupport = 196
        eReprintEFTReceipt
        eResBookingInfo
        eResendFourthExport
        eReservationWalkIn
        eResetStockCountDown
        eResetTrackLocks
        eRestoreProgram
        eResumeSale
        eSagePayReport
        eSeatView
        eSeatingArea
        eSeatingAreaDefaultKeyboard
        eSellOneOfEachPLU
        eSendLogo
        eSendOffLineTransactions
        eSendProgramToStockNet
        eSendTransferSales
        eServiceEFTReport
        eSetClerkSettings
        eSetDateAndTime
        eSetExchangeRates
        eSetLogicGroupLoyaltyID
        eSetPluStockQty
        eSetTerminalKDSEnabled
        eSetTerminalKPKVEnabled
        eShowAdjustments
        eShowEmployeeRewards
        eShowRewards
        eShowVariants
        eShowWebOrders
        eShutDownPC
        eSplitBill
        eStockLinkEndOfDay
        eStockLinkEndOfSession
        eStockTaking
        eStoreControlledTable
        eStoreTableorTab
        eStoreTransactionCode
        eSuffixPLU
        eSuspendSale
        eTABreakInBreakOut = eBreakInOut
        eTALogonLogoff = eEmployeeClocking
        eTableFoodWaitingTime = 239
        eTableInfo
        eTablePlan
        eTablePlanLevel
        eTablePlanNextLevel
        eTablePlanPrevLevel
        eTableReservationKeyboard
        eTaxShift
        eTerminalLock = eLockTerm
        eTerminalRestrictions = 248
        eTimeAttendance
        eTips
        eTrackInfo
        eTrackNumber
        eTrackSpend
        eTrackSpendLimit
        eTransactionName
        eTransferClerkLock
        eTransferPOSSales
        eTransferTable
        eUpdateRearImages
        eUpdateSoftware
        eUpdateTableStatus
        eVerifonePointReport
        eVerifyCustomer
        eViewCurrentPlayLinkGuests
        eViewDeposits
        eViewInStoreOrders
        eViewKioskOrders
        eViewKitchenOrders
        eViewLedgers
        eViewReceipts
        eViewTableBookings
        eViewTracks
        eViewWaitingList
        eViewWastageRecord
        eVoidTran
        eWebBrowser
        eWorldPayConfig
        eWorldPayReport
        entCashDec = eCashDeclaration
        fPLUShift = ePLUShift
        fRewards = eShowRewards
        frkLockTerminal = eLockTerm
        kcExitMode = 13
    End Enum

    ''' <summary>The keyboard setup screens; the forms' names and the setup's names for one screen share its value.</summary>
    Public Enum ScreenType
        _Unknown
        BackOffice
        BatchReports
        EposKeys
        Functions
        Keyboards
        MainMenuOptions
        ManagerScreens
        QuickServiceKeyboard
        SalesGroups
        ScreenTypeKeybGroup
        SingleMenu
        stGeneralKeyb
        SystemLastScreen
        SystemSettings
        eBackoffice = BackOffice
        eReportsKeyboard = BatchReports
        eMainMenuKeyboardSetup = MainMenuOptions
        Program = SystemLastScreen
    End Enum

End Class
