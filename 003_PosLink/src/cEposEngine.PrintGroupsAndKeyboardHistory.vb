' Handlers for a group of POS function keys: printer-group assignment, modes that arm an action
' for the next PLU or item press, back navigation through earlier keyboards, per-terminal KP and
' KV enabling, time-and-attendance clocking and breaks, cash lifts and receipt viewing. Each
' handler starts its KEYRETURN_STRUCT with empty journal and screen texts. On failure it usually
' sets ResultError, a user message and bResetFunctionBarPage False. The select-mode handlers share
' m_objPluSelectMode: pressing the same key again resets the mode, and any other press sets the
' mode and its prompt and leaves it armed. Keyboard navigation shares m_collKeyboardHistory:
' AddKeyboardHistoryRec pushes level/page pairs, GetKeyboardHistoryRec pops them, and
' KeyboardBack_Function reloads the popped keyboard or falls back to the home keyboard.
Imports EposDatabase
Imports EposComms
Imports CustomControl
Imports System.ComponentModel

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Assigns one printer group to the open transaction through an auto-set entry, and only when
    ''' some items still have no print group. The flag m_lPrinterGroup chooses the group: 0 takes
    ''' the group after the highest one already in the transaction, -1 prompts the operator with a
    ''' list, and any other value names the group directly. A chosen group is always checked against
    ''' the print-group cache before the entry is added.
    ''' </summary>
    Private Function AutoSetPrinterGroup_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        retData.iRetCode = EngineEnums.eNumRetCode.ResultOK
        Dim objFlags As FunctionFlags.cAutoSetPrinterGroup = New FunctionFlags.cAutoSetPrinterGroup(objRec)
        If objTrans Is Nothing = False Then
            ' Stays 0 unless a branch picks a group; a 0 that gets past the selection step is
            ' reported as "No Print Group Selected".
            Dim lSelectedPrintGroup As Integer = 0
            Dim objPrintGroups As cPrintGroup = New cPrintGroup
            ' An empty print-group cache means nothing is configured, so the function stops before
            ' looking at the transaction.
            If objPrintGroups.CacheCount > 0 Then
                ' Items that already carry a print group are left alone; if every item has one
                ' there is nothing to assign and this is an error.
                If objTrans.ItemCountWithNoPrintGroup > 0 Then
                    Dim objCacheRec As cPrintGroupRec
                    Select Case objFlags.m_lPrinterGroup
                        Case 0 'Next From Current
                            ' The transaction's highest group is handed to the cache lookup; a
                            ' Nothing result means no group follows it and is shown as the maximum
                            ' reached.
                            objCacheRec = objPrintGroups.FindNextHighestGroup(objTrans.GetHighestPrinterGroup)
                            If objCacheRec Is Nothing = False Then
                                lSelectedPrintGroup = objCacheRec.m_lPrintGroupNo
                            Else
                                retData.bResetFunctionBarPage = False
                                retData.iRetCode = EngineEnums.eNumRetCode.ResultError
                                retData.szText = cUsrTxt.Txt("Maximum Printer Groups Reached")
                            End If
                        Case -1 'Prompt
                            ' Reads the table ordered by PrintGroupNo, so the prompt lists groups
                            ' in ascending number order.
                            If objPrintGroups.Open("Select * From PrintingGroups Order By PrintGroupNo", False) = True Then
                                If objPrintGroups.EOF = False Then
                                    Dim objListSelection As frmListSelection = New frmListSelection
                                    objListSelection.Title = cUsrTxt.Txt("Select Printer Group")
                                    Do While objPrintGroups.EOF = False
                                        Dim objItem As RoundedListview.RoundedListViewItem = New RoundedListview.RoundedListViewItem
                                        ' The group number is the item's data and column 1, and
                                        ' the description is column 2.
                                        objItem.ItemData = objPrintGroups.LongValue("PrintGroupNo")
                                        objItem.SetItem(1, 1, objPrintGroups.LongValue("PrintGroupNo"))
                                        objItem.SetItem(2, 1, objPrintGroups.StringValue("Description"))

                                        objListSelection.AddItem(objItem)

                                        objPrintGroups.MoveNext()
                                    Loop
                                    ' Shown modally over the base form; any result other than OK
                                    ' is treated as a cancel, which sets ResultError with no
                                    ' message text.
                                    objListSelection.ShowDialog(m_ObjBaseForm)
                                    If objListSelection.DialogResult = Windows.Forms.DialogResult.OK Then
                                        lSelectedPrintGroup = objListSelection.SelectedItem
                                    Else
                                        retData.bResetFunctionBarPage = False
                                        retData.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    End If
                                    objListSelection.Dispose()
                                    objListSelection = Nothing
                                Else
                                    retData.bResetFunctionBarPage = False
                                    retData.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    retData.szText = cUsrTxt.Txt("No Printer Groups Configured")
                                End If
                            Else
                                retData.bResetFunctionBarPage = False
                                retData.iRetCode = EngineEnums.eNumRetCode.ResultError
                                retData.szText = cUsrTxt.Txt("Failed To Open Table")
                            End If
                            ' Reached whether or not Open succeeded.
                            objPrintGroups.Close()
                        Case Else   'Specified Group
                            ' Any value other than 0 and -1 is taken as a group number; for
                            ' example -2 becomes the selection, fails the greater-than-zero test
                            ' below, and gives "No Print Group Selected".
                            lSelectedPrintGroup = objFlags.m_lPrinterGroup
                    End Select
                    ' Skips this step if the selection branch already failed, so only one error
                    ' message is returned.
                    If retData.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        If lSelectedPrintGroup > 0 Then
                            ' Even a group number fixed in the flags must exist in the cache; a
                            ' missing one gives "Failed To Find Print Group" with the number
                            ' filled in.
                            objCacheRec = objPrintGroups.FindCache(lSelectedPrintGroup)
                            If objCacheRec Is Nothing = False Then
                                ' The entry records the clerk, this terminal and any security
                                ' override clerk from the key event.
                                objTrans.AddAutoSetPrintGroupEntry(objJournal, objCacheRec, objCurrentClerk, gblOptions.cThisECR, objKeyEventArgs.SecurityClerkOverride)
                            Else
                                retData.bResetFunctionBarPage = False
                                retData.iRetCode = EngineEnums.eNumRetCode.ResultError
                                retData.szText = cUsrTxt.Txt("Failed To Find Print Group #1", CStr(lSelectedPrintGroup))
                            End If
                        Else
                            retData.bResetFunctionBarPage = False
                            retData.iRetCode = EngineEnums.eNumRetCode.ResultError
                            retData.szText = cUsrTxt.Txt("No Print Group Selected")
                        End If
                    End If
                Else
                    retData.bResetFunctionBarPage = False
                    retData.iRetCode = EngineEnums.eNumRetCode.ResultError
                    retData.szText = cUsrTxt.Txt("No Items With Print Group Not Set")
                End If
            Else
                retData.bResetFunctionBarPage = False
                retData.iRetCode = EngineEnums.eNumRetCode.ResultError
                retData.szText = cUsrTxt.Txt("No Print Groups Configured")
            End If
        Else
            retData.bResetFunctionBarPage = False
            retData.iRetCode = EngineEnums.eNumRetCode.ResultError
            retData.szText = cUsrTxt.NoTransaction
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Toggles ChangePrintGroup select mode and stores the parsed flags on the mode object. With a
    ''' positive m_lPrintGroup the prompt asks for a PLU to sell and adds the function's
    ''' description; otherwise it asks for a PLU whose group should change. Without a transaction
    ''' the mode is not touched and an error is returned.
    ''' </summary>
    Private Function ChangePrintGroup_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        Dim objFlags As FunctionFlags.cChangePrintGroup = New FunctionFlags.cChangePrintGroup(objRec)
        If objTrans Is Nothing = False Then
            ' A second press of this key while the mode is active resets the mode instead of
            ' arming it again.
            If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.ChangePrintGroup Then
                m_objPluSelectMode.Reset(objJournal)
            Else
                If objFlags.m_lPrintGroup > 0 Then
                    SetJournalMessage(objJournal, cUsrTxt.Txt("Press PLU To Sell") & " " & objRec.m_szDescription, False)
                Else
                    SetJournalMessage(objJournal, cUsrTxt.Txt("Press PLU To Change Group"), False)
                End If
                m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.ChangePrintGroup
                ' The flags stay with the mode object so the armed mode carries this key's
                ' settings.
                m_objPluSelectMode.m_objFlags = objFlags
            End If
        Else
            retData.bResetFunctionBarPage = False
            retData.iRetCode = EngineEnums.eNumRetCode.ResultError
            retData.szText = cUsrTxt.NoTransaction
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Toggles EnableItem select mode. Unlike the print-group and stock-quantity modes it does not
    ''' set m_objFlags, and it needs no transaction.
    ''' </summary>
    Private Function EnableItem_Function(ByRef objJournal As CustomJournal, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.EnableItem Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, cUsrTxt.Txt("Press Item To Enable"), False)
            m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.EnableItem
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Toggles DisableItem select mode in the same way as EnableItem: a second press resets it, and
    ''' m_objFlags is not set.
    ''' </summary>
    Private Function DisableItem_Function(ByRef objJournal As CustomJournal, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.DisableItem Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, cUsrTxt.Txt("Press Item To Disable"), False)
            m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.DisableItem
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Toggles price-override select mode: a second press resets it, a first press shows the prompt
    ''' and arms it. No flags are stored.
    ''' </summary>
    Private Function PriceOverride_Function(ByRef objJournal As CustomJournal, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.PriceOveride Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, cUsrTxt.Txt("Press PLU To Set Price"), False)
            m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.PriceOveride
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Toggles SetPluStockQty select mode, storing this key's flags and whether the advanced path
    ''' is used.
    ''' </summary>
    Private Function SetPluStockQty_Function(ByRef objJournal As CustomJournal, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        Dim objFlags As FunctionFlags.cSetPLUStockQty = New FunctionFlags.cSetPLUStockQty(objRec)
        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.SetPluStockQty Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, cUsrTxt.Txt("Press PLU To Set Qty"), False)
            m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.SetPluStockQty
            m_objPluSelectMode.m_objFlags = objFlags
            ' Read from the global LastPopItem option when the mode is armed, so later changes to
            ' the option do not affect a mode already armed.
            m_objPluSelectMode.m_bUseAdvanced = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.LastPopItem)
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Pops the keyboard to return to, or returns Nothing when the history is missing or empty.
    ''' Without the ReturnToFirstKeyboardOfLevelOnBackButton option it removes and returns the last
    ''' entry. With the option it skips past the whole run of the previous level. Example: history
    ''' (5,1),(7,1),(7,2),(9,1) with main level 9 returns (7,2) and leaves only (5,1).
    ''' </summary>
    Private Function GetKeyboardHistoryRec() As cKeyboardHistoryRec
        Dim objHistory As cKeyboardHistoryRec = Nothing
        If m_collKeyboardHistory Is Nothing = False AndAlso m_collKeyboardHistory.Count > 0 Then
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ReturnToFirstKeyboardOfLevelOnBackButton) = True Then
                Dim lMainLevel As Long = 0
                ' With no main keyboard, lMainLevel stays 0 and the first trimming stage is
                ' skipped.
                If m_objMainKeyboard Is Nothing = False Then
                    lMainLevel = m_objMainKeyboard.KeyboardLevel
                End If
                Dim iCount As Integer = m_collKeyboardHistory.Count - 1
                Dim iIndex As Integer = -1
                Dim iDeleteCount As Integer = 0
                ' Starts as the newest entry; if the history holds only the current level, this
                ' entry is returned after the loop below removes everything.
                objHistory = CType(m_collKeyboardHistory.Item(iCount), cKeyboardHistoryRec)
                If lMainLevel > 0 Then
                    ' Only runs when the newest entry is the keyboard on screen; the loop walks
                    ' backwards over that trailing run. It stops at the first entry of another
                    ' level and keeps it as the result without removing it.
                    If lMainLevel = objHistory.m_lLevel Then
                        For iCount = iCount To 0 Step -1
                            If CType(m_collKeyboardHistory.Item(iCount), cKeyboardHistoryRec).m_lLevel <> lMainLevel Then
                                objHistory = CType(m_collKeyboardHistory.Item(iCount), cKeyboardHistoryRec)
                                Exit For
                            Else
                                iIndex = iCount
                                iDeleteCount += 1
                            End If
                        Next
                    End If
                    ' Removes the trailing run of the current level, from iIndex to the end.
                    ' Example: with (9,1),(9,2) at main level 9, both entries go and (9,2) is
                    ' returned.
                    If iIndex > -1 Then m_collKeyboardHistory.RemoveRange(iIndex, iDeleteCount)
                End If
                ' Second stage: removes the trailing run whose level matches objHistory, so the
                ' next Back press moves past that level entirely rather than stepping through its
                ' pages.
                If m_collKeyboardHistory.Count > 0 Then
                    'ADDITIONAL CHECK IN ABOVE THERE WAS LEFT STANDING SOME HISTORY - CLEAR IT DOWN
                    iDeleteCount = 0
                    iIndex = -1
                    iCount = m_collKeyboardHistory.Count - 1
                    For iPos As Integer = iCount To 0 Step -1
                        If CType(m_collKeyboardHistory.Item(iPos), cKeyboardHistoryRec).m_lLevel <> objHistory.m_lLevel Then
                            Exit For
                        Else
                            iIndex = iPos
                            iDeleteCount += 1
                        End If
                    Next
                    ' If no trailing entry matches, only the last entry is removed.
                    If iIndex = -1 Then
                        m_collKeyboardHistory.RemoveAt(iCount)
                    Else
                        m_collKeyboardHistory.RemoveRange(iIndex, iDeleteCount)
                    End If
                End If
            Else
                Dim iLast As Integer = m_collKeyboardHistory.Count - 1
                objHistory = CType(m_collKeyboardHistory.Item(iLast), cKeyboardHistoryRec)
                m_collKeyboardHistory.RemoveAt(iLast)
            End If
        End If
        Return objHistory
    End Function

    ''' <summary>
    ''' Pushes a level/page pair only when both are positive, and creates the list on first use. An
    ''' entry equal to the current last entry is not added, so (7,2) added twice is stored once.
    ''' Non-adjacent repeats are kept: (7,2),(7,3),(7,2) stores three entries.
    ''' </summary>
    Public Sub AddKeyboardHistoryRec(ByVal lLevel As Long, ByVal iPage As Integer)
        If lLevel > 0 And iPage > 0 Then
            Dim objRec As cKeyboardHistoryRec = New cKeyboardHistoryRec
            objRec.m_lLevel = lLevel
            objRec.m_iPage = iPage
            If m_collKeyboardHistory Is Nothing Then
                m_collKeyboardHistory = New ArrayList
            End If
            If m_collKeyboardHistory.Count > 0 Then
                With CType(m_collKeyboardHistory.Item(m_collKeyboardHistory.Count - 1), cKeyboardHistoryRec)
                    ' Adds when either the level or the page differs from the last entry.
                    If .m_lLevel <> lLevel Or .m_iPage <> iPage Then
                        m_collKeyboardHistory.Add(objRec)
                    End If
                End With
            Else
                m_collKeyboardHistory.Add(objRec)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the history list but keeps the list object; a missing or empty list is a no-op.
    ''' </summary>
    Private Sub ClearKeyboardHistory()
        If m_collKeyboardHistory Is Nothing = False AndAlso m_collKeyboardHistory.Count > 0 Then
            m_collKeyboardHistory.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Goes back to the previous keyboard. It is refused during a condiment sequence, which is
    ''' detected by a non-empty main PLU key; in that case the history is not popped. If a history
    ''' entry is popped but its level has no main keyboard head in the cache, that entry is lost and
    ''' no keyboard is loaded. An empty history loads the home keyboard instead.
    ''' </summary>
    Private Function KeyboardBack_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        If objTrans Is Nothing = False Then
            If objTrans.ActiveCondiment.MainPluKey <> String.Empty Then
                retData.szText = cUsrTxt.Txt("Not Allowed During Condiment")
                retData.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        End If
        ' True here only when the condiment check above set no error.
        If retData.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            Dim objNewKeyboard As cKeyboardHistoryRec = GetKeyboardHistoryRec()
            If objNewKeyboard Is Nothing = False Then
                'LOAD THE OLD KEYBOARD
                If objNewKeyboard.m_lLevel > 0 Then
                    Dim objHeadRec As cKeyboardHeadRec = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, objNewKeyboard.m_lLevel)
                    If objHeadRec Is Nothing = False Then
                        ' A next-keyboard value of -1 keeps the level of the keyboard now on
                        ' screen. It is read before SafeInitMainKeyboard runs, so it is the
                        ' keyboard being left.
                        If objHeadRec.m_NextKeyboard = -1 Then
                            m_lNextKeyboard = m_objMainKeyboard.KeyboardLevel
                        Else
                            m_lNextKeyboard = objHeadRec.m_NextKeyboard
                        End If
                        ' Reopens the recorded level at its recorded page.
                        SafeInitMainKeyboard(objNewKeyboard.m_lLevel, False, False, False, objTrans, objNewKeyboard.m_iPage)
                    End If
                End If
            Else
                LoadHomekeyboard(objTrans)
            End If
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Toggles PLU info select mode, storing this key's flags on the mode object when arming it.
    ''' </summary>
    Private Function PLUInfo_Function(ByRef objJournal As CustomJournal, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        Dim objFlags As FunctionFlags.cPLUInfo = New FunctionFlags.cPLUInfo(objRec)
        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.PluInfo Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, cUsrTxt.Txt("Press PLU For Info"), False)
            m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.PluInfo
            m_objPluSelectMode.m_objFlags = objFlags
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Copies this key's 16 enable flags, indexed 1 to 16, into the stored terminal record and into
    ''' the in-memory gblOptions.cThisECR, then saves the record. Updating both means the change
    ''' applies at once and is also kept in the saved record. eFunc chooses KPs or KVs; any other
    ''' key, or a record that could not be loaded, changes nothing and still returns the default
    ''' result.
    ''' </summary>
    Private Function SetTerminalKPKVEnabled_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByVal eFunc As cFunctions.FunctionKey) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        Dim objTerminalCfg As cTerminalConfig = New cTerminalConfig
        Dim objConfigRec As cECRRec = Nothing
        ' The record is loaded only if Find succeeds; otherwise objConfigRec stays Nothing and the
        ' Select below is skipped.
        If objTerminalCfg.Find("", True) = True Then
            objTerminalCfg.LoadEcrRec(gblOptions.szAppPath, objConfigRec)
        End If
        objTerminalCfg.Close()
        If objConfigRec Is Nothing = False Then
            Select Case eFunc
                Case cFunctions.FunctionKey.SetTerminalKPsEnabled
                    Dim objFlags As FunctionFlags.cSetTerminalKPEnabled = New FunctionFlags.cSetTerminalKPEnabled(objRec)
                    For lCount As Integer = 1 To 16
                        objConfigRec.SetEnabledKPs(lCount, objFlags.GetFlag(lCount))
                        gblOptions.cThisECR.SetEnabledKPs(lCount, objFlags.GetFlag(lCount))
                    Next lCount
                    objTerminalCfg.SaveEcrRec(objConfigRec)
                Case cFunctions.FunctionKey.SetTerminalKVsEnabled
                    Dim objFlags As FunctionFlags.cSetTerminalKVEnabled = New FunctionFlags.cSetTerminalKVEnabled(objRec)
                    For lCount As Integer = 1 To 16
                        objConfigRec.SetEnabledKVs(lCount, objFlags.GetFlag(lCount))
                        gblOptions.cThisECR.SetEnabledKVs(lCount, objFlags.GetFlag(lCount))
                    Next lCount
                    objTerminalCfg.SaveEcrRec(objConfigRec)
            End Select
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Starts or ends a clerk's break. The terminal flag DoReadTristateOffset disables it with an
    ''' error that puts translated text in the journal and fixed text on screen. Otherwise it calls
    ''' cClockingOnOff.TaBreakInBreakOut and forces a clerk logoff if the result asks for one. It
    ''' then copies the result's title, text, code and function-bar reset into the return value.
    ''' </summary>
    Private Function TABreakInBreakOut_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        If gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.DoReadTristateOffset) = True Then
            retData.szJournalText = cUsrTxt.Txt("Break In/Out Disabled On Terminal")
            retData.szText = "Break In/Out Disabled On Terminal"
            retData.iRetCode = EngineEnums.eNumRetCode.ResultError
        Else
            Dim objBreakInOut As cClockingOnOff.cBreakInBreakOutResult = cClockingOnOff.TaBreakInBreakOut(Nothing, objTrans, m_ObjBaseForm, gblOptions.cThisECR, m_objPosError, GetCurrentSession)
            ' Logoff runs before the result is returned, so the clerk is already logged off when
            ' the message is shown.
            If objBreakInOut.LogOffClerk = True Then
                'force logoff!
                LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.Logoff, False, False, False, True, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "TABreakInBreakOut_Function", objThisEcr, False)
            End If
            retData.szMsgBoxTitleText = objBreakInOut.MsgBoxTitleText
            retData.szText = objBreakInOut.Text
            retData.iRetCode = objBreakInOut.ReturnCode
            retData.bResetFunctionBarPage = objBreakInOut.ResetFunctionBarPage
        End If

        Return retData
    End Function

    ''' <summary>
    ''' Clocks a clerk on or off through cClockingOnOff.TaLogonLogoff, using the type from this
    ''' key's flags and the master terminal. It follows the same disable flag, forced-logoff and
    ''' result-copying pattern as the break handler. The result's return code is converted to the
    ''' engine's return-code enum.
    ''' </summary>
    Private Function TALogonLogoff_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        If gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.DoReadTristateOffset) = True Then
            retData.szJournalText = cUsrTxt.Txt("ClockOn/ClockOff Disabled On Terminal")
            retData.szText = "ClockOn/ClockOff Disabled On Terminal"
            retData.iRetCode = EngineEnums.eNumRetCode.ResultError
        Else
            Dim objFlags As FunctionFlags.cTALogonLogoff = New FunctionFlags.cTALogonLogoff(objRec)

            ' The master terminal from cTracking and the clocking type from the key flags are
            ' passed through.
            Dim objClockOnOff As cClockingOnOff.cClockOnResult = cClockingOnOff.TaLogonLogoff(Nothing, objFlags.m_iType, cTracking.MasterTerminal, False, objTrans, m_ObjBaseForm, gblOptions.cThisECR, m_objPosError, GetCurrentSession)
            If objClockOnOff.LogOffClerk = True Then
                'force logoff!
                LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.Logoff, False, False, False, True, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "TALogonLogoff_Function", objThisEcr, False)
            End If
            retData.szMsgBoxTitleText = objClockOnOff.MsgBoxTitleText
            retData.szText = objClockOnOff.Text

            retData.iRetCode = CType(objClockOnOff.ReturnCode, EngineEnums.eNumRetCode)

            retData.bResetFunctionBarPage = objClockOnOff.ResetFunctionBarPage
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Shows the drawer lift dialog for the current clerk. The drawer opens only when the dialog
    ''' ends with OK and the cash declaration changed; how it opens follows the m_iOpensDrawer flag.
    ''' Any other dialog result is returned as ResultError with no text and the function bar left on
    ''' its page.
    ''' </summary>
    Private Function EnterCashLift_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                            ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, objThisECR As cECRRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty

        Dim objFlags As FunctionFlags.cCashLift = New FunctionFlags.cCashLift(objRec)
        Dim objDrawerLift As frmDrawerLift = New frmDrawerLift(objCurrentClerk, objFlags, GetCurrentSession)
        objDrawerLift.ShowDialog(m_ObjBaseForm)
        ' The dialog result and the changed flag are read before Dispose so the decision below
        ' does not touch a disposed form.
        Dim diagResult As DialogResult = objDrawerLift.DialogResult
        Dim bCashDecChanged As Boolean = objDrawerLift.CashDecChanged
        objDrawerLift.Dispose()
        If diagResult = Windows.Forms.DialogResult.OK Then
            If bCashDecChanged = True Then
                ' The current clerk is passed for both clerk parameters.
                OpenDrawerFromFunction(objFlags.m_iOpensDrawer, objCurrentClerk, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
            End If
        Else
            retData.iRetCode = EngineEnums.eNumRetCode.ResultError
            retData.bResetFunctionBarPage = False
        End If

        Return retData
    End Function

    ''' <summary>
    ''' Opens the receipt viewer for this terminal's business date, filtered by clerk. The clerk is
    ''' the current clerk's ID, or 0 with no clerk. A flag m_lClerk of 0 replaces it with -1, so
    ''' clerk 12 with flag 0 passes -1, and with any other flag value passes 12. The form is
    ''' disposed whether or not it was shown.
    ''' </summary>
    Private Function ViewReceipts_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim retData As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        retData.szJournalText = String.Empty
        retData.szText = String.Empty
        Dim objFlags As FunctionFlags.cViewReceipts = New FunctionFlags.cViewReceipts(objRec)
        Dim lClerk As Long = 0
        If objCurrentClerk Is Nothing = False Then lClerk = objCurrentClerk.ClerkID
        If objFlags Is Nothing = False Then
            If objFlags.m_lClerk = 0 Then lClerk = -1
        End If
        Dim objViewReceipt As frmViewReceipts = New frmViewReceipts(lClerk, gblOptions.cThisECR.BusinessDate)
        ' Auto-close delay comes from the global dialog timeout setting.
        objViewReceipt.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        ' Sized 40 units shorter than the base form.
        objViewReceipt.Height = m_ObjBaseForm.Height - 40
        ' If LoadData finds nothing, the viewer is not shown and "No Receipts To View" is returned
        ' as an error.
        If objViewReceipt.LoadData(lClerk) = True Then
            objViewReceipt.ShowDialog(m_ObjBaseForm)
        Else
            retData.bResetFunctionBarPage = False
            retData.szText = cUsrTxt.Txt("No Receipts To View")
            retData.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        objViewReceipt.Dispose()
        objViewReceipt = Nothing
        Return retData
    End Function

End Class
