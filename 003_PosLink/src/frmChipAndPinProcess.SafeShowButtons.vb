' Shows the card-payment popup's button and entry screens for whichever prompt the payment service
' raises. Each method checks InvokeRequired and, when called off the UI thread, re-enters itself
' through Invoke with a matching delegate. Its UI-thread branch then resizes KeyPadControl1,
' resets it, adds buttons through ButtonText and shows it with SafeSetKeyPadVisible or
' SafeSetKeyPadVisibleWithTimeout. Each button carries an eEnumButtonAction plus a numeric code,
' which is how a press is reported back. Several methods first clear m_objButtonReplyStatus so no
' reply from an earlier prompt remains when the new buttons appear.
Imports System.Threading
Imports EposComms
Imports EposDatabase
Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Safe Forms Calls"
    ''' <summary>
    ''' Builds the screen for one prompt from the payment service, choosing the layout from
    ''' e.Format. The keypad formats set the entry limits (MinChars, MaxChars, DecimalPlaces) and
    ''' bind Enter, Esc, Clear and Space to service-button codes. The selection format fills a list
    ''' view instead of the keypad. Any other format falls back to a row of up to three buttons
    ''' picked by e.PromptType.
    ''' </summary>
    Private Sub SafeShoweServiceButtons(ByVal e As ceServiceEFT.EftPromptArgs)

        ' When called from a worker thread, this re-runs the same method on the UI thread; an
        ' exception raised through Invoke is caught and discarded, so the caller gets no error.
        If InvokeRequired Then
            Dim D As New DelegateShoweServiceButtons(AddressOf SafeShoweServiceButtons)
            Try
                Invoke(D, e)
            Catch exc As Exception
            End Try
        Else
            m_objButtonReplyStatus = Nothing
            ' Prompt is set to the prompt text here, but every listed format clears it again and
            ' shows the text as the title instead. Only Case Else keeps it as the prompt.
            Me.Prompt = e.TextLine
            Select Case e.Format
                ' The form grows to 636x456 for a 4x10 alphabetic keyboard. The label sits at y 66
                ' with a height of 37, ending at 103, and the keypad starts at 107 just below it.
                ' Both are 541 wide from x 45, which leaves a 50 pixel margin on the right (45 +
                ' 541 = 586).
                Case ceServiceEFT.EftPromptArgs.ePromptFormat.eAlphanumeric
                    Me.Title = e.TextLine
                    MyBase.Size = New Drawing.Size(636, 456)
                    Me.lblDisplay.Visible = True
                    Me.lblDisplay.Location = New System.Drawing.Point(45, 66)
                    Me.lblDisplay.Size = New System.Drawing.Size(541, 37)

                    Me.lblDisplay.Text = String.Empty
                    Me.Prompt = String.Empty

                    KeyPadControl1.Size = New Drawing.Size(541, 290)
                    KeyPadControl1.Location = New Drawing.Point(45, 107)

                    ' ResetButtons and ResetText run before the new grid size, entry limits and
                    ' layout are applied, so nothing from the previous prompt's keys or typed text
                    ' remains.
                    KeyPadControl1.ResetButtons()

                    KeyPadControl1.ResetText()
                    KeyPadControl1.Rows = 4
                    KeyPadControl1.Cols = 10

                    KeyPadControl1.DecimalPlaces = 0
                    KeyPadControl1.MinEntryLength = e.MinChars
                    KeyPadControl1.MaxEntryLength = e.MaxChars

                    KeyPadControl1.InitStandardAlphaLayoutWithBKSpace(Me.lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, m_eButtonTheme, _
                                                                 cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize(), cGlobalOptions.GetOption.DefaultFontStyle)

                    ' On this layout Enter sends the Back code, while Esc, Clear and Space all
                    ' send the same Cancel code.
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeENTER, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonBack) 'Enable Back button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeESC, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel) 'Enable Cancel button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeCLEAR, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel) 'Enable Cancel button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeSPACE, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel)

                    SafeSetKeyPadVisible(True)

                ' Uses a narrow 355x424 form with a 4x3 numeric keypad 260 wide from x 45, which
                ' ends at 305 and leaves a 50 pixel right margin. DecimalPlaces comes from the
                ' prompt, so amounts can be keyed.
                Case ceServiceEFT.EftPromptArgs.ePromptFormat.eNumericDecimal

                    Me.Title = e.TextLine
                    MyBase.Size = New Drawing.Size(355, 424)
                    Me.lblDisplay.Visible = True

                    Me.lblDisplay.Location = New System.Drawing.Point(45, 66)
                    Me.lblDisplay.Size = New System.Drawing.Size(260, 37)

                    KeyPadControl1.Size = New Drawing.Size(260, 258)
                    KeyPadControl1.Location = New Drawing.Point(45, 107)
                    KeyPadControl1.ResetButtons()

                    Me.lblDisplay.Text = String.Empty
                    Me.Prompt = String.Empty

                    KeyPadControl1.ResetText()
                    KeyPadControl1.Rows = 4
                    KeyPadControl1.Cols = 3

                    KeyPadControl1.DecimalPlaces = e.DecimalPlaces
                    KeyPadControl1.MaxEntryLength = e.MaxChars

                    KeyPadControl1.MinEntryLength = e.MinChars

                    ' The last argument, False, is passed the same way in both numeric layouts.
                    ' Rows, Cols and the entry limits are already assigned when this layout call
                    ' runs.
                    KeyPadControl1.InitStandardLayoutWithBkSpace(Me.lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, m_eButtonTheme, _
                                                                 cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize(), cGlobalOptions.GetOption.DefaultFontStyle, False)

                    ' The code Enter sends depends on how the value must be returned: a long value
                    ' gets the Value code, and anything else gets the Next-or-Done code.
                    If e.ReturnIsLongValue Then
                        KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeENTER, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonValue)
                    Else
                        KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeENTER, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonNextOrDone) 'Enable Next or Done button
                    End If

                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeESC, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel) 'Enable Cancel button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeCLEAR, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel) 'Enable Cancel button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeSPACE, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel)

                    SafeSetKeyPadVisible(True)

                ' Same geometry and 4x3 keypad as the decimal case, but Enter always sends the
                ' Next-or-Done code.
                Case ceServiceEFT.EftPromptArgs.ePromptFormat.eNumeric
                    Me.Title = e.TextLine
                    MyBase.Size = New Drawing.Size(355, 424)
                    Me.lblDisplay.Visible = True
                    Me.lblDisplay.Location = New System.Drawing.Point(45, 66)
                    Me.lblDisplay.Size = New System.Drawing.Size(260, 37)

                    Me.lblDisplay.Text = String.Empty
                    Me.Prompt = String.Empty

                    KeyPadControl1.Size = New Drawing.Size(260, 258)
                    KeyPadControl1.Location = New Drawing.Point(45, 107)

                    KeyPadControl1.ResetButtons()

                    KeyPadControl1.ResetText()
                    KeyPadControl1.Rows = 4
                    KeyPadControl1.Cols = 3

                    KeyPadControl1.DecimalPlaces = e.DecimalPlaces
                    KeyPadControl1.MinEntryLength = e.MinChars
                    KeyPadControl1.MaxEntryLength = e.MaxChars

                    KeyPadControl1.InitStandardLayoutWithBkSpace(Me.lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, m_eButtonTheme, _
                                                                 cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize(), cGlobalOptions.GetOption.DefaultFontStyle, False)

                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeENTER, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonNextOrDone) 'Enable Next or Done button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeESC, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel) 'Enable Cancel button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeCLEAR, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel) 'Enable Cancel button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeSPACE, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel)

                    SafeSetKeyPadVisible(True)

                ' No keypad is shown for a selection prompt. A rounded list view is shown instead,
                ' with its own OK and Cancel keys. The form is resized first, so Me.Width is
                ' already 355 and the list is 265 wide from x 45, leaving a matching 45 pixel
                ' right margin.
                Case ceServiceEFT.EftPromptArgs.ePromptFormat.eSelection

                    Me.Title = e.TextLine
                    MyBase.Size = New Drawing.Size(355, 424)

                    Me.lblDisplay.Visible = False
                    Me.lblDisplay.Text = String.Empty
                    Me.Prompt = String.Empty

                    Me.RoundedListview1.Visible = True
                    Me.RoundedListview1.Size = New Drawing.Size((Me.Width - 90), 258)
                    Me.RoundedListview1.Location = New Drawing.Point(45, 50)

                    ' Adds a single 500 wide text column for the option texts. The call is made
                    ' each time a selection prompt is shown.
                    Me.RoundedListview1.AddCol(1, 1, 500, StringAlignment.Near, "")

                    For Each objItem As ceServiceEFT.EftPromptArgs.PromptRec In e.PromptRecs
                        Dim objListItem As New CustomControl.RoundedListview.RoundedListViewItem
                        ' The whole PromptRec is stored as the item's data, so the chosen row can
                        ' be mapped back to its record and not just its display text.
                        objListItem.ItemData = objItem
                        objListItem.SetItem(1, 1, objItem.m_szText)
                        Me.RoundedListview1.AddItem(objListItem)
                    Next
                    RoundedListview1.ShowOkCancelKeys = True

                    Me.RoundedListview1.Visible = True
                ' Same layout and key bindings as the alphanumeric case; only the order of the
                ' Rows/Cols and entry-limit assignments differs, and all of them come before the
                ' layout call.
                Case ceServiceEFT.EftPromptArgs.ePromptFormat.eAny
                    Me.Title = e.TextLine
                    MyBase.Size = New Drawing.Size(636, 456)
                    Me.lblDisplay.Visible = True
                    Me.lblDisplay.Location = New System.Drawing.Point(45, 66)
                    Me.lblDisplay.Size = New System.Drawing.Size(541, 37)

                    Me.lblDisplay.Text = String.Empty
                    Me.Prompt = String.Empty

                    KeyPadControl1.Size = New Drawing.Size(541, 290)
                    KeyPadControl1.Location = New Drawing.Point(45, 107)

                    KeyPadControl1.ResetButtons()

                    KeyPadControl1.ResetText()
                    KeyPadControl1.DecimalPlaces = 0
                    KeyPadControl1.MinEntryLength = e.MinChars
                    KeyPadControl1.MaxEntryLength = e.MaxChars

                    KeyPadControl1.Rows = 4
                    KeyPadControl1.Cols = 10

                    KeyPadControl1.InitStandardAlphaLayoutWithBKSpace(Me.lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, m_eButtonTheme, _
                                                                 cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize(), cGlobalOptions.GetOption.DefaultFontStyle)

                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeENTER, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonBack) 'Enable Back button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeESC, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel) 'Enable Cancel button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeCLEAR, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel) 'Enable Cancel button
                    KeyPadControl1.SetButtonProps(CustomControl.Keypad.Keypadkey.enumButtonType.eBtnTypeSPACE, eEnumButtonAction.eeServiceButton, cUsrTxt.cExtendedInputCodes.eeActionServiceButtonCancel)

                    SafeSetKeyPadVisible(True)
                ' Any other format restores the form's starting size and location and shows up to
                ' three buttons in one row, with the prompt text kept as the prompt. The button
                ' codes follow one mapping for every prompt type: OK is 1, Cancel is 2, Back is 3.
                Case Else
                    Me.Title = ""
                    'User defined.
                    Me.lblDisplay.Visible = False
                    Me.lblDisplay.Text = String.Empty

                    MyBase.Size = m_objInitSize
                    MyBase.Location = m_objInitLocation

                    KeyPadControl1.Size = New Drawing.Size(329, 60)
                    KeyPadControl1.Location = New Drawing.Point(40, 219)
                    KeyPadControl1.ResetButtons()

                    KeyPadControl1.ResetText()
                    KeyPadControl1.Rows = 1
                    KeyPadControl1.Cols = 3

                    Dim bShow As Boolean = True

                    Select Case e.PromptType
                        Case ceServiceEFT.EftPromptArgs.ePromptType.eOK
                            ' Buttons fill the slots left to right. For example, eBACK_OK puts
                            ' Back (code 3) in slot 1 and OK (code 1) in slot 2, so a handler
                            ' should go by the code and not the slot.
                            ButtonText(1, cUsrTxt.Txt("OK"), eEnumButtonAction.eeServiceButton, 1)

                        Case ceServiceEFT.EftPromptArgs.ePromptType.eCancel
                            ButtonText(1, cUsrTxt.Txt("Cancel"), eEnumButtonAction.eeServiceButton, 2)

                        Case ceServiceEFT.EftPromptArgs.ePromptType.eOK_CANCEL
                            ButtonText(1, cUsrTxt.Txt("OK"), eEnumButtonAction.eeServiceButton, 1)
                            ButtonText(2, cUsrTxt.Txt("Cancel"), eEnumButtonAction.eeServiceButton, 2)

                        Case ceServiceEFT.EftPromptArgs.ePromptType.eBACK
                            ButtonText(1, cUsrTxt.Txt("Back"), eEnumButtonAction.eeServiceButton, 3)

                        Case ceServiceEFT.EftPromptArgs.ePromptType.eBACK_OK
                            ButtonText(1, cUsrTxt.Txt("Back"), eEnumButtonAction.eeServiceButton, 3)
                            ButtonText(2, cUsrTxt.Txt("OK"), eEnumButtonAction.eeServiceButton, 1)

                        Case ceServiceEFT.EftPromptArgs.ePromptType.eBACK_CANCEL
                            ButtonText(1, cUsrTxt.Txt("Back"), eEnumButtonAction.eeServiceButton, 3)
                            ButtonText(2, cUsrTxt.Txt("Cancel"), eEnumButtonAction.eeServiceButton, 2)

                        Case ceServiceEFT.EftPromptArgs.ePromptType.eOK_BACK_CANCEL
                            ButtonText(1, cUsrTxt.Txt("OK"), eEnumButtonAction.eeServiceButton, 1)
                            ButtonText(2, cUsrTxt.Txt("Back"), eEnumButtonAction.eeServiceButton, 3)
                            ButtonText(3, cUsrTxt.Txt("Cancel"), eEnumButtonAction.eeServiceButton, 2)

                    End Select

                    ' bShow is never changed from True, so the keypad is shown even when
                    ' PromptType matches no case and no buttons were added.
                    SafeSetKeyPadVisible(bShow)


            End Select

            ' This runs after every format, including Case Else, so the location restored from
            ' m_objInitLocation is replaced by centring on the parent.
            Me.CenterToParent()

        End If

    End Sub

    ''' <summary>
    ''' Replaces the keypad with one Cancel button that carries the cancel-transaction action. It
    ''' first puts the keypad back to its starting size and location, in case a prompt layout
    ''' resized it.
    ''' </summary>
    Private Sub SafeShowCancelTransactionButton()

        If InvokeRequired Then
            Dim D As New DelegateShowCancelTransactionButton(AddressOf SafeShowCancelTransactionButton)
            Try
                Invoke(D)
            Catch exc As Exception
            End Try
        Else
            m_objButtonReplyStatus = Nothing

            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 1

            ButtonText(1, cUsrTxt.Txt("Cancel"), eEnumButtonAction.eCancelTransaction, 1)
            SafeSetKeyPadVisible(True)
        End If

    End Sub
    ''' <summary>
    ''' Shows one button per text in arrButtons, all in a single row, together with a title and
    ''' prompt. Each button is tagged with the question it answers.
    ''' </summary>
    Private Sub SafeShowOnQuestionButtons(ByVal arrButtons As ArrayList, ByVal szTitle As String, ByVal szPrompt As String, ByVal iQuestionID As Integer)

        If InvokeRequired Then
            Dim D As New DelegateShowOnQuestionButtons(AddressOf SafeShowOnQuestionButtons)
            Try
                Invoke(D, arrButtons, szTitle, szPrompt, iQuestionID)
            Catch exc As Exception
            End Try
        Else
            m_objButtonReplyStatus = Nothing

            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            ' The column count equals the number of texts. For example, three texts give a 1x3
            ' grid; an empty list gives zero columns and adds no buttons.
            KeyPadControl1.Cols = arrButtons.Count

            Me.Title = szTitle
            Me.Prompt = szPrompt

            Dim iCount As Integer = 1
            For Each szText As String In arrButtons
                ' Buttons are numbered from 1 in list order, and that index is also the button's
                ' code. The question id goes into the item's second data slot, so a press can be
                ' matched to both the answer and the question.
                ButtonText(iCount, cUsrTxt.Txt(szText), eEnumButtonAction.eQuestion, iCount).m_objItemData2 = iQuestionID
                iCount += 1
            Next

            SafeSetKeyPadVisible(True)

        End If

    End Sub
    ''' <summary>
    ''' Shows or hides the separate btnCancel and sets how many presses it needs before cancelling.
    ''' </summary>
    Private Sub SafeShowTimeOutButton(ByVal bShow As Boolean, ByVal iNumClicksToCancel As Integer)

        If InvokeRequired Then
            Dim D As New DelegateShowTimeOutButton(AddressOf SafeShowTimeOutButton)
            Try
                Invoke(D, bShow, iNumClicksToCancel)
            Catch exc As Exception
            End Try
        Else
            btnCancel.Visible = bShow
            ' The counter restarts on every call, so presses made while an earlier setting applied
            ' do not count toward the new iNumClicksToCancel.
            m_iCancelClickTimes = 0     'Always init to 0.
            m_iNumClicksToCancel = iNumClicksToCancel
        End If

    End Sub
    ''' <summary>
    ''' Shows one "Cancel Transaction" button with the abort action for that hospitality service.
    ''' Unlike the other single-button methods, it keeps the keypad's current size and location and
    ''' does not clear m_objButtonReplyStatus.
    ''' </summary>
    Private Sub SafeShowWorldPayAbortButton(ByVal eCommand As cWorldPayHosp.StatusEventArgs.eCommand)

        If InvokeRequired Then
            Dim D As New DelegateShowWorldPayAbortButton(AddressOf SafeShowWorldPayAbortButton)
            Try
                Invoke(D, eCommand)
            Catch exc As Exception
            End Try
        Else
            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 1
            ButtonText(1, cUsrTxt.Txt("Cancel Transaction"), eEnumButtonAction.eAbortWPTransaction, 1)
            SafeSetKeyPadVisible(True)
        End If

    End Sub
    ''' <summary>
    ''' Restores the keypad's starting geometry and shows one "Abort Transaction" button tied to the
    ''' abort-transaction action.
    ''' </summary>
    Private Sub SafeShowAbortButton()

        If InvokeRequired Then
            Dim D As New DelegateShowAbortButton(AddressOf SafeShowAbortButton)
            Try
                Invoke(D)
            Catch exc As Exception
            End Try
        Else
            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 1
            ButtonText(1, cUsrTxt.Txt("Abort Transaction"), eEnumButtonAction.eAbortTransaction, 1)
            SafeSetKeyPadVisible(True)
        End If
    End Sub

    ''' <summary>
    ''' Used when the card terminal cannot confirm an outcome: it shows a fixed message and three
    ''' buttons that share the eCheckFailed action. Codes tell them apart: 1 means the transaction
    ''' was OK, 2 means it failed, 3 means retry.
    ''' </summary>
    Private Sub SafeShowCheckTransactionButton()

        If InvokeRequired Then
            Dim D As New DelegateShowCheckTransactionButton(AddressOf SafeShowCheckTransactionButton)
            Try
                Invoke(D)
            Catch exc As Exception
            End Try
        Else
            SafeUpdateLabel("Paymentsense Cloud", "Communication with the PDQ has failed and payment may or may not have been taken.  Please manually check if the transaction was successful on the PDQ.")

            ' Buttons are not reset and Rows/Cols are not set here, so the three buttons go into
            ' whatever grid the previous call left on the keypad.
            ButtonText(1, cUsrTxt.Txt("Transaction OK"), eEnumButtonAction.eCheckFailed, 1)
            ButtonText(2, cUsrTxt.Txt("Transaction Failed"), eEnumButtonAction.eCheckFailed, 2)
            ButtonText(3, cUsrTxt.Txt("Retry"), eEnumButtonAction.eCheckFailed, 3)
            SafeSetKeyPadVisible(True)
        End If
    End Sub

    ''' <summary>
    ''' Shows a single OK button, optionally with an auto-close timeout, and writes log entries on
    ''' the way in and out. Unlike the other methods here, an exception from Invoke is logged rather
    ''' than discarded silently.
    ''' </summary>
    Private Sub SafeShowOKButton(ByVal iTimeOut As Integer)

        If InvokeRequired Then
            Dim D As New DelegateShowOKButton(AddressOf SafeShowOKButton)
            Try
                Invoke(D, iTimeOut)
            Catch exc As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SafeShowOKButton EX: " & exc.Message, cLog.SeverityLevel.eDebug)
            End Try
        Else
            cLog.Log(m_szAppPath, m_eLogID, "In SafeShowOKButton TimeOut = " & iTimeOut)

            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            ' Logs the restored keypad geometry, which helps trace layout problems on site.
            cLog.Log(m_szAppPath, m_eLogID, "In SafeShowOKButton Size = " & m_objInitKeypadSize.Width & " X " & m_objInitKeypadSize.Height)
            cLog.Log(m_szAppPath, m_eLogID, "In SafeShowOKButton Location = " & m_objInitKeypadLocation.X & " X " & m_objInitKeypadLocation.Y)

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 1
            m_objButtonReplyStatus = Nothing

            ' Only a positive timeout replaces AutoCloseTimeOut. Zero or a negative value leaves
            ' the previously set timeout in place.
            If iTimeOut > 0 Then
                AutoCloseTimeOut = iTimeOut
            End If

            ButtonText(1, cUsrTxt.Txt("OK"), eEnumButtonAction.eOKButton, 1)
            SafeSetKeyPadVisible(True)

            cLog.Log(m_szAppPath, m_eLogID, "Out SafeShowOKButton")

            ' Called last, after the button is shown and logged, so the refresh covers the final
            ' layout.
            RefreshAndValidate()

        End If
    End Sub

    ''' <summary>
    ''' Asks whether a duplicate transaction should be forced, using Yes (code 1) and No (code 2)
    ''' with the force-transaction action. These labels are passed as written and do not go through
    ''' cUsrTxt.Txt.
    ''' </summary>
    Private Sub SafeShowForceDuplicateButton()

        If InvokeRequired Then
            Dim D As New DelegateSafeShowForceDuplicateButton(AddressOf SafeShowForceDuplicateButton)
            Try
                Invoke(D)
            Catch exc As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SafeShowForceDuplicateButton EX: " & exc.Message, cLog.SeverityLevel.eDebug)
            End Try
        Else
            SafeUpdateLabel("Verifone Point", "Duplicate Transaction Force It ?")
            ButtonText(1, "Yes", eEnumButtonAction.eForceTransaction, 1)
            ButtonText(2, "No", eEnumButtonAction.eForceTransaction, 2)
            SafeSetKeyPadVisible(True)
        End If
    End Sub

    ''' <summary>
    ''' Asks the operator to confirm the customer's signature, with Yes as code 1 and No as code 2.
    ''' </summary>
    Private Sub SafeShowSignatureButton(ByVal szTitle As String, ByVal iTimeOut As Integer)

        If InvokeRequired Then
            Dim D As New DelegateSafeShowSignatureButton(AddressOf SafeShowSignatureButton)
            Try
                Invoke(D, szTitle, iTimeOut)
            Catch exc As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SafeShowSignatureButton EX: " & exc.Message, cLog.SeverityLevel.eDebug)
            End Try
        Else
            SafeUpdateLabel(szTitle, "Signature OK ?")
            ButtonText(1, "Yes", eEnumButtonAction.eConfirmSignature, 1)
            ButtonText(2, "No", eEnumButtonAction.eConfirmSignature, 2)
            ' The third argument, 2, is the code of the No button.
            SafeSetKeyPadVisibleWithTimeout(True, iTimeOut, 2, 1)  'default Don't take
        End If

    End Sub

    ''' <summary>
    ''' Shows a general prompt whose buttons come from arrButtonText and which falls back to
    ''' eDefaultButton when the timeout expires. Each button uses the eSafeShowButtonPrompt action,
    ''' with its 1-based position as its code.
    ''' </summary>
    Private Sub SafeShowButtonPrompt(ByVal szTitle As String, ByVal szPrompt As String, ByVal iTimeOut As Integer, ByVal eDefaultButton As frmPopupBase.eButtonSelected, ByVal arrButtonText() As String)

        If InvokeRequired Then
            Dim D As New DelegateSafeShowButtonPrompt(AddressOf SafeShowButtonPrompt)
            Try
                Invoke(D, szTitle, szPrompt, iTimeOut, eDefaultButton, arrButtonText)
            Catch exc As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SafeShowButtonPrompt EX: " & exc.Message, cLog.SeverityLevel.eDebug)
            End Try
        Else
            SafeUpdateLabel(szTitle, szPrompt)

            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            ' Cols is set to 1 whatever the number of texts in arrButtonText.
            KeyPadControl1.Cols = 1

            lblDisplay.Visible = False
            lblDisplay.Text = ""

            ' The default button is stored on the form and also passed to the timeout call, so
            ' both paths have the same default.
            m_eSelectedButtonPrompt = eDefaultButton

            Dim iIndex As Integer = 1
            For Each szText As String In arrButtonText
                ' Codes follow array order: for {"Yes","No"}, Yes gets 1 and No gets 2. The texts
                ' are used as given, without going through cUsrTxt.Txt.
                ButtonText(iIndex, szText, eEnumButtonAction.eSafeShowButtonPrompt, iIndex)
                iIndex += 1
            Next
            SafeSetKeyPadVisibleWithTimeout(True, iTimeOut, eDefaultButton, 1)

        End If
    End Sub

#End Region

End Class
