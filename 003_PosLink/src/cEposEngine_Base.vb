' Turns a pressed keyboard button into a POS action and reports the result. HandleKey logs the
' press, counts nesting and pauses the inactivity timer, checks key security (with an optional
' clerk override), then dispatches by key type to the matching action method. From the
' KEYRETURN_STRUCT it gets back, it writes any journal text and shows or logs any message.
' Macro_Keyaction sends each macro line back through HandleKey, so calls can nest and the shared
' m_lHandleKeyCount holds the current depth. GetEnquiryType maps a report offset type to an
' enquiry screen type, and ProgramOptionsManager_Keyaction forwards to Program_Keyaction.
Imports EposDatabase
Imports System.Xml.Serialization
Imports System.Data.SqlClient

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Handle the key
    ''' </summary>
    ''' <param name="objJournal"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="objKey"></param>
    ''' <param name="bFromMacro"></param>
    ''' <param name="objKeyboard"></param>
    ''' <param name="bFromKeySim"></param>
    ''' <param name="szKeypadValue"></param>
    ''' <param name="exItemData"></param>
    ''' <param name="bUnattended"></param>
    ''' <param name="objRearDisplay"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HandleKey(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objKey As CustomControl.KeyboardControl.cButton, bFromMacro As Boolean, ByRef objKeyboard As CustomControl.KeyboardControl, _
                              bFromKeySim As Boolean, szKeypadValue As String, exItemData As String, ByVal eReaderType As cKeyboardWedge.ReaderTypes, ByVal bUnattended As Boolean, objRearDisplay As cRearDisplay, _
                              ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

        ' K starts as an OK result with empty text. Key types whose case never assigns K
        ' (TablePlanViews, Engineer) and keys refused by security return this value unchanged, so
        ' nothing is shown for them afterwards.
        Dim K As KEYRETURN_STRUCT = New KEYRETURN_STRUCT()
        Dim szMsgBoxTitleText As String
        Dim bAllowed As Boolean

        K.iRetCode = eNumRetCode.ResultOK
        K.szText = String.Empty

        ' A missing key returns before the debug log, the counter and the timer change. The
        ' Finally block below therefore never runs for it, and the count is never decremented
        ' without first being incremented.
        If objKey Is Nothing Then
            K.iRetCode = eNumRetCode.ResultError
            K.szText = cUsrTxt.Txt("KEY IS NULL")
            Return K
        End If

        LogDebug(objJournal, objTrans, objKey, String.Empty)

        ' The count goes up and the inactivity timer is switched off before the Try, so the
        ' Finally always undoes both. A macro line's nested HandleKey raises the count to 2 while
        ' it runs.
        m_lHandleKeyCount += 1
        InactiveTimerEnabled = False
        Try

        bAllowed = True

        ' With no clerk security options loaded, the level stays 0, and that is the level
        ' SecurityPermitted is tested against.
        Dim iSecurityLevel As Integer = 0
        Dim bIsManagerPermitted As Boolean
        Dim objKeyEventArgs As New PosLinkKeyEventArgs
        objKeyEventArgs.FromMacro = bFromMacro

        If gblOptions.objClerkSecurity IsNot Nothing Then
            iSecurityLevel = gblOptions.objClerkSecurity.m_lSecurityLevel
        End If

        ' A clerk flagged as EngineerClerk skips the per-key security test entirely. With no
        ' current clerk the flag stays False.
        If objCurrentClerk IsNot Nothing Then
            Dim lClerkID As Long = objCurrentClerk.ClerkID
            bIsManagerPermitted = objCurrentClerk.EngineerClerk

        End If

        'engineer level clerks always have acces
        If objKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Engineer Then
            bIsManagerPermitted = True
        End If

        ' With the GX licence product every key is treated as permitted, whatever the clerk or key
        ' settings.
        If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.GX Then
            bIsManagerPermitted = True
        End If

        ' The check applies only when nothing above granted access, the key has security enabled,
        ' and the current level fails it. The override prompt then returns a clerk security
        ' record, and that record's level is tested against this same key. If it passes, the
        ' overriding clerk is recorded in the event args for the action methods to use. If it
        ' fails or is cancelled, bAllowed stays False and K stays the empty OK result, so the
        ' press does nothing and shows nothing.
        If bIsManagerPermitted = False Then
            If objKey.SecurityEnabled Then
                If Not objKey.SecurityPermitted(iSecurityLevel) Then
                    bAllowed = False
                    Dim objCSOR As cClerkSecurityOverrideResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You are not permitted to access this key"), bUnattended, objTrans, False)
                    If objCSOR.m_objClerkSecurity IsNot Nothing Then
                        If objKey.SecurityPermitted(objCSOR.m_objClerkSecurity.m_lSecurityLevel) Then
                            bAllowed = True
                            objKeyEventArgs.SecurityClerkOverride = objCSOR.m_lClerkUsed
                        End If
                    End If
                End If
            End If
        Else
            bAllowed = True
        End If


        If bAllowed = True Then
            Dim dtStarted As Date = Date.Now
            ' Every key except the two function key types closes any journal selection mode first.
            ' Function keys leave the selection in place.
            If (objKey.KeyType <> CustomControl.KeyboardControl.cButton.enumKeyTypes.FunctionKey And objKey.KeyType <> CustomControl.KeyboardControl.cButton.enumKeyTypes.FunctionKeyReadOnly) Then
                If m_objJournalSelectMode.m_eMode <> EnumJournalSelectMode.None Then
                    HandleJournalSelectModeChange(objJournal, EnumJournalSelectMode.None, objTrans)
                End If
            End If
            Select Case objKey.KeyType
                ' Before opening the program, the program key resets the stored list and offset
                ' view state: sort column 0 ascending, selection and top row 0, and no filter.
                ' Each program therefore opens at the top, sorted ascending and unfiltered.
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Program
                    m_objPluSelectMode.Reset(objJournal)
                    m_Prog_ListSortCol = 0
                    m_Prog_ListSelectedIndex = 0
                    m_Prog_ListTopIndex = 0
                    m_Prog_ListSortOrder = CustomControl.RoundedListview.RoundedListViewItem.eSortOrder.Ascending
                    m_Prog_OffsetSortCol = 0
                    m_Prog_OffsetSortOrder = CustomControl.RoundedListview.RoundedListViewItem.eSortOrder.Ascending
                    m_Prog_OffsetSelectedIndex = 0
                    m_Prog_OffsetTopIndex = 0
                    m_Prog_FilterField = String.Empty
                    m_Prog_FilterVal = Nothing
                    ' The key's offset is cast straight to a program option, so the offset value
                    ' chooses which program opens.
                    K = Program_Keyaction(objJournal, objTrans, CType(objKey.KeyOffset, cProgramItems.enumProgramOptions), objKeyboard, bFromMacro, _
                                          m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.SendDataToPOS
                    m_objPluSelectMode.Reset(objJournal)
                    K = ProgramSendData_Keyaction(objJournal, objTrans, CType(objKey.KeyOffset, cProgramItems.enumProgramOptions), objKeyboard, bFromMacro, _
                                          m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.GetDataFromPOS
                    m_objPluSelectMode.Reset(objJournal)
                    K = ProgramGetData_Keyaction(objJournal, objTrans, CType(objKey.KeyOffset, cProgramItems.enumProgramOptions), objKeyboard, bFromMacro, _
                                          m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

                ' Unlike the Program case, this route goes through ProgramOptionsManager_Keyaction
                ' and leaves the stored list and offset view state as it was.
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.ProgramOptions
                    m_objPluSelectMode.Reset(objJournal)
                    K = ProgramOptionsManager_Keyaction(objJournal, objTrans, objKey, objKeyboard, bFromMacro, objKeyEventArgs, _
                                                        m_objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)

                ' The PLU select mode is not reset here. Each macro line is dispatched through
                ' HandleKey as its own key type, and that case does any reset it needs.
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Macro
                    K = Macro_Keyaction(objJournal, objTrans, objKey, bFromMacro, objKeyboard, bFromKeySim, _
                                        szKeypadValue, m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.FunctionKey
                    K = Functions_KeyAction(objJournal, objTrans, objKey, objKeyboard, False, bFromMacro, exItemData, objKeyEventArgs, m_objRearForm, _
                                            bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, szKeypadValue, objCurrentClerk, gblOptions.cThisECR)
                    ' The function bar goes back to the terminal's default page only when all of
                    ' these hold: a keyboard was passed, the engine is in sales mode, the result
                    ' asks for the reset, and the pressed keyboard is exactly the one named
                    ' "FunctionBar". A key on any other keyboard leaves the bar's page alone.
                    If objKeyboard IsNot Nothing Then
                        If CurrentMode = EngineEnums.eMode.eSalesMode Then
                            If K.bResetFunctionBarPage = True Then
                                If objKeyboard.Name = "FunctionBar" Then
                                    m_objFunctionBar.CurrentPage = gblOptions.cThisECR.DefaultFunctionBarPage
                                End If
                            End If
                        End If
                    End If

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.FunctionKeyReadOnly
                    K = Functions_KeyAction(objJournal, objTrans, objKey, objKeyboard, False, bFromMacro, exItemData, objKeyEventArgs, m_objRearForm, _
                                            bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, szKeypadValue, objCurrentClerk, objThisEcr)
                    ' Same page reset as for FunctionKey. The read-only variant differs only in
                    ' passing objThisEcr to Functions_KeyAction.
                    If objKeyboard IsNot Nothing Then
                        If CurrentMode = EngineEnums.eMode.eSalesMode Then
                            If K.bResetFunctionBarPage = True Then
                                If objKeyboard.Name = "FunctionBar" Then
                                    m_objFunctionBar.CurrentPage = gblOptions.cThisECR.DefaultFunctionBarPage
                                End If
                            End If
                        End If
                    End If
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Media
                    ' Only the media case tests the PLU select mode for Nothing before resetting
                    ' it.
                    If m_objPluSelectMode Is Nothing = False Then m_objPluSelectMode.Reset(objJournal)
                    Dim bPriceEntered As Boolean = False
                    ' A zero keypad value counts as no price entered. For example, a value of 10
                    ' gives dPrice 10 with bPriceEntered True, while 0 gives bPriceEntered False
                    ' and dPrice 0 is still passed on.
                    Dim dPrice As Double = KeyPadValue(False)
                    If dPrice <> 0 Then bPriceEntered = True
                    K = HandleMediaButton(objJournal, objTrans, objKey.KeyOffset, objKeyboard, dPrice, _
                                          bFromMacro, exItemData, eReaderType, False, bPriceEntered, objCurrentClerk, objKeyEventArgs, _
                                          m_objRearForm, bUnattended, True, objRearDisplay, objSalesBroadcast, objCCTVDevice, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.None, String.Empty, _
                                          gblOptions.cThisECR)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Booking
                    K = TableBooking_KeyAction(objKey, bUnattended)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Adjustment
                    ' exSaleItem starts as Nothing and is passed to Adjustment_KeyAction together
                    ' with no voucher system and no reward type.
                    Dim exSaleItem As cTransaction.cAdjustmentResult = Nothing
                    K = Adjustment_KeyAction(objJournal, objTrans, objKey.KeyOffset, objKeyboard, bFromMacro, String.Empty, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.None, objKeyEventArgs, m_objRearForm, bUnattended, exSaleItem, False, cTransItem.enumAdjustmentRewardType.None, -1, False, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.UseLoyaltyReward
                    K = UseLoyaltyReward_Keyaction(objJournal, objTrans, objKeyboard, bFromMacro, objKeyEventArgs, m_objRearForm, bUnattended, _
                                    objKey.DatabaseID, objKey.KeyOffset, objKey.ItemData, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKey.UserID, objThisEcr)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.UseEmployeeReward
                    K = UseEmployeeReward_Keyaction(objJournal, objTrans, objKeyboard, bFromMacro, objKeyEventArgs, m_objRearForm, bUnattended, objKey.DatabaseID, objKey.KeyOffset, objKey.ItemData, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, gblOptions.cThisECR)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.ReservationKeyboardChange
                    K = ReservationKeyboardChange_Keyaction(objJournal, objTrans, objKeyboard, bFromMacro, objKeyEventArgs, m_objRearForm, bUnattended, objKey.DatabaseID, objKey.KeyOffset, objKey.ItemData, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice)

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.PLU
                    K = PLU_Keyaction(objJournal, objTrans, objKey, objKeyboard, 0D, _
                                                  objKey.IgnoreCondiments, False, bFromMacro, objKey.Price, _
                                                  objKey.OverridePrice, Nothing, False, objKeyEventArgs, _
                                                  m_objRearForm, bUnattended, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, szKeypadValue, _
                                                  objKey.Modifier, objKey.PromptGroup, objKey.PriceLevel, objKey.PrintGroup)
                    ' Whatever PLU_Keyaction returned, a PLU result is always marked to skip event
                    ' dispatch.
                    K.bIgnoreEventsDispatch = True

                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Keyboard
                    K = Keyboard_KeyAction(objJournal, objKey, objKeyboard, objTrans)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyboardQuickService
                    K = KeyboardQuickService_KeyAction(objKey, objKeyboard, objTrans)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.BatchReports
                    m_objPluSelectMode.Reset(objJournal)
                    K = BatchReports_KeyAction(objTrans, objKey, objKeyboard, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisEcr)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Clerk
                    m_objPluSelectMode.Reset(objJournal)
                    K = Clerk_KeyAction(objJournal, objKey, objKeyboard, m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, objThisEcr)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyboardGroup
                    K = KeyboardGroup_KeyAction(objJournal, objTrans, objKey, objKeyboard, bFromMacro, m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.MessagePLU
                    K = MessagePLUS_KeyAction(objJournal, objTrans, objKey, objKeyboard, bFromMacro, m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Modifier
                    K = Modifier_KeyAction(objJournal, objTrans, objKey, objKeyboard, bFromMacro, m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.PageKeys
                    K = PageKeys_KeyAction(objKey, objKeyboard, bFromMacro)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.CondimentListSelect
                    m_objPluSelectMode.Reset(objJournal)
                    K = CondListSelection_KeyAction(objJournal, objTrans, objKey, objKeyboard, bFromMacro, objCurrentClerk)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.TablePlanViews
                    ' Switching to the function bar view rebuilds the table plan function bar only
                    ' when that view is not already active, so pressing the key again does
                    ' nothing.
                    If m_eTablePlanFunctionView <> eTablePlanFunctionView.eFunctionBar Then
                        m_eTablePlanFunctionView = eTablePlanFunctionView.eFunctionBar
                        SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.eTablePlan_Default, True, objTrans, False)
                    End If
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.TableWalkInTime
                    K = TableWalkInTime_Keyarction(objKey, bUnattended, objTrans, objJournal, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.MainMenuOptions
                    m_objPluSelectMode.Reset(objJournal)
                    K = MainMenuOptions_Keyaction(objJournal, objTrans, objKey, objKeyboard, bFromMacro, objKeyEventArgs, m_objRearForm, objCurrentClerk, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.Engineer
            End Select

            Dim elapsedTime As TimeSpan = DateTime.Now - dtStarted


        End If

        ' The message title defaults to the translated "Error" unless the result supplies a
        ' non-empty title of its own. The same title is used for both error and OK messages.
        szMsgBoxTitleText = cUsrTxt.Txt("Error")
        If K.szMsgBoxTitleText IsNot Nothing Then
            If K.szMsgBoxTitleText.Length > 0 Then
                szMsgBoxTitleText = K.szMsgBoxTitleText
            End If
        End If

        ' Non-empty journal text from the action is written as a service journal entry at the
        ' result's journal offset. This happens whether the result is OK or an error.
        If K.szJournalText IsNot Nothing Then
            If K.szJournalText.Length > 0 Then
                cJournalFile.AddJournalEntry(gblOptions.szAppPath, K.szJournalText, cTransaction.eManualJournalTypes.eTranServiceJournal, gblOptions.cThisECR, objCurrentClerk, _
                                             objTrans, True, K.lJournalOffset, 0, m_objPosError, GetCurrentSession, 0)
            End If
        End If

        ' Error text is shown in a 30 second single-button box and written to the error log, even
        ' when unattended. An error with empty text is neither shown nor logged.
        If K.iRetCode = eNumRetCode.ResultError Then
            If K.szText IsNot Nothing Then
                If K.szText IsNot Nothing Then
                    If K.szText <> String.Empty Then
                        SafeShowMsgBox(szMsgBoxTitleText, K.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eError, K.szText, cLog.SeverityLevel.Error)
                    End If
                End If
            End If
        ElseIf K.iRetCode = eNumRetCode.ResultOK Then
            ' OK text appears only when the action asked for it, the text is non-empty, and the
            ' terminal is not unattended. It is never logged.
            If K.bShowTextIfOKResult = True Then
                If K.szText IsNot Nothing Then
                    If K.szText IsNot Nothing Then
                        If K.szText <> String.Empty Then
                            If bUnattended = False Then
                                SafeShowMsgBox(szMsgBoxTitleText, K.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Finally
        ' The base form's activity is reset and the inactivity timer turned back on for every
        ' press that got past the null check, including one that threw.
        If m_ObjBaseForm Is Nothing = False Then m_ObjBaseForm.ResetActivity()
        InactiveTimerEnabled = True

        m_lHandleKeyCount -= 1
        ' The count is clamped at 0. HandleKeyCount's setter can overwrite it while a press is
        ' running, so the decrement could otherwise go below zero.
        If m_lHandleKeyCount < 0 Then m_lHandleKeyCount = 0
        End Try

        Return K

    End Function

    ''' <summary>
    ''' The count tracks how deep HandleKey calls are nested. The setter writes the field directly,
    ''' with no range check.
    ''' </summary>
    Public Property HandleKeyCount As Long
        Get
            Return m_lHandleKeyCount
        End Get
        Set(value As Long)
            m_lHandleKeyCount = value
        End Set
    End Property

    ''' <summary>
    ''' Return the type of enquiry screen for a specific totalto display required level offset type eg MAJORGROUP-totals for each group
    ''' </summary>
    ''' <param name="objRep"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetEnquiryType(ByVal objRep As cReportTotals.cReports, ByVal lOffsetLevel As Integer) As frmEnquiry.eEnquiryType

        ' An offset type that has no case here, including one beyond the report's defined levels
        ' if OffsetType allows it, returns eUNKNOWN.
        Dim eEnquiryType As frmEnquiry.eEnquiryType = frmEnquiry.eEnquiryType.eUNKNOWN
        Select Case objRep.OffsetType(lOffsetLevel)
            Case cReportTotals.eNumMainOffsetTypes.HOUR
                ' HOUR and HOURS are separate offset types. HOUR maps to the intervals screen and
                ' HOURS to the hours screen.
                eEnquiryType = frmEnquiry.eEnquiryType.eInterVals
            Case cReportTotals.eNumMainOffsetTypes.ADJUSTMENTS
                eEnquiryType = frmEnquiry.eEnquiryType.eAdjustments
            Case cReportTotals.eNumMainOffsetTypes.AGEVERIFY_PASS_FAIL
                eEnquiryType = frmEnquiry.eEnquiryType.eAgeVerifyPassOrFail
            Case cReportTotals.eNumMainOffsetTypes.CID
                eEnquiryType = frmEnquiry.eEnquiryType.eCID
            Case cReportTotals.eNumMainOffsetTypes.CLERK
                eEnquiryType = frmEnquiry.eEnquiryType.eClerks
            Case cReportTotals.eNumMainOffsetTypes.FUNCTIONCOUNTS
                eEnquiryType = frmEnquiry.eEnquiryType.eFunctionCounts
            Case cReportTotals.eNumMainOffsetTypes.GT
                eEnquiryType = frmEnquiry.eEnquiryType.eGT
            Case cReportTotals.eNumMainOffsetTypes.HOURS
                eEnquiryType = frmEnquiry.eEnquiryType.eHours
            Case cReportTotals.eNumMainOffsetTypes.MAJORGROUP
                eEnquiryType = frmEnquiry.eEnquiryType.eMajorGroups
            Case cReportTotals.eNumMainOffsetTypes.MEDIA
                eEnquiryType = frmEnquiry.eEnquiryType.eMedias
            Case cReportTotals.eNumMainOffsetTypes.MODIFIER
                eEnquiryType = frmEnquiry.eEnquiryType.eModifiers
            Case cReportTotals.eNumMainOffsetTypes.PLUS
                eEnquiryType = frmEnquiry.eEnquiryType.ePlus
            Case cReportTotals.eNumMainOffsetTypes.PRICELEVELSOLD
                eEnquiryType = frmEnquiry.eEnquiryType.ePriceLevels
            Case cReportTotals.eNumMainOffsetTypes.SALESGROUP
                eEnquiryType = frmEnquiry.eEnquiryType.eSalesGroups
            Case cReportTotals.eNumMainOffsetTypes.TAXRATES
                eEnquiryType = frmEnquiry.eEnquiryType.eTaxRates
            Case cReportTotals.eNumMainOffsetTypes.TIMEZONES
                eEnquiryType = frmEnquiry.eEnquiryType.eTimeZones
        End Select
        Return eEnquiryType

    End Function


    ''' <summary>
    ''' Runs the macro the key names (its KeyOffset): the macro's lines, in line order, are pressed
    ''' in turn through HandleKey, marked as from a macro. A line holds the kind its screen (frmMacros)
    ''' offered and an item of that kind's list, so it is pressed as the key that runs that item. The
    ''' keypad value goes with the first line only. The first line that fails ends the macro and
    ''' its result is returned, without the text its own HandleKey has already shown.
    ''' </summary>
    Private Function Macro_Keyaction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objKey As CustomControl.KeyboardControl.cButton,
                                     ByVal bFromMacro As Boolean, ByRef objKeyboard As CustomControl.KeyboardControl, ByVal bFromKeySim As Boolean, ByVal szKeypadValue As String,
                                     ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay,
                                     ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec,
                                     ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        ' A missing key returns an empty OK result, so the outer HandleKey shows nothing.
        Dim K As New KEYRETURN_STRUCT
        K.iRetCode = eNumRetCode.ResultOK
        K.szText = String.Empty
        If objKey Is Nothing Then Return K

        ' The lines are read in macro and line order and those of this macro kept.
        Dim arrLines As New List(Of KeyValuePair(Of Integer, Long))
        ' Find is given an empty filter, so every macro line of every macro is read. The MacroNo
        ' test below keeps only this key's macro, and the MacroNo-then-MacroLineNo order keeps its
        ' lines in sequence.
        Dim objMacroDet As New cMacroDet
        objMacroDet.OrderBy = "MacroNo, MacroLineNo"
        If objMacroDet.Find(String.Empty, True) Then
            Do While Not objMacroDet.EOF
                If objMacroDet.LongValue("MacroNo") = objKey.KeyOffset Then
                    arrLines.Add(New KeyValuePair(Of Integer, Long)(objMacroDet.IntValue("KeyType"), objMacroDet.LongValue("KeyOffset")))
                End If
                objMacroDet.MoveNext()
            Loop
        End If
        ' The reader is closed even when Find returns nothing, before the empty-list check.
        objMacroDet.Close()
        ' A macro with no lines is an error whose text carries the macro number, for example
        ' "Macro 7 Not Found" for KeyOffset 7.
        If arrLines.Count = 0 Then
            K.iRetCode = eNumRetCode.ResultError
            K.szText = cUsrTxt.Txt("Macro #1 Not Found", CStr(objKey.KeyOffset))
            Return K
        End If

        Dim szValue As String = szKeypadValue
        For Each objLine As KeyValuePair(Of Integer, Long) In arrLines
            ' A new throwaway button is built for each line. It exists only to carry a key type
            ' and offset into HandleKey and is never placed on a keyboard.
            Dim objMacroKey As New CustomControl.KeyboardControl.cButton(Color.LightGray, 0, 0, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.eGeneralKeypad)
            ' Stored kinds are remapped to dispatch types. For example, a stored eModifier line
            ' becomes a Modifier key and reaches Modifier_KeyAction with the stored offset.
            Select Case objLine.Key
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunctionKey ' the PLUs
                    objMacroKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.PLU
                Case CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey ' the functions
                    objMacroKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.FunctionKey
                Case CustomControl.KeyboardControl.cButton.enumExtendedKeyTypes.eAdjustment
                    objMacroKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Adjustment
                Case CustomControl.KeyboardControl.cButton.enumExtendedKeyTypes.eKeyboardKey, CustomControl.KeyboardControl.cButton.enumExtendedKeyTypes.ePageOrKeyboardKey
                    objMacroKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Keyboard
                Case CustomControl.KeyboardControl.cButton.enumExtendedKeyTypes.eModifier
                    objMacroKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Modifier
                Case CustomControl.KeyboardControl.cButton.enumExtendedKeyTypes.eSpecialFunction ' the page keys
                    objMacroKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.PageKeys
                ' Any other stored kind is cast directly, so its stored number must already match
                ' a dispatch key type. Otherwise the nested HandleKey matches no case and returns
                ' OK.
                Case Else ' media, macros, and the kinds with no list
                    objMacroKey.KeyType = CType(objLine.Key, CustomControl.KeyboardControl.cButton.enumKeyTypes)
            End Select
            ' The stored offset is a Long but KeyOffset takes an Integer, so CInt raises an
            ' OverflowException for a value outside Integer range.
            objMacroKey.KeyOffset = CInt(objLine.Value)
            ' Each line passes through the full HandleKey again, including the security check, so
            ' a restricted line can prompt for a clerk override partway through a macro. The
            ' reader type is passed as Nothing, which becomes the enum's default value.
            K = HandleKey(objJournal, objTrans, objMacroKey, True, objKeyboard, bFromKeySim, szValue, String.Empty, Nothing, bUnattended, objRearDisplay,
                          objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
            szValue = String.Empty
            If K.iRetCode <> eNumRetCode.ResultOK Then
                K.szText = String.Empty ' the line's own HandleKey has shown and logged it
                Exit For
            End If
        Next
        ' When every line succeeds, the last line's result is returned exactly as that line
        ' produced it.
        Return K
    End Function

    ''' <summary>
    ''' The program options key opens the program its offset names, as a program key does.
    ''' </summary>
    Private Function ProgramOptionsManager_Keyaction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objKey As CustomControl.KeyboardControl.cButton,
                                                     ByRef objKeyboard As CustomControl.KeyboardControl, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                                     ByRef objRearForm As CustomControl.frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean,
                                                     ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice,
                                                     ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        ' The key's offset becomes the program option, as in the Program case of HandleKey, but
        ' the view state reset done there is not repeated here.
        Return Program_Keyaction(objJournal, objTrans, CType(objKey.KeyOffset, cProgramItems.enumProgramOptions), objKeyboard, bFromMacro, objRearForm, bUnattended,
                                 objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
    End Function
End Class
