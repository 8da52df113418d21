' Drives the prompts of a popup payment form: an alphanumeric keypad, a numeric keypad, yes/no and
' custom button sets, a routine that clears those controls, and a cashback amount picker. Each
' Safe routine can be called from any thread. When InvokeRequired is true, the routine wraps
' itself in a matching delegate, runs synchronously on the UI thread through Invoke, and logs any
' exception there. The show routines set the label through SafeUpdateLabel, number their buttons
' from 1 through ButtonText or AddButton, then make KeyPadControl1 visible, which ends in
' RefreshAndValidate. SafeClearOciusButtons undoes that state. GetCashBackAmount stands apart: it
' opens modal dialogs and reports cancellation through its ByRef flag.
Imports CustomControl
Imports EposDatabase

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Ocius Functions"

    ''' <summary>
    ''' Displays a strings in the pop up dialog 
    ''' </summary>
    ''' <param name="szTitle">String to be displayed in the dialog title bar</param>
    ''' <param name="szPrompt">String to be displayed in the dialog prompt area</param>
    Private Sub SafeShowAlphaPrompt(ByVal szTitle As String,
                                    ByVal szPrompt As String,
                                    ByVal iTimeOut As Integer,
                                    ByVal iMaxValueLength As Integer)

        Dim bClear As Boolean = (szTitle.Length = 0) And (szPrompt.Length = 0)

        ' When called off the UI thread, the routine re-enters itself through Invoke with the same
        ' arguments, so the Else branch always runs on the UI thread. Invoke blocks the caller
        ' until the UI work finishes, and an exception from that work is logged here instead of
        ' reaching the caller. Every Safe routine below repeats this pattern.
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeShowAlphaPrompt(AddressOf SafeShowAlphaPrompt)
            Try
                Me.Invoke(d, New Object() {szTitle, szPrompt, iTimeOut, iMaxValueLength})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowAlphaPrompt" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' Only the title goes through SafeUpdateLabel, with empty second text; the prompt is
            ' shown through Title2 instead.
            SafeUpdateLabel(szTitle, "")
            ' Fixed layout for the 4 x 10 grid. The display label spans y 66 to 103 and the keypad
            ' starts at 107, leaving a 4 pixel gap. Both are 541 pixels wide, so their edges line
            ' up.
            Me.Size = New Size(636, 456)
            Me.lblDisplay.Visible = True
            Me.lblDisplay.Location = New Point(45, 66)
            Me.lblDisplay.Size = New Size(541, 37)
            Me.lblDisplay.Text = String.Empty

            Title2 = szPrompt
            ' Add Standard keyboard buttons.
            KeyPadControl1.Size = New Size(541, 290)
            KeyPadControl1.Location = New Point(45, 107)
            ' The reset runs before Rows and Cols are redefined because the same KeyPadControl1 is
            ' reused by SafeShowKeypad with a 4 x 3 grid and its own decimal and length settings.
            KeyPadControl1.ResetButtons()
            KeyPadControl1.ResetText()
            KeyPadControl1.Rows = 4
            KeyPadControl1.Cols = 10
            KeyPadControl1.DecimalPlaces = 0
            KeyPadControl1.MinEntryLength = 0
            KeyPadControl1.Enabled = True
            ' A length of zero or less falls back to 50 characters, so 0 or -1 gives 50 while 12
            ' gives 12.
            If iMaxValueLength > 0 Then
                KeyPadControl1.MaxEntryLength = iMaxValueLength
            Else
                KeyPadControl1.MaxEntryLength = 50
            End If

            KeyPadControl1.InitStandardAlphaLayoutWithBKSpace(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour,
                                                            m_bBeepDisabled, m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)

            lblDisplay.Visible = True
            lblDisplay.Text = ""
            ' Column 9, row 4 is tagged with the eSafeShowAlphaPrompt action, using the same
            ' column-then-row argument order as the numeric keypad loop. The timeout button goes
            ' in the neighbouring column 8 of that row.
            KeyPadControl1.SetButtonItemData(9, 4, eEnumButtonAction.eSafeShowAlphaPrompt)
            SafeSetKeyPadVisibleWithTimeout(True, iTimeOut, 8, 4)

            ' Centring runs last so it uses the 636 x 456 size set above.
            Me.CenterToParent()
        End If

    End Sub

    Private Sub SafeShowDialogButton(ByVal szTitle As String, ByVal szLabelText As String, ByVal iTimeOut As Integer, ByVal arrButtons As List(Of ButtonTextAction))
        If Me.InvokeRequired Then
            Dim d As New DelegateSafeShowDialogButton(AddressOf SafeShowDialogButton)
            Try
                Me.Invoke(d, New Object() {szTitle, szLabelText, iTimeOut, arrButtons})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowDialogButton" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' A timeout of zero or less leaves AutoCloseTimeOut at whatever value it already held.
            If iTimeOut > 0 Then
                AutoCloseTimeOut = iTimeOut
            End If

            SafeUpdateLabel(szTitle, szLabelText)

            ' Buttons are numbered from 1 in list order, and that number is also passed as the
            ' last argument, so the third entry becomes button 3 with value 3. An empty list sets
            ' no buttons, but the keypad is still shown.
            Dim iValue As Integer = 1
            For Each buttonData In arrButtons
                ButtonText(iValue, buttonData.m_szButtonText, buttonData.m_eButtonAction, iValue)
                iValue = iValue + 1
            Next

            SafeSetKeyPadVisible(True)
        End If
    End Sub

    Private Sub SafeShowCallAuthCentreButton()
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeShowCallAuthCentreButton(AddressOf SafeShowCallAuthCentreButton)
            Try
                Me.Invoke(d)
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowCallAuthCentreButton" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' Both answers share eCallAuthCentre and differ only in the last argument: 1 for Yes
            ' and 2 for No.
            SafeUpdateLabel("Verifone Point", "Call Auth Centre ?")
            ButtonText(1, "Yes", eEnumButtonAction.eCallAuthCentre, 1)
            ButtonText(2, "No", eEnumButtonAction.eCallAuthCentre, 2)
            SafeSetKeyPadVisible(True)
        End If
    End Sub

    Private Sub SafeShowPrintCustomerReceipt(ByVal szTitle As String, ByVal eAction As eEnumButtonAction)
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeShowPrintCustomerReceipt(AddressOf SafeShowPrintCustomerReceipt)
            Try
                Me.Invoke(d, New Object() {szTitle, eAction})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowPrintCustomerReceipt" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' Uses the same scheme as the auth centre prompt (Yes is value 1, No is value 2),
            ' except that the action is supplied by the caller.
            SafeUpdateLabel(szTitle, "Print Customer Receipt ?")
            ButtonText(1, "Yes", eAction, 1)
            ButtonText(2, "No", eAction, 2)
            SafeSetKeyPadVisible(True)
        End If
    End Sub

    Private Sub SafeShowPrintMerchantReceipt(ByVal szTitle As String, ByVal eAction As eEnumButtonAction)
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeShowPrintMerchantReceipt(AddressOf SafeShowPrintMerchantReceipt)
            Try
                Me.Invoke(d, New Object() {szTitle, eAction})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowPrintMerchantReceipt" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' Mirrors SafeShowPrintCustomerReceipt; only the prompt text differs.
            SafeUpdateLabel(szTitle, "Print Merchant Receipt ?")
            ButtonText(1, "Yes", eAction, 1)
            ButtonText(2, "No", eAction, 2)
            SafeSetKeyPadVisible(True)
        End If
    End Sub

    Private Sub SafeShowDuplicateTransButton(ByVal iTimeOut As Integer)
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeShowDuplicateTransButton(AddressOf SafeShowDuplicateTransButton)
            Try
                Me.Invoke(d, New Object() {iTimeOut})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowDuplicateTransButton" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' As in SafeShowDialogButton, only a positive timeout replaces AutoCloseTimeOut.
            If iTimeOut > 0 Then
                AutoCloseTimeOut = iTimeOut
            End If

            SafeUpdateLabel("Verifone Point", "Duplicate Transaction")
            ' Cancel is value 1 and Force is value 2, both under the one duplicate-transaction
            ' action.
            ButtonText(1, "Cancel", eEnumButtonAction.eDuplicateTransacrion, 1)
            ButtonText(2, "Force", eEnumButtonAction.eDuplicateTransacrion, 2)
            SafeSetKeyPadVisible(True)
        End If
    End Sub

    Private Sub SafeShowEFTNotAllowedButtons()
        If Me.InvokeRequired = True Then
            Dim d As New DelegateShowEFTNotAllowedButtons(AddressOf SafeShowEFTNotAllowedButtons)
            Try
                Me.Invoke(d)
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowEFTNotAllowedButtons" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' The reply status is emptied before the OK and Restart buttons appear, so no earlier
            ' reply is still held when they do. Unlike the other button sets, this routine leaves
            ' the label text untouched.
            m_objButtonReplyStatus = Nothing
            ButtonText(1, cUsrTxt.Txt("OK"), eEnumButtonAction.eOKButton, 1)
            ButtonText(2, cUsrTxt.Txt("Restart"), eEnumButtonAction.eRebootButton, 2)

            SafeSetKeyPadVisible(True)
        End If
    End Sub

    Private Sub SafeClearOciusButtons()
        If Me.InvokeRequired = True Then
            Dim d As New DelegateClearOciusButtons(AddressOf SafeClearOciusButtons)
            Try
                Me.Invoke(d)
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SafeClearOciusButtons" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' Button 1 gets empty text and the standard action. Hiding the keypad through
            ' SafeSetKeyPadVisible also resets its timeout.
            ButtonText(1, String.Empty, eEnumButtonAction.eStandard, 1)

            SafeSetKeyPadVisible(False)
            ' The list view and display label are hidden too, because SafeShowAlphaPrompt and
            ' SafeShowKeypad make the label visible.
            RoundedListview1.Visible = False
            lblDisplay.Visible = False
            lblDisplay.Text = ""

            ' The reply status is cleared last, so the next prompt starts with no reply recorded.
            m_objButtonReplyStatus = Nothing
        End If
    End Sub

    Private Sub SafeSetKeyPadVisible(ByVal bVisible As Boolean)
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeSetKeyPadVisible(AddressOf SafeSetKeyPadVisible)
            Try
                Me.Invoke(d, New Object() {bVisible})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeSetKeyPadVisible" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            cLog.Log(m_szAppPath, m_eLogID, "In SetKeyPadVisible Visible: " & bVisible)
            Try
                ' The timeout is reset only when hiding; showing the keypad leaves any running
                ' timeout as it is.
                If bVisible = False Then
                    KeyPadControl1.ResetTimeOut()
                End If

                KeyPadControl1.Visible = bVisible
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SetKeyPadVisible Visible EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
            ' RefreshAndValidate sits outside the Try, so the form is repainted even when changing
            ' visibility threw and was logged.
            RefreshAndValidate()
        End If
    End Sub

    Private Sub SafeSetKeyPadVisibleWithTimeout(ByVal bVisible As Boolean, ByVal iTimeOut As Integer, ByVal iTimeOutButtonCol As Integer, ByVal iTimeOutButtonRow As Integer)
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeSetKeyPadVisibleWithTimeout(AddressOf SafeSetKeyPadVisibleWithTimeout)
            Try
                Me.Invoke(d, New Object() {bVisible, iTimeOut, iTimeOutButtonCol, iTimeOutButtonRow})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeSetKeyPadVisible" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            cLog.Log(m_szAppPath, m_eLogID, "In SetKeyPadVisible Visible: " & bVisible)
            Try
                If bVisible = False Then
                    KeyPadControl1.ResetTimeOut()
                End If

                KeyPadControl1.Visible = bVisible
                ' A timeout button is placed only for a positive timeout, at the column and row
                ' the caller gives: column 8, row 4 for the alpha prompt and column 1, row 4 for
                ' the numeric keypad.
                If iTimeOut > 0 Then
                    KeyPadControl1.TimeoutButton(iTimeOutButtonCol, iTimeOutButtonRow, iTimeOut)
                End If
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SetKeyPadVisible Visible EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
            RefreshAndValidate()
        End If
    End Sub

    ''' <summary>
    ''' Refresh repaints at once, then Invalidate queues a further repaint. There is no
    ''' InvokeRequired check here, so this must run on the UI thread; every caller in this file
    ''' reaches it from a UI-thread branch.
    ''' </summary>
    Private Sub RefreshAndValidate()
        cLog.Log(m_szAppPath, m_eLogID, "In RefreshAndValidate")
        Try
            Me.Refresh()
            Me.Invalidate()
        Catch ex As Exception
            cLog.Log(m_szAppPath, m_eLogID, "RefreshAndValidate EX: " & ex.Message, cLog.SeverityLevel.ERR)
        End Try
        cLog.Log(m_szAppPath, m_eLogID, "Out RefreshAndValidate")
    End Sub

    Private Sub SafeRefresh()
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeRefresh(AddressOf SafeRefresh)
            Try
                Me.Invoke(d)
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeRefresh" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' SafeRefresh is the entry point to RefreshAndValidate for callers on other threads.
            cLog.Log(m_szAppPath, m_eLogID, "In SafeRefresh")
            RefreshAndValidate()
        End If
    End Sub

    Private Sub SafeShowPayScenceButtons(ByVal objButtons As cGetPayScenceResult.cQuestionMsg)
        If Me.InvokeRequired = True Then
            Dim d As New DelegateShowPayScenceButtons(AddressOf SafeShowPayScenceButtons)
            Try
                Me.Invoke(d, New Object() {objButtons})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowPayScenceButtons" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            ' A Nothing result still shows the dialog, with an empty message.
            SafeUpdateLabel("Payment Sense", If(objButtons Is Nothing, String.Empty, objButtons.m_szMessage))

            Dim iButtonID As Integer = 0

            ' Each question becomes a standard-action button numbered from 1, and the question
            ' object itself is passed as that button's data. Two questions, for example, give
            ' buttons 1 and 2.
            If Not (objButtons Is Nothing OrElse objButtons.m_arrQuestions Is Nothing) Then
                For Each objButton As cGetPayScenceResult.cQuestionMsg.cQuestion In objButtons.m_arrQuestions
                    iButtonID = iButtonID + 1

                    AddButton(iButtonID, objButton.m_szText, eEnumButtonAction.eStandard, objButton)
                Next

                SafeSetKeyPadVisible(True)
            End If

            ' When no button was added (the result is Nothing, its question list is Nothing, or
            ' the list is empty), a single OK button is shown. For an empty list, the keypad is
            ' made visible in both branches.
            If iButtonID = 0 Then
                ButtonText(1, "OK", eEnumButtonAction.eStandard, 1)
                SafeSetKeyPadVisible(True)
            End If
        End If
    End Sub

    Private Sub SafeShowKeypad(ByVal iDp As Integer, ByVal iMaxEntryLength As Integer,
                           ByVal iMaxValue As Integer, ByVal szTitle As String, ByVal iTimeOut As Integer)
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSafeShowKeypad(AddressOf SafeShowKeypad)
            Try
                Me.Invoke(d, New Object() {iDp, iMaxEntryLength, iMaxValue, szTitle, iTimeOut})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In " & "SafeShowKeypad" & " EX: " & ex.Message, cLog.SeverityLevel.ERR)
            End Try
        Else
            Title = szTitle
            ' The current size is stored in m_objDialogSize before the dialog is shrunk to 355 x
            ' 424 below.
            m_objDialogSize = Me.Size

            KeyPadControl1.Enabled = True
            Me.lblDisplay.Visible = True
            KeyPadControl1.Rows = 4
            KeyPadControl1.Cols = 3
            ' The caller sets the decimal places and a value cap here, unlike the alpha prompt,
            ' which fixes decimals at 0 and sets no maximum value.
            KeyPadControl1.DecimalPlaces = iDp
            KeyPadControl1.MaxEntryLength = iMaxEntryLength
            KeyPadControl1.MaxValue = iMaxValue

            KeyPadControl1.InitStandardLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName,
                                                       GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)

            ' Buttons are tagged as keypad buttons and numbered 1 to 12 row by row, left to right.
            ' Row 1 holds 1 to 3 and row 2 holds 4 to 6; column 1 of row 4 is number 10, the cell
            ' the timeout button uses below.
            Dim iNumber As Integer = 1
            For iRow As Integer = 1 To 4
                For iCol As Integer = 1 To 3
                    KeyPadControl1.SetButtonItemData(iCol, iRow, eEnumButtonAction.eKeyPad)
                    KeyPadControl1.SetButtonNo(iCol, iRow, iNumber)
                    iNumber = iNumber + 1
                Next
            Next

            ' The label and keypad are both 260 pixels wide at x 45, with the same tops of 66 and
            ' 107 as the alpha layout. Centring and the timeout follow the resize.
            Me.Size = New Size(355, 424)
            lblDisplay.Size = New Size(260, 37)
            KeyPadControl1.Size = New Size(260, 258)
            lblDisplay.Location = New Point(45, 66)
            KeyPadControl1.Location = New Point(45, 107)

            Me.CenterToParent()
            SafeSetKeyPadVisibleWithTimeout(True, iTimeOut, 1, 4)
        End If
    End Sub

    ''' <summary>
    ''' Asks for a cashback amount, first from a preset list and then, if that gives less than 1,
    ''' from a free-entry form. bCancel is only ever set to True here, never cleared. A caller
    ''' passing True still sees the preset list but never reaches the entry form.
    ''' </summary>
    Private Function GetCashBackAmount(ByRef bCancel As Boolean, ByVal iTimeOut As Integer, ByVal dMaxVal As Double) As Double
        Dim dCashBackAmt As Double = 0
        Dim objPresetItems As New cPresetItemsDetail
        Dim arrCashBackPresets = objPresetItems.GetCacheArray(cPresetItemsHead.eNumType.eCashBackValues)

        If arrCashBackPresets.Count > 0 Then
            Dim frmListSelection As New frmListSelection
            frmListSelection.TopMost = True
            frmListSelection.Title = cUsrTxt.Txt("Select Cashback Value")

            For Each objRec As DictionaryEntry In arrCashBackPresets
                Dim objPresetItem As cPresetItemsDetail.cPresetItemsDetailRec = objRec.Value
                Dim dCashBackVal As Double = cUtilities.StringToDouble(objPresetItem.ItemValueString1)
                Dim bAddItem As Boolean = True
                ' A positive dMaxVal drops presets worth more than it. With a maximum of 20,
                ' presets of 10, 20 and 50 list only 10 and 20. A maximum of zero or less lists
                ' every preset, and if every preset is over the maximum the list opens empty.
                If dMaxVal > 0 Then
                    If dCashBackVal <= dMaxVal Then
                        bAddItem = True
                    Else
                        bAddItem = False
                    End If

                Else
                    bAddItem = True
                End If

                If bAddItem = True Then
                    Dim objListData As New RoundedListview.RoundedListViewItem
                    objListData.ItemData = objPresetItem
                    objListData.SetItem(1, 1, objPresetItem.m_iLineNum)
                    objListData.SetItem(2, 1, objPresetItem.ItemText)
                    frmListSelection.AddItem(objListData)
                End If
            Next

            frmListSelection.SetDisplayType(6, True, 2, 0)
            ' A timeout of zero or less falls back to the global DialogTimeoutSeconds; the entry
            ' form below uses the same rule.
            If iTimeOut > 0 Then
                frmListSelection.AutoCloseTimeOut = iTimeOut
            Else
                frmListSelection.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            End If

            frmListSelection.BringToFront()
            frmListSelection.ShowDialog()

            If frmListSelection.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim objCashBack As cPresetItemsDetail.cPresetItemsDetailRec = frmListSelection.SelectedItem()
                ' OK with no selected item counts as a cancel, the same as closing the list any
                ' other way.
                If Not objCashBack Is Nothing Then
                    dCashBackAmt = cUtilities.StringToDouble(objCashBack.ItemValueString1)
                Else
                    bCancel = True
                End If
            Else
                ' Treat cancel off the menu option as them escaping from the while process..
                bCancel = True
            End If
            frmListSelection.Dispose()
            frmListSelection = Nothing
        End If

        If Not bCancel Then
            ' The entry form opens when there are no presets or the chosen preset parses below 1,
            ' so picking a preset worth 0.50 still leads to manual entry.
            If dCashBackAmt < 1 Then
                Dim frmEnt As New frmEntry("Enter Cashback Value",
                                  cMagCardConfig.eNumCardTypes.eNumbers, 10, False, False, String.Empty)
                frmEnt.TopMost = True
                frmEnt.DecimalPlaces = 2
                frmEnt.MaxEntryLength = 9
                If iTimeOut > 0 Then
                    frmEnt.AutoCloseTimeOut = iTimeOut
                Else
                    frmEnt.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                End If
                If dMaxVal > 0 Then
                    ' Math.Floor drops any fraction before CLng, so a maximum of 50.5 becomes 50
                    ' and 51.5 becomes 51. The typed cap can therefore sit slightly below
                    ' dMaxVal but never above it.
                    frmEnt.MaxValue = CLng(Math.Floor(dMaxVal))
                End If
                frmEnt.BringToFront()
                frmEnt.ShowDialog()
                If frmEnt.DialogResult = Windows.Forms.DialogResult.OK Then
                    dCashBackAmt = frmEnt.ReturnValue
                Else
                    ' On cancel, the amount keeps its earlier value (0, or a preset below 1), so
                    ' callers must check bCancel rather than rely on the returned amount.
                    bCancel = True
                End If

                frmEnt.Dispose()
                frmEnt = Nothing
            End If
        End If

        Return dCashBackAmt
    End Function

#End Region

End Class
