' Rebuilds the main POS form whenever the engine moves from one screen mode to another.
' DoTheLayout receives the mode being left and the current transaction, then takes one of three
' device-mode branches: small, normal or portrait. Each branch hides the form's child controls it
' does not want on a real mode change, resizes them with SafeSizeControls, and then runs a
' per-mode Select. That Select sets grid sizes, password and decimal settings on the shared
' MainKeyboard, NumericKeyboard, FunctionBar and QuickServiceKeyboard before calling their
' Safe…Init routines and making controls visible. CurrentMode must already hold the new mode when
' this runs, because every decision compares it against eLastMode.
Imports EposDatabase
Imports Speech.Synthesis
Imports Speech.AudioFormat
Imports CustomControl.KeyboardControl
Imports SoapApis

Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Lays out the screen for Me.CurrentMode, with eLastMode giving the previous mode. Some steps
    ''' only run when the mode really changed, and some only when coming from eMenu, eProgramMode or
    ''' eCondmentMode. objTrans may be Nothing. In that case the sales branches blank the journal's
    ''' mode text and skip FillJournal, and the normal and portrait report branches skip
    ''' WritePendingSales. Every other call receives objTrans exactly as given.
    ''' </summary>
    Private Sub DoTheLayout(ByVal eLastMode As eMode, ByRef objTrans As cTransaction)
        ' The device mode chooses the whole layout family. An enumDeviceMode value with no Case
        ' here falls straight through, so the form is neither swept, resized nor re-initialised.
        Select Case gblOptions.eDeviceMode
            Case enumDeviceMode.eSmallDevice
                '*** Small Device Layout ***
                m_objTablePlan.EnableTimer = False
                ' The sweep only runs when the mode really changes. Laying out the same mode again
                ' keeps current visibility and only redoes sizing and the per-mode setup below.
                If eLastMode <> Me.CurrentMode Then
                    '*** Clean up the other screen elements ***
                    For Each objControl As Control In Me.m_ObjBaseForm.Controls
                        ' Each control gets its own Try, so an exception from one Visible setter
                        ' goes to DoAssert and the loop moves on to the next control.
                        Try
                            ' Every control that is not a status bar is hidden here, with no list
                            ' of survivors. This differs from the normal and portrait branches. As
                            ' a result, each small-device mode Case below must switch on every
                            ' control it needs, or that control stays hidden.
                            If TypeOf objControl Is CustomControl.StatusBarControl = False Then
                                objControl.Visible = False
                            Else
                                'dont want to show the statusbar on the customer kiosk screen
                                If Me.CustomerKioskScreen = False Then
                                    ' The status bar is the one control whose visibility depends
                                    ' on CustomerKioskScreen rather than being forced off.
                                    objControl.Visible = True
                                Else
                                    objControl.Visible = False
                                End If
                            End If
                        Catch ex As Exception
                            DoAssert(ex)
                        End Try
                        ' These CleanMemory calls sit outside the Try. An exception from one of
                        ' them leaves the loop and DoTheLayout instead of going to DoAssert. Each
                        ' call runs after that control has already been hidden above.
                        If TypeOf objControl Is CustomControl.Keypad Then
                            DirectCast(objControl, CustomControl.Keypad).CleanMemory()
                        End If
                        If TypeOf objControl Is CustomControl.KeyboardControl Then
                            DirectCast(objControl, CustomControl.KeyboardControl).CleanMemory()
                        End If
                        If TypeOf objControl Is CustomControl.TablePlan Then
                            DirectCast(objControl, CustomControl.TablePlan).CleanMemory()
                        End If
                        If TypeOf objControl Is CustomControl.ReportView Then
                            DirectCast(objControl, CustomControl.ReportView).CleanMemory()
                        End If
                        If TypeOf objControl Is CustomControl.CustomJournal Then
                            DirectCast(objControl, CustomControl.CustomJournal).CleanMemory()
                        End If
                    Next
                End If
                ' Sizing runs on every call, even when the mode is unchanged. It comes after the
                ' visibility sweep and before any keyboard grid is altered below.
                SafeSizeControls()
                'Set the numeric keyboards decimal places to zero (it may have been set for pluoptions)
                Me.NumericKeyboard.DecimalPlaces = 0

                ' Small-device per-mode setup. eCondmentMode, eShowAdjustments, eEmployeeRewards,
                ' eTablePlanSignedOff and eNONE have no Case here. After a mode change they are
                ' left with everything but the status bar hidden.
                Select Case Me.CurrentMode
                    Case eMode.eProgramMode

                        ' The form's background image is turned off in every mode except eMenu.
                        ' The Nothing check guards the form reference.
                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        'Start with 25 Programming buttons
                        Me.MainKeyboard.KeysAccross = 5
                        ' 5 across by 5 down gives 25 keys. This is smaller than the 8 by 6 = 48
                        ' used for program mode in the normal and portrait layouts.
                        Me.MainKeyboard.KeysDown = 5
                        Me.MainKeyboard.TitleBar = False
                        Me.MainKeyboard.TextPane = False

                        ' The grid, title bar and text pane are fixed before
                        ' SafeInitProgramKeyboard(True), and the keyboard is shown after it. The
                        ' sweep hid the report viewer, so after ProgramReport it has to be made
                        ' visible again explicitly.
                        SafeInitProgramKeyboard(True)
                        Me.MainKeyboard.Visible = True

                        'init the program report
                        Me.ProgramReport()
                        Me.m_objReportViewer.Visible = True
                    ' Split bill only shows the program panel. On a mode change the sweep has
                    ' already hidden the keyboards and journal, so nothing else appears.
                    Case eMode.eSplitBill
                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        Me.m_objProgPanel.Visible = True
                    ' Unlike the normal and portrait layouts, the small-device reports screen does
                    ' not call WritePendingSales before showing the reports keyboard.
                    Case eMode.eReportMode
                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        Me.MainKeyboard.KeysAccross = 5
                        Me.MainKeyboard.KeysDown = 5
                        Me.MainKeyboard.TitleBar = False

                        SafeInitReportsKeyboard(True)
                        ' The viewer is cleared, given the terminal's button theme and shown.
                        ' ShowScrollKeys is only switched on in this small-device branch.
                        Me.m_objReportViewer.ClearReport()

                        Me.MainKeyboard.Visible = True
                        Me.m_objReportViewer.ButtonTheme = gblOptions.cThisECR.ButtonTheme
                        Me.m_objReportViewer.ShowScrollKeys = True
                        Me.m_objReportViewer.Visible = True
                    ' Payment screen: the journal, main keyboard and usually the numeric pad are
                    ' all re-shown, because the small-device sweep hid them.
                    Case eMode.ePaymentScreen

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        '*** Payment Screen ***
                        If gblOptions.cThisECR.HandHeldQtrScreen Then
                            ' A handheld quarter screen gets a 4-wide, 5-deep grid, otherwise 5
                            ' wide and 4 deep. Both hold 20 keys, only transposed.
                            Me.MainKeyboard.KeysAccross = 4
                            Me.MainKeyboard.KeysDown = 5
                        Else
                            Me.MainKeyboard.KeysAccross = 5
                            Me.MainKeyboard.KeysDown = 4
                        End If

                        ' The eMenu branch can set Password to True on this same pad. Every mode
                        ' that shows the pad for entry switches it back off.
                        Me.NumericKeyboard.Password = False

                        Me.m_ObjJournal.Visible = True

                        Me.MainKeyboard.TitleBar = False
                        ' The journal is made visible before SafeInitPaymentKeyboard receives it,
                        ' along with two True flags and the transaction.
                        SafeInitPaymentKeyboard(Me.m_ObjJournal, True, True, objTrans)
                        Me.MainKeyboard.Visible = True

                        ' This replaces the DecimalPlaces of 0 set after sizing. With
                        ' ECR_ENT_QTY_PLACES set the pad takes 2 decimal places, otherwise 0.
                        If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                            Me.NumericKeyboard.DecimalPlaces = 2
                        Else
                            Me.NumericKeyboard.DecimalPlaces = 0
                        End If

                        ' In kiosk POS mode the numeric pad is not shown, so it stays hidden from
                        ' the sweep. Every other POS mode shows it.
                        If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Visible = True
                        End If
                    ' PLU options show the button-options list beside the journal. MainKeyboard is
                    ' not re-shown here, so after a mode change it stays hidden.
                    Case eMode.ePluOptions

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        Me.m_objButtonOptionsListControl.Visible = True

                        Me.m_ObjJournal.Visible = True
                        If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                            Me.NumericKeyboard.DecimalPlaces = 2
                        Else
                            Me.NumericKeyboard.DecimalPlaces = 0
                        End If

                        ' Password is only reset when the pad is about to be shown. In kiosk mode
                        ' the pad keeps whatever Password value it last had.
                        If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Password = False
                            Me.NumericKeyboard.Visible = True
                        End If
                    ' Adjustment/rewards follows the payment layout step for step, but calls
                    ' SafeInitAdjustmentRewardsKeyboard instead of the payment initialiser.
                    Case eMode.eAdjustmentRewards

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        '*** Adjustment/Rewards Screen ***
                        If gblOptions.cThisECR.HandHeldQtrScreen Then
                            Me.MainKeyboard.KeysAccross = 4
                            Me.MainKeyboard.KeysDown = 5
                        Else
                            Me.MainKeyboard.KeysAccross = 5
                            Me.MainKeyboard.KeysDown = 4
                        End If

                        Me.NumericKeyboard.Password = False

                        Me.m_ObjJournal.Visible = True

                        Me.MainKeyboard.TitleBar = False
                        SafeInitAdjustmentRewardsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                        Me.MainKeyboard.Visible = True
                        If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                            Me.NumericKeyboard.DecimalPlaces = 2
                        Else
                            Me.NumericKeyboard.DecimalPlaces = 0
                        End If

                        If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Visible = True
                        End If
                    Case eMode.eTablePlan

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' The numeric pad is only rebuilt when arriving from eMenu. A single
                        ' cButton with text "00", key type ktNumeric, the global font and colours,
                        ' and KeyOffset 51 is passed to InitFromButton. Arriving from any other
                        ' mode leaves the pad as it was.
                        If eLastMode = eMode.eMenu Then
                            Me.NumericKeyboard.Password = False
                            Dim RowZeroBtn As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.ktMain)
                            RowZeroBtn.KeyText = "00"
                            RowZeroBtn.FontName = cGlobalOptions.GetOption.DefaultFontName
                            RowZeroBtn.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                            RowZeroBtn.FontSize = GetDefaultFontSize()
                            RowZeroBtn.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                            RowZeroBtn.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                            RowZeroBtn.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ktNumeric
                            RowZeroBtn.KeyOffset = 51
                            NumericKeyboard.InitFromButton(gblOptions.szAppPath, 1, 1, RowZeroBtn)
                        End If

                        ' The table plan is loaded with the journal, Nothing, the transaction and
                        ' True. The table plan timer was switched off at the top of this branch,
                        ' and nothing in this method turns it back on.
                        Me.LoadTablePlan(Me.m_ObjJournal, Nothing, objTrans, True)
                    Case eMode.eSalesMode

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' Inside the sales Case this condition only repeats the image setting made
                        ' just above.
                        If eLastMode = eMode.eMenu AndAlso Not m_ObjBaseForm Is Nothing Then m_ObjBaseForm.BackImageVisible = False

                        ' InitJournalCurrency(0) runs before FillJournal further down writes the
                        ' transaction into the journal.
                        Me.InitJournalCurrency(0)

                        If eLastMode = eMode.eMenu Then
                            Me.NumericKeyboard.Password = False
                            ' Same "00" button rebuild as the table plan case. It only runs when
                            ' leaving eMenu, where the pad may have been left with Password on.
                            Dim RowZeroBtn As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.ktMain)
                            RowZeroBtn.KeyText = "00"
                            RowZeroBtn.FontName = cGlobalOptions.GetOption.DefaultFontName
                            RowZeroBtn.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                            RowZeroBtn.FontSize = GetDefaultFontSize()
                            RowZeroBtn.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                            RowZeroBtn.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                            RowZeroBtn.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ktNumeric
                            RowZeroBtn.KeyOffset = 51
                            NumericKeyboard.InitFromButton(gblOptions.szAppPath, 1, 1, RowZeroBtn)
                        End If

                        ' The function bar's title bar is set even on the quick-service path,
                        ' which does not show the function bar.
                        Me.FunctionBar.TitleBar = True

                        ' Quick service puts QuickServiceKeyboard in place of the function bar.
                        ' Both it and MainKeyboard get 5 by 5 grids, with MainKeyboard's title bar
                        ' off and the quick-service one on.
                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickServiceMode Then
                            '*** Quick Service Screen ***
                            Me.MainKeyboard.KeysAccross = 5
                            Me.MainKeyboard.KeysDown = 5
                            Me.MainKeyboard.TitleBar = False
                            ' The home-button request goes to the quick-service keyboard, ahead of
                            ' SafeInitQuickServiceKeyboard. The arguments are the app path, 53 and
                            ' cGlobalFlags.FunctionCols.
                            QuickServiceKeyboard.SetWantHomeButton(gblOptions.szAppPath, 53, cGlobalFlags.FunctionCols, True)
                            QuickServiceKeyboard.KeysAccross = 5
                            QuickServiceKeyboard.KeysDown = 5
                            QuickServiceKeyboard.TitleBar = True

                            SafeInitQuickServiceKeyboard()
                            Me.QuickServiceKeyboard.Visible = True
                        Else
                            '*** Sales Screen ***
                            If gblOptions.cThisECR.HandHeldQtrScreen Then
                                ' A handheld quarter screen gets 3 by 5 = 15 main keys, otherwise
                                ' 4 by 7 = 28. The function bar is a single column of 7 either
                                ' way.
                                Me.MainKeyboard.KeysAccross = 3
                                Me.MainKeyboard.KeysDown = 5
                            Else
                                Me.MainKeyboard.KeysAccross = 4
                                Me.MainKeyboard.KeysDown = 7
                            End If

                            Me.FunctionBar.KeysAccross = 1
                            Me.FunctionBar.KeysDown = 7
                            Me.MainKeyboard.TitleBar = True

                            ' The home-button request and grid are set before SafeInitFunctionBar
                            ' builds the SalesMode bar for this transaction, and the bar is shown
                            ' last.
                            FunctionBar.SetWantHomeButton(gblOptions.szAppPath, 53, cGlobalFlags.FunctionCols, True)
                            SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.SalesMode, True, objTrans, False)
                            Me.FunctionBar.Visible = True
                        End If

                        ' The journal steps are skipped entirely when m_ObjJournal is Nothing in
                        ' the small-device layout.
                        If Me.m_ObjJournal Is Nothing = False Then
                            If Not objTrans Is Nothing Then
                                ' Mode text comes from the wastage flags when IsWastage is True,
                                ' and otherwise from RefundFlags.JournalText. With no transaction
                                ' it is cleared to an empty string.
                                If objTrans.WastageFlags.IsWastage = True Then
                                    Me.m_ObjJournal.ModeText = objTrans.WastageFlags.JournalText
                                Else
                                    Me.m_ObjJournal.ModeText = objTrans.RefundFlags.JournalText
                                End If

                                ' FillJournal writes the transaction into the journal, using this
                                ' ECR's settings, the Normal add type and the rear form.
                                objTrans.FillJournal(Me.m_ObjJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.Normal, m_objRearForm)
                            Else
                                Me.m_ObjJournal.ModeText = String.Empty
                            End If

                            ' HideRunningTotals follows optHideJournalTotal each time sales is
                            ' laid out. This restores the option after payment-style screens
                            ' forced totals visible.
                            Me.m_ObjJournal.HideRunningTotals = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.optHideJournalTotal)
                        End If

                        Dim boolShowKeyboards As Boolean = True

                        ' Coming back from eCondmentMode the main keyboard is not re-initialised
                        ' and keeps the keyboard it already holds. From any other previous mode,
                        ' including sales itself, the default keyboard level is loaded again.
                        If eLastMode = eMode.eCondmentMode Then
                            boolShowKeyboards = False
                        Else
                            boolShowKeyboards = True
                        End If

                        If Me.CurrentMode = eMode.eSalesMode Then
                            If boolShowKeyboards Then
                                ' MainDefaultKeyboardLevel picks a keyboard number for this
                                ' transaction, and SafeInitMainKeyboard loads it. The fourth flag
                                ' is False here, while the normal and portrait layouts pass True.
                                Dim SalesKeyboardInfo As cMainDefaultKeyboardLevelResult = MainDefaultKeyboardLevel(True, objTrans)
                                SafeInitMainKeyboard(SalesKeyboardInfo.m_lKeyboardNo, True, False, False, objTrans, 1)
                            End If

                            ' The main keyboard and journal are shown in both cases, because the
                            ' small-device sweep hid them.
                            Me.MainKeyboard.Visible = True
                            Me.m_ObjJournal.Visible = True
                        End If
                    ' eMenu is the only mode that turns the form's background image on. All other
                    ' modes turn it off.
                    Case eMode.eMenu

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = True
                        End If

                        ' ClearAllKeyboards runs before either menu style is built.
                        Me.ClearAllKeyboards()

                        '*** Main Menu Screen ***
                        If gblOptions.cThisECR.MainMenuKeyboard > 0 Then

                            ' When a MainMenuKeyboard is configured (greater than 0), the menu is
                            ' an 11 by 6 = 66-key main keyboard. The numeric pad is rebuilt and
                            ' drawn but not shown in this path, so after a mode change it stays
                            ' hidden.
                            Me.MainKeyboard.KeysAccross = 11
                            Me.MainKeyboard.KeysDown = 6
                            Me.MainKeyboard.TitleBar = False
                            Me.MainKeyboard.TextPane = False
                            SafeInitMainMenuKeyboard(True)
                            Me.MainKeyboard.Visible = True
                            Me.InitButtonMatrix(Me.NumericKeyboard, False)
                            Me.NumericKeyboard.DrawKeyboard(False, 1, 1)
                        Else
                            ' With no menu keyboard configured, the numeric pad acts as the menu
                            ' pad. Password is switched on, and HeaderSize is set to 0 only in
                            ' this small-device branch. The matrix is then drawn before the
                            ' menu-pad buttons are added.
                            Me.NumericKeyboard.Password = True
                            Me.NumericKeyboard.HeaderSize = 0
                            Me.InitButtonMatrix(Me.NumericKeyboard, False)
                            Me.NumericKeyboard.DrawKeyboard(False, 1, 1)
                            'init ALSO initailises the buttons
                            SafeShowMenuPadButtons()
                            SafeShowNewMenuPadButtons()
                            ' The pad is only made visible when the licence product is
                            ' eProduct.CoreEPOS. EnableMenuPad(True) runs whatever the product.
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.CoreEPOS Then
                                Me.NumericKeyboard.Visible = True
                            End If
                            EnableMenuPad(True)
                        End If
                End Select
            ' The normal layout keeps a list of survivors instead of hiding everything. It has
            ' extra modes (eShowAdjustments, eEmployeeRewards, eTablePlanSignedOff) and ends with
            ' a terminal-lock check.
            Case enumDeviceMode.eNormal
                '*** Normal Layout ***
                m_objTablePlan.EnableTimer = False
                If eLastMode <> Me.CurrentMode Then
                    'Screens that we want to show
                    Dim tmp As New ArrayList
                    ' tmp holds the controls the sweep must not hide: the screensaver when one
                    ' exists, plus the keyboards and journal the new mode uses. Program, report,
                    ' menu, split-bill and table-plan modes add none, so only the screensaver
                    ' survives.
                    If m_objScreenSaver Is Nothing = False Then tmp.Add(m_objScreenSaver)
                    Select Case Me.CurrentMode
                        Case eMode.eSalesMode
                            tmp.Add(MainKeyboard)
                            tmp.Add(NumericKeyboard)
                            tmp.Add(Me.m_ObjJournal)
                        Case eMode.ePaymentScreen
                            tmp.Add(MainKeyboard)
                            tmp.Add(Me.m_ObjJournal)
                            tmp.Add(NumericKeyboard)
                        Case eMode.eAdjustmentRewards
                            tmp.Add(MainKeyboard)
                            tmp.Add(Me.m_ObjJournal)
                            tmp.Add(NumericKeyboard)
                        Case eMode.ePluOptions
                            tmp.Add(Me.m_ObjJournal)
                            tmp.Add(NumericKeyboard)
                        ' Condiment mode also keeps m_objFunctionBar. There is no eCondmentMode
                        ' Case in the per-mode Select below, so this list is all that decides what
                        ' stays visible.
                        Case eMode.eCondmentMode
                            tmp.Add(MainKeyboard)
                            tmp.Add(Me.m_ObjJournal)
                            tmp.Add(NumericKeyboard)
                            tmp.Add(m_objFunctionBar)
                        Case eMode.eTablePlanSignedOff

                    End Select

                    '*** Clean up the other screen elements ***
                    For Each objControl As Control In Me.m_ObjBaseForm.Controls
                        ' Controls found in tmp are left exactly as they are, neither shown nor
                        ' hidden. A survivor that was already hidden stays hidden until its mode
                        ' Case sets Visible.
                        Try
                            If TypeOf objControl Is CustomControl.StatusBarControl = False Then
                                ' Contains compares by reference, so each survivor must be the
                                ' same control instance that sits in m_ObjBaseForm.Controls.
                                If tmp.Contains(objControl) = False Then
                                    objControl.Visible = False
                                End If
                            Else
                                'dont want to show the statusbar on the customer kiosk screen
                                If Me.CustomerKioskScreen = False Then
                                    ' The status bar is shown unless CustomerKioskScreen is set.
                                    ' Visible is only assigned when the value would actually
                                    ' change.
                                    If objControl.Visible = False Then
                                        objControl.Visible = True
                                    End If
                                Else
                                    If objControl.Visible = True Then
                                        objControl.Visible = False
                                    End If
                                End If

                            End If
                        Catch ex As Exception
                            DoAssert(ex)
                        End Try
                    Next
                    ' The list is local and emptied once the sweep ends. Nothing after this point
                    ' consults it.
                    tmp.Clear()

                End If
                ' Sizing and the DecimalPlaces reset run on every normal-layout call, whether or
                ' not the mode changed.
                SafeSizeControls()
                'Set the numeric keyboards decimal places to zero (it may have been set for pluoptions)
                Me.NumericKeyboard.DecimalPlaces = 0

                ' Normal per-mode setup. eCondmentMode has no Case and eNONE does nothing, so
                ' those modes keep only what the sweep left.
                Select Case Me.CurrentMode
                    Case eMode.eProgramMode

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If eLastMode = eMode.eMenu AndAlso Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' 8 across by 6 down gives 48 program keys, with no title bar or text
                        ' pane.
                        Me.MainKeyboard.KeysAccross = 8
                        Me.MainKeyboard.KeysDown = 6
                        Me.MainKeyboard.TitleBar = False
                        Me.MainKeyboard.TextPane = False

                        SafeInitProgramKeyboard(True)
                        Me.MainKeyboard.Visible = True

                        'init the program report
                        Me.ProgramReport()

                        ' The program panel is only shown while a program form is open in
                        ' m_objCurrentProgForm. Otherwise only the keyboard is shown after
                        ' ProgramReport.
                        If Not Me.m_objCurrentProgForm Is Nothing Then
                            Me.m_objProgPanel.Visible = True
                        End If
                    ' Split bill shows the program panel and nothing else, as on small devices.
                    Case eMode.eSplitBill

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        Me.m_objProgPanel.Visible = True
                    ' Report mode first passes a non-Nothing transaction to WritePendingSales. The
                    ' business date, current clerk, SendSalesToTerminal and the background-writing
                    ' option come from the globals. Only after that are the 8 by 6 reports
                    ' keyboard and a cleared viewer shown.
                    Case eMode.eReportMode

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        'produce a final sales report before viewing the other reports
                        If Not objTrans Is Nothing Then WritePendingSales(objTrans, gblOptions.szAppPath, gblOptions.cThisECR, gblOptions.cThisECR.BusinessDate, True, gblOptions.cThisECR.SendSalesToTerminal, 0, gblOptions.objCurrentClerk, False, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.optPendingSalesInBackground))

                        Me.MainKeyboard.KeysAccross = 8
                        Me.MainKeyboard.KeysDown = 6
                        Me.MainKeyboard.TitleBar = False

                        SafeInitReportsKeyboard(True)
                        Me.m_objReportViewer.ClearReport()
                        Me.m_objReportViewer.ButtonTheme = gblOptions.cThisECR.ButtonTheme
                        Me.MainKeyboard.Visible = True
                        Me.m_objReportViewer.Visible = True
                    Case eMode.ePaymentScreen

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' The kiosk and non-kiosk payment screens differ only in the numeric pad.
                        ' Kiosk hides it and leaves DecimalPlaces at 0. Other modes set the
                        ' decimals from ECR_ENT_QTY_PLACES and show the pad.
                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            '*** Payment Screen ***
                            Me.NumericKeyboard.Password = False

                            Me.m_ObjJournal.Visible = True
                            ' Running totals are forced visible on the payment screen even when
                            ' optHideJournalTotal hides them in sales. Sales mode applies the
                            ' option again the next time it is laid out.
                            Me.m_ObjJournal.HideRunningTotals = False


                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6

                            'need it for paypoint pin pad
                            SafeInitPaymentKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = False
                        Else
                            '*** Payment Screen ***
                            Me.NumericKeyboard.Password = False
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                                Me.NumericKeyboard.DecimalPlaces = 2
                            Else
                                Me.NumericKeyboard.DecimalPlaces = 0
                            End If
                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6
                            SafeInitPaymentKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = True
                        End If
                    ' PLU options show the button-options list and journal with totals visible. As
                    ' in payment, kiosk hides the numeric pad and keeps DecimalPlaces at 0.
                    Case eMode.ePluOptions

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Password = False

                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.m_objButtonOptionsListControl.Visible = True
                            Me.NumericKeyboard.Visible = False
                        Else
                            Me.NumericKeyboard.Password = False
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                                Me.NumericKeyboard.DecimalPlaces = 2
                            Else
                                Me.NumericKeyboard.DecimalPlaces = 0
                            End If
                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.m_objButtonOptionsListControl.Visible = True
                            Me.NumericKeyboard.Visible = True
                        End If
                    ' eShowAdjustments and eEmployeeRewards only have a Case in this normal
                    ' layout. On small and portrait devices these modes get the sweep and sizing
                    ' only.
                    Case eMode.eShowAdjustments

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Password = False

                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False


                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6

                            ' Kiosk still gets the 8 by 6 main keyboard from
                            ' SafeInitShowAdjustmentsKeyboard. Only the numeric pad is withheld.
                            SafeInitShowAdjustmentsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = False
                        Else
                            Me.NumericKeyboard.Password = False
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                                Me.NumericKeyboard.DecimalPlaces = 2
                            Else
                                Me.NumericKeyboard.DecimalPlaces = 0
                            End If
                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6
                            SafeInitShowAdjustmentsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = True
                        End If
                    ' Employee rewards uses the same kiosk/non-kiosk split as payment, with
                    ' SafeInitEmployeeRewardsKeyboard building the main keyboard.
                    Case eMode.eEmployeeRewards

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Password = False

                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False


                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6

                            SafeInitEmployeeRewardsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = False
                        Else
                            Me.NumericKeyboard.Password = False
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                                Me.NumericKeyboard.DecimalPlaces = 2
                            Else
                                Me.NumericKeyboard.DecimalPlaces = 0
                            End If
                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6
                            SafeInitEmployeeRewardsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = True
                        End If
                    ' Adjustment/rewards follows the same split as payment, with
                    ' SafeInitAdjustmentRewardsKeyboard building the 8 by 6 main keyboard.
                    Case eMode.eAdjustmentRewards

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Password = False

                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6

                            SafeInitAdjustmentRewardsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = False
                        Else
                            Me.NumericKeyboard.Password = False
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                                Me.NumericKeyboard.DecimalPlaces = 2
                            Else
                                Me.NumericKeyboard.DecimalPlaces = 0
                            End If
                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6
                            SafeInitAdjustmentRewardsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = True
                        End If
                    Case eMode.eTablePlan

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' As on small devices, the "00" numeric-pad rebuild only happens when
                        ' arriving from the menu.
                        If eLastMode = eMode.eMenu Then
                            If Not Me.m_ObjBaseForm Is Nothing Then
                                Me.m_ObjBaseForm.BackImageVisible = False
                            End If

                            Me.NumericKeyboard.Password = False
                            Dim RowZeroBtn As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.ktMain)
                            RowZeroBtn.KeyText = "00"
                            RowZeroBtn.FontName = cGlobalOptions.GetOption.DefaultFontName
                            RowZeroBtn.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                            RowZeroBtn.FontSize = GetDefaultFontSize()
                            RowZeroBtn.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                            RowZeroBtn.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                            RowZeroBtn.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ktNumeric
                            RowZeroBtn.KeyOffset = 51
                            NumericKeyboard.InitFromButton(gblOptions.szAppPath, 1, 1, RowZeroBtn)
                        End If
                        ' The table plan loads whether or not the pad was rebuilt. Its timer stays
                        ' disabled from the top of this branch.
                        Me.LoadTablePlan(Me.m_ObjJournal, Nothing, objTrans, True)
                    ' The signed-off table plan takes the same steps and LoadTablePlan arguments
                    ' as eTablePlan. On a mode change the sweep keeps only the screensaver,
                    ' because its tmp Case adds nothing.
                    Case eMode.eTablePlanSignedOff

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If eLastMode = eMode.eMenu Then
                            If Not Me.m_ObjBaseForm Is Nothing Then
                                Me.m_ObjBaseForm.BackImageVisible = False
                            End If

                            Me.NumericKeyboard.Password = False
                            Dim RowZeroBtn As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.ktMain)
                            RowZeroBtn.KeyText = "00"
                            RowZeroBtn.FontName = cGlobalOptions.GetOption.DefaultFontName
                            RowZeroBtn.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                            RowZeroBtn.FontSize = GetDefaultFontSize()
                            RowZeroBtn.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                            RowZeroBtn.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                            RowZeroBtn.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ktNumeric
                            RowZeroBtn.KeyOffset = 51
                            NumericKeyboard.InitFromButton(gblOptions.szAppPath, 1, 1, RowZeroBtn)
                        End If
                        Me.LoadTablePlan(Me.m_ObjJournal, Nothing, objTrans, True)
                    Case eMode.eSalesMode

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If eLastMode = eMode.eMenu AndAlso Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        Me.InitJournalCurrency(0)

                        ' eLastMode is cast to KeyboardControl's own eMode and compared with that
                        ' enum's eProgramMode. The test therefore matches on the underlying
                        ' numeric value.
                        If CType(eLastMode, CustomControl.KeyboardControl.eMode) = CustomControl.KeyboardControl.eMode.eProgramMode Then
                            ' Coming back from program mode on a non-kiosk terminal, the numeric
                            ' pad is rebuilt as the menu pad and the main-menu keyboard is
                            ' initialised before the sales setup below. In kiosk mode the pad is
                            ' just hidden.
                            If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                                '*** Initalise the main menu ***
                                Me.InitButtonMatrix(Me.NumericKeyboard, True)
                                'Allow init matrix to drawthe keyboard with selection buttons
                                Me.NumericKeyboard.DrawKeyboard(False, 1, 1)
                                'init ALSO initailises the buttons
                                SafeShowMenuPadButtons()
                                SafeShowNewMenuPadButtons()

                                SafeInitMainMenuKeyboard(True)
                                ' The pad stays visible only for the eProduct.CoreEPOS licence
                                ' product, and is hidden for any other.
                                If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.CoreEPOS Then
                                    Me.NumericKeyboard.Visible = True
                                Else
                                    Me.NumericKeyboard.Visible = False
                                End If
                            Else
                                Me.NumericKeyboard.Visible = False
                            End If
                        End If

                        ' From the menu, kiosk terminals just hide the numeric pad. Others reset
                        ' Password and rebuild the pad from the single "00" button.
                        If eLastMode = eMode.eMenu Then
                            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                                Me.NumericKeyboard.Visible = False
                            Else
                                Me.NumericKeyboard.Password = False
                                Dim RowZeroBtn As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.ktMain)
                                RowZeroBtn.KeyText = "00"
                                RowZeroBtn.FontName = cGlobalOptions.GetOption.DefaultFontName
                                RowZeroBtn.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                                RowZeroBtn.FontSize = GetDefaultFontSize()
                                RowZeroBtn.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                                RowZeroBtn.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                                RowZeroBtn.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ktNumeric
                                RowZeroBtn.KeyOffset = 51
                                NumericKeyboard.InitFromButton(gblOptions.szAppPath, 1, 1, RowZeroBtn)
                            End If
                        End If


                        ' The function bar title bar is turned on before the quick-service/sales
                        ' split, so it is set on both paths.
                        Me.FunctionBar.TitleBar = True

                        ' Quick service gives both MainKeyboard and QuickServiceKeyboard 8 by 5 =
                        ' 40 keys, and the home-button request goes to the quick-service keyboard.
                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickServiceMode Then
                            '*** Quick Service Screen ***
                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 5
                            Me.MainKeyboard.TitleBar = False
                            QuickServiceKeyboard.SetWantHomeButton(gblOptions.szAppPath, 53, cGlobalFlags.FunctionCols, True)
                            QuickServiceKeyboard.KeysAccross = 8
                            QuickServiceKeyboard.KeysDown = 5
                            QuickServiceKeyboard.TitleBar = True

                            SafeInitQuickServiceKeyboard()
                            Me.QuickServiceKeyboard.Visible = True
                        Else
                            '*** Sales Screen ***
                            Me.FunctionBar.KeysAccross = 2
                            ' The function bar is 2 by 6. The main keyboard width comes from
                            ' cGlobalFlags.KeyboardCols with 6 rows, so for example 7 columns
                            ' would give 42 keys.
                            Me.FunctionBar.KeysDown = 6
                            Me.MainKeyboard.KeysAccross = cGlobalFlags.KeyboardCols
                            Me.MainKeyboard.KeysDown = 6
                            Me.MainKeyboard.TitleBar = True

                            'setup kiosk mode buttons if we need to
                            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                                ' Kiosk terminals get their own header buttons. Any other terminal
                                ' clears the function bar's header buttons first and then requests
                                ' the home button.
                                InitKioskHeaderButtons()
                            Else
                                FunctionBar.ClearHeaderButtons()
                                FunctionBar.SetWantHomeButton(gblOptions.szAppPath, 53, cGlobalFlags.FunctionCols, True)
                            End If

                            ' The SalesMode function bar is built before ScreenMode decides
                            ' whether it is shown.
                            SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.SalesMode, True, objTrans, False)
                            ' ScreenMode decides which extras appear. Full shows the bar, the
                            ' journal and, outside kiosk, the pad. FullJournalOnly hides all
                            ' three. DeptKeysOnly hides only the bar. Any other value leaves them
                            ' as they are.
                            Select Case Me.MainKeyboard.ScreenMode
                                Case eScreenMode.Full
                                    Me.FunctionBar.Visible = True
                                    Me.JournalControl.Visible = True
                                    If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                                        Me.NumericKeyboard.Visible = True
                                    End If
                                Case eScreenMode.FullJournalOnly
                                    Me.FunctionBar.Visible = False
                                    Me.JournalControl.Visible = False
                                    Me.NumericKeyboard.Visible = False
                                Case eScreenMode.DeptKeysOnly
                                    'hide these boys for now
                                    Me.FunctionBar.Visible = False
                            End Select
                        End If

                        ' Unlike the small-device branch, m_ObjJournal is used here without a
                        ' Nothing check.
                        If Not objTrans Is Nothing Then
                            If objTrans.WastageFlags.IsWastage = True Then
                                Me.m_ObjJournal.ModeText = objTrans.WastageFlags.JournalText
                            Else
                                Me.m_ObjJournal.ModeText = objTrans.RefundFlags.JournalText
                            End If
                            objTrans.FillJournal(Me.m_ObjJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.Normal, m_objRearForm)
                        Else
                            Me.m_ObjJournal.ModeText = String.Empty
                        End If

                        Dim boolShowKeyboards As Boolean = True

                        ' Journal totals follow optHideJournalTotal again, after payment-style
                        ' screens forced them visible.
                        Me.m_ObjJournal.HideRunningTotals = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.optHideJournalTotal)

                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            ' KioskMode is only ever set to True in this method.
                            Me.m_ObjJournal.KioskMode = True
                        End If

                        ' Returning from condiment mode skips keyboard re-initialisation, as on
                        ' small devices.
                        If eLastMode = eMode.eCondmentMode Then
                            boolShowKeyboards = False
                        Else
                            boolShowKeyboards = True
                        End If

                        If Me.CurrentMode = eMode.eSalesMode Then
                            If boolShowKeyboards Then
                                ' Self-service terminals load keyboard group 0 through
                                ' SafeInitKeyboardGroupsKeyboard instead of the default keyboard
                                ' level. No other layout has this branch.
                                If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.SelfServiceMode Then
                                    SafeInitKeyboardGroupsKeyboard(0, True, False, True, objTrans)
                                Else
                                    Dim SalesKeyboardInfo As cMainDefaultKeyboardLevelResult = MainDefaultKeyboardLevel(True, objTrans)
                                    SafeInitMainKeyboard(SalesKeyboardInfo.m_lKeyboardNo, True, False, True, objTrans, 1)
                                End If
                            End If
                            Me.MainKeyboard.Visible = True

                            ' FullJournalOnly has no Case here, so after MainKeyboard is shown the
                            ' numeric pad and journal stay in whatever state the earlier
                            ' ScreenMode switch left them. For Full and DeptKeysOnly, the journal
                            ' is always shown and the pad is shown outside kiosk.
                            Select Case Me.MainKeyboard.ScreenMode
                                Case eScreenMode.Full
                                    If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                                        Me.NumericKeyboard.Visible = True
                                    End If
                                    Me.m_ObjJournal.Visible = True
                                Case eScreenMode.DeptKeysOnly
                                    If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                                        Me.NumericKeyboard.Visible = True
                                    End If
                                    Me.m_ObjJournal.Visible = True
                            End Select
                        End If
                    ' The menu screen is set up as on small devices, except that HeaderSize is not
                    ' changed here.
                    Case eMode.eMenu

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = True
                        End If

                        Me.ClearAllKeyboards()

                        '*** Main Menu Screen ***
                        If gblOptions.cThisECR.MainMenuKeyboard > 0 Then

                            Me.MainKeyboard.KeysAccross = 11
                            Me.MainKeyboard.KeysDown = 6
                            Me.MainKeyboard.TitleBar = False
                            Me.MainKeyboard.TextPane = False

                            SafeInitMainMenuKeyboard(True)
                            Me.MainKeyboard.Visible = True
                            Me.InitButtonMatrix(Me.NumericKeyboard, False)
                            Me.NumericKeyboard.DrawKeyboard(False, 1, 1)
                        Else

                            ' With no menu keyboard, the password-mode numeric pad becomes the
                            ' menu. It is shown only for eProduct.CoreEPOS, and
                            ' EnableMenuPad(True) runs regardless.
                            Me.NumericKeyboard.Password = True
                            Me.InitButtonMatrix(Me.NumericKeyboard, False)
                            Me.NumericKeyboard.DrawKeyboard(False, 1, 1)
                            'init ALSO initailises the buttons
                            SafeShowMenuPadButtons()
                            SafeShowNewMenuPadButtons()
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.CoreEPOS Then
                                Me.NumericKeyboard.Visible = True
                            End If
                            EnableMenuPad(True)
                        End If
                    Case eMode.eNONE

                End Select

                ' This runs after every mode's setup. A locked terminal brings the lock control to
                ' the front and disables the keyboards, overriding anything just shown. The
                ' small-device branch has no such check.
                If Me.m_objTerminalLock Is Nothing = False AndAlso Me.m_objTerminalLock.TerminalLocked = True Then
                    Me.m_objTerminalLock.Visible = True
                    Me.m_objTerminalLock.BringToFront()
                    Me.DisableKeyboards()
                End If
            ' Portrait mirrors the normal layout, with these differences. There is no Case for
            ' eShowAdjustments or eEmployeeRewards. There is no self-service keyboard-group path.
            ' The sales ScreenMode rules differ, and the numeric pad is re-shown for every
            ' non-kiosk terminal at the end of sales setup.
            Case enumDeviceMode.ePortrait

                '*** Portrait Layout ***
                m_objTablePlan.EnableTimer = False
                If eLastMode <> Me.CurrentMode Then
                    'Screens that we want to show
                    Dim tmp As New ArrayList
                    ' The survivor list is built the same way as in the normal layout.
                    If m_objScreenSaver Is Nothing = False Then tmp.Add(m_objScreenSaver)
                    Select Case Me.CurrentMode
                        Case eMode.eSalesMode
                            tmp.Add(MainKeyboard)
                            tmp.Add(NumericKeyboard)
                            tmp.Add(Me.m_ObjJournal)
                        Case eMode.ePaymentScreen
                            tmp.Add(MainKeyboard)
                            tmp.Add(Me.m_ObjJournal)
                            tmp.Add(NumericKeyboard)
                        Case eMode.eAdjustmentRewards
                            tmp.Add(MainKeyboard)
                            tmp.Add(Me.m_ObjJournal)
                            tmp.Add(NumericKeyboard)
                        Case eMode.ePluOptions
                            tmp.Add(Me.m_ObjJournal)
                            tmp.Add(NumericKeyboard)
                        Case eMode.eCondmentMode
                            tmp.Add(MainKeyboard)
                            tmp.Add(Me.m_ObjJournal)
                            tmp.Add(NumericKeyboard)
                            tmp.Add(m_objFunctionBar)
                        Case eMode.eTablePlanSignedOff

                    End Select

                    '*** Clean up the other screen elements ***
                    For Each objControl As Control In Me.m_ObjBaseForm.Controls
                        Try
                            If TypeOf objControl Is CustomControl.StatusBarControl = False Then
                                ' As in the normal layout, a control in the list is left untouched
                                ' rather than shown, and a hidden survivor stays hidden until its
                                ' mode Case sets Visible.
                                If tmp.Contains(objControl) = False Then
                                    objControl.Visible = False
                                End If
                            Else

                                'dont want to show the statusbar on the customer kiosk screen
                                If Me.CustomerKioskScreen = False Then
                                    ' Status bar visibility is only written when it would change:
                                    ' shown unless CustomerKioskScreen is set, hidden otherwise.
                                    If objControl.Visible = False Then
                                        objControl.Visible = True
                                    End If
                                Else
                                    If objControl.Visible = True Then
                                        objControl.Visible = False
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            DoAssert(ex)
                        End Try
                    Next
                    ' The local list is emptied once the sweep ends.
                    tmp.Clear()

                End If
                ' Sizing and the DecimalPlaces reset run on every portrait call, whether or not
                ' the mode changed.
                SafeSizeControls()
                'Set the numeric keyboards decimal places to zero (it may have been set for pluoptions)
                Me.NumericKeyboard.DecimalPlaces = 0

                Select Case Me.CurrentMode
                    Case eMode.eProgramMode

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If eLastMode = eMode.eMenu AndAlso Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' Portrait program mode uses the same 8 by 6 = 48-key grid as the normal
                        ' layout.
                        Me.MainKeyboard.KeysAccross = 8
                        Me.MainKeyboard.KeysDown = 6
                        Me.MainKeyboard.TitleBar = False
                        Me.MainKeyboard.TextPane = False

                        SafeInitProgramKeyboard(True)
                        Me.MainKeyboard.Visible = True

                        'init the program report
                        Me.ProgramReport()

                        ' The program panel appears only while a program form is held in
                        ' m_objCurrentProgForm.
                        If Not Me.m_objCurrentProgForm Is Nothing Then
                            Me.m_objProgPanel.Visible = True
                        End If
                    Case eMode.eSplitBill

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        Me.m_objProgPanel.Visible = True
                    ' Pending sales are written for a non-Nothing transaction before the reports
                    ' keyboard is built, as in the normal layout.
                    Case eMode.eReportMode

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        'produce a final sales report before viewing the other reports
                        If Not objTrans Is Nothing Then WritePendingSales(objTrans, gblOptions.szAppPath, gblOptions.cThisECR, gblOptions.cThisECR.BusinessDate, True, gblOptions.cThisECR.SendSalesToTerminal, 0, gblOptions.objCurrentClerk, False, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.optPendingSalesInBackground))

                        Me.MainKeyboard.KeysAccross = 8
                        Me.MainKeyboard.KeysDown = 6
                        Me.MainKeyboard.TitleBar = False

                        SafeInitReportsKeyboard(True)
                        Me.m_objReportViewer.ClearReport()
                        Me.m_objReportViewer.ButtonTheme = gblOptions.cThisECR.ButtonTheme
                        Me.MainKeyboard.Visible = True
                        Me.m_objReportViewer.Visible = True
                    Case eMode.ePaymentScreen

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' The kiosk payment screen hides the numeric pad and keeps DecimalPlaces
                        ' at 0. Non-kiosk applies ECR_ENT_QTY_PLACES and shows the pad.
                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            '*** Payment Screen ***
                            Me.NumericKeyboard.Password = False

                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False


                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6

                            'need it for paypoint pin pad
                            SafeInitPaymentKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = False
                        Else
                            '*** Payment Screen ***
                            Me.NumericKeyboard.Password = False
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                                Me.NumericKeyboard.DecimalPlaces = 2
                            Else
                                Me.NumericKeyboard.DecimalPlaces = 0
                            End If
                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6
                            SafeInitPaymentKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = True
                        End If
                    Case eMode.ePluOptions

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' PLU options in portrait follow the normal layout's kiosk/non-kiosk split
                        ' exactly.
                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Password = False

                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.m_objButtonOptionsListControl.Visible = True
                            Me.NumericKeyboard.Visible = False
                        Else
                            Me.NumericKeyboard.Password = False
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                                Me.NumericKeyboard.DecimalPlaces = 2
                            Else
                                Me.NumericKeyboard.DecimalPlaces = 0
                            End If
                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.m_objButtonOptionsListControl.Visible = True
                            Me.NumericKeyboard.Visible = True
                        End If
                    Case eMode.eAdjustmentRewards

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' Adjustment/rewards in portrait: the 8 by 6 main keyboard comes from
                        ' SafeInitAdjustmentRewardsKeyboard, and the pad is hidden only in kiosk
                        ' mode.
                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            Me.NumericKeyboard.Password = False

                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6

                            SafeInitAdjustmentRewardsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = False
                        Else
                            Me.NumericKeyboard.Password = False
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES) Then
                                Me.NumericKeyboard.DecimalPlaces = 2
                            Else
                                Me.NumericKeyboard.DecimalPlaces = 0
                            End If
                            Me.m_ObjJournal.Visible = True
                            Me.m_ObjJournal.HideRunningTotals = False

                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 6
                            SafeInitAdjustmentRewardsKeyboard(Me.m_ObjJournal, True, True, objTrans)
                            Me.MainKeyboard.Visible = True
                            Me.NumericKeyboard.Visible = True
                        End If
                    Case eMode.eTablePlan

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' The single "00" button rebuild of the numeric pad only happens when
                        ' arriving from eMenu.
                        If eLastMode = eMode.eMenu Then
                            If Not Me.m_ObjBaseForm Is Nothing Then
                                Me.m_ObjBaseForm.BackImageVisible = False
                            End If

                            Me.NumericKeyboard.Password = False
                            Dim RowZeroBtn As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.ktMain)
                            RowZeroBtn.KeyText = "00"
                            RowZeroBtn.FontName = cGlobalOptions.GetOption.DefaultFontName
                            RowZeroBtn.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                            RowZeroBtn.FontSize = GetDefaultFontSize()
                            RowZeroBtn.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                            RowZeroBtn.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                            RowZeroBtn.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ktNumeric
                            RowZeroBtn.KeyOffset = 51
                            NumericKeyboard.InitFromButton(gblOptions.szAppPath, 1, 1, RowZeroBtn)
                        End If
                        Me.LoadTablePlan(Me.m_ObjJournal, Nothing, objTrans, True)
                    Case eMode.eTablePlanSignedOff

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        ' The signed-off table plan repeats the eTablePlan steps, including the
                        ' rebuild when coming from the menu.
                        If eLastMode = eMode.eMenu Then
                            If Not Me.m_ObjBaseForm Is Nothing Then
                                Me.m_ObjBaseForm.BackImageVisible = False
                            End If

                            Me.NumericKeyboard.Password = False
                            Dim RowZeroBtn As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.ktMain)
                            RowZeroBtn.KeyText = "00"
                            RowZeroBtn.FontName = cGlobalOptions.GetOption.DefaultFontName
                            RowZeroBtn.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                            RowZeroBtn.FontSize = GetDefaultFontSize()
                            RowZeroBtn.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                            RowZeroBtn.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                            RowZeroBtn.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ktNumeric
                            RowZeroBtn.KeyOffset = 51
                            NumericKeyboard.InitFromButton(gblOptions.szAppPath, 1, 1, RowZeroBtn)
                        End If
                        Me.LoadTablePlan(Me.m_ObjJournal, Nothing, objTrans, True)
                    Case eMode.eSalesMode

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        If eLastMode = eMode.eMenu AndAlso Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = False
                        End If

                        Me.InitJournalCurrency(0)
                        ' The enum cast compares underlying values against KeyboardControl's
                        ' eProgramMode, as in the normal layout.
                        If CType(eLastMode, CustomControl.KeyboardControl.eMode) = CustomControl.KeyboardControl.eMode.eProgramMode Then
                            If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                                '*** Initalise the main menu ***
                                Me.InitButtonMatrix(Me.NumericKeyboard, True)
                                'Allow init matrix to drawthe keyboard with selection buttons
                                Me.NumericKeyboard.DrawKeyboard(False, 1, 1)
                                'init ALSO initailises the buttons
                                SafeShowMenuPadButtons()
                                SafeShowNewMenuPadButtons()

                                SafeInitMainMenuKeyboard(True)
                                If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.CoreEPOS Then
                                    Me.NumericKeyboard.Visible = True
                                Else
                                    Me.NumericKeyboard.Visible = False
                                End If
                            Else
                                Me.NumericKeyboard.Visible = False
                            End If
                        End If

                        If eLastMode = eMode.eMenu Then
                            ' From the menu, kiosk terminals hide the pad and others rebuild it
                            ' from the "00" button.
                            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                                Me.NumericKeyboard.Visible = False
                            Else
                                Me.NumericKeyboard.Password = False
                                Dim RowZeroBtn As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 3, 4, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.ktMain)
                                RowZeroBtn.KeyText = "00"
                                RowZeroBtn.FontName = cGlobalOptions.GetOption.DefaultFontName
                                RowZeroBtn.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                                RowZeroBtn.FontSize = GetDefaultFontSize()
                                RowZeroBtn.TextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                                RowZeroBtn.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                                RowZeroBtn.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ktNumeric
                                RowZeroBtn.KeyOffset = 51
                                NumericKeyboard.InitFromButton(gblOptions.szAppPath, 1, 1, RowZeroBtn)
                            End If
                        End If


                        Me.FunctionBar.TitleBar = True

                        ' Quick service in portrait uses the same 8 by 5 = 40-key grids as the
                        ' normal layout.
                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickServiceMode Then
                            '*** Quick Service Screen ***
                            Me.MainKeyboard.KeysAccross = 8
                            Me.MainKeyboard.KeysDown = 5
                            Me.MainKeyboard.TitleBar = False
                            QuickServiceKeyboard.SetWantHomeButton(gblOptions.szAppPath, 53, cGlobalFlags.FunctionCols, True)
                            QuickServiceKeyboard.KeysAccross = 8
                            QuickServiceKeyboard.KeysDown = 5
                            QuickServiceKeyboard.TitleBar = True

                            SafeInitQuickServiceKeyboard()
                            Me.QuickServiceKeyboard.Visible = True
                        Else
                            '*** Sales Screen ***
                            Me.FunctionBar.KeysAccross = 2
                            Me.FunctionBar.KeysDown = 6
                            ' The main keyboard is cGlobalFlags.KeyboardCols wide and 6 rows deep.
                            ' The function bar is 2 by 6.
                            Me.MainKeyboard.KeysAccross = cGlobalFlags.KeyboardCols
                            Me.MainKeyboard.KeysDown = 6
                            Me.MainKeyboard.TitleBar = True

                            'setup kiosk mode buttons if we need to
                            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                                InitKioskHeaderButtons()
                            Else
                                FunctionBar.ClearHeaderButtons()
                                FunctionBar.SetWantHomeButton(gblOptions.szAppPath, 53, cGlobalFlags.FunctionCols, True)
                            End If

                            SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.SalesMode, True, objTrans, False)
                            ' Unlike the normal layout, Full shows the numeric pad even in kiosk
                            ' mode, and DeptKeysOnly keeps the journal and pad visible while
                            ' hiding the function bar.
                            Select Case Me.MainKeyboard.ScreenMode
                                Case eScreenMode.FullJournalOnly
                                    Me.FunctionBar.Visible = False
                                    Me.JournalControl.Visible = False
                                    Me.NumericKeyboard.Visible = False
                                Case eScreenMode.Full
                                    Me.FunctionBar.Visible = True
                                    Me.JournalControl.Visible = True
                                    Me.NumericKeyboard.Visible = True
                                Case eScreenMode.DeptKeysOnly
                                    'hide these boys for now
                                    Me.FunctionBar.Visible = False
                                    Me.JournalControl.Visible = True
                                    Me.NumericKeyboard.Visible = True
                            End Select
                        End If

                        ' Mode text comes from the wastage flags for wastage and from the refund
                        ' flags otherwise, and is blank when there is no transaction.
                        If Not objTrans Is Nothing Then
                            If objTrans.WastageFlags.IsWastage = True Then
                                Me.m_ObjJournal.ModeText = objTrans.WastageFlags.JournalText
                            Else
                                Me.m_ObjJournal.ModeText = objTrans.RefundFlags.JournalText
                            End If
                            objTrans.FillJournal(Me.m_ObjJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.Normal, m_objRearForm)
                        Else
                            Me.m_ObjJournal.ModeText = String.Empty
                        End If

                        Dim boolShowKeyboards As Boolean = True

                        ' Journal totals follow optHideJournalTotal again after the payment-style
                        ' screens.
                        Me.m_ObjJournal.HideRunningTotals = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.optHideJournalTotal)

                        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.KioskMode Then
                            Me.m_ObjJournal.KioskMode = True
                        End If

                        ' Returning from condiment mode leaves the main keyboard's current
                        ' contents in place.
                        If eLastMode = eMode.eCondmentMode Then
                            boolShowKeyboards = False
                        Else
                            boolShowKeyboards = True
                        End If

                        If Me.CurrentMode = eMode.eSalesMode Then
                            If boolShowKeyboards Then
                                ' Portrait always loads the default keyboard level here, including
                                ' on self-service terminals.
                                Dim SalesKeyboardInfo As cMainDefaultKeyboardLevelResult = MainDefaultKeyboardLevel(True, objTrans)
                                SafeInitMainKeyboard(SalesKeyboardInfo.m_lKeyboardNo, True, False, True, objTrans, 1)
                            End If
                            Me.MainKeyboard.Visible = True
                            ' The pad is shown for every non-kiosk terminal whatever the
                            ' ScreenMode, so a pad that FullJournalOnly hid above is switched back
                            ' on. The journal field is always shown afterwards.
                            If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.KioskMode Then
                                Me.NumericKeyboard.Visible = True
                            End If
                            Me.m_ObjJournal.Visible = True
                        End If
                    ' The portrait menu is the same as the normal layout's: background image on,
                    ' keyboards cleared, and either the 11 by 6 menu keyboard or the password-mode
                    ' numeric pad.
                    Case eMode.eMenu

                        If Not Me.m_ObjBaseForm Is Nothing Then
                            Me.m_ObjBaseForm.BackImageVisible = True
                        End If

                        Me.ClearAllKeyboards()

                        '*** Main Menu Screen ***
                        If gblOptions.cThisECR.MainMenuKeyboard > 0 Then

                            Me.MainKeyboard.KeysAccross = 11
                            Me.MainKeyboard.KeysDown = 6
                            Me.MainKeyboard.TitleBar = False
                            Me.MainKeyboard.TextPane = False

                            SafeInitMainMenuKeyboard(True)
                            Me.MainKeyboard.Visible = True
                            Me.InitButtonMatrix(Me.NumericKeyboard, False)
                            Me.NumericKeyboard.DrawKeyboard(False, 1, 1)
                        Else
                            ' HeaderSize is not reset here, unlike the small-device menu. The
                            ' pad's header keeps its earlier size.
                            Me.NumericKeyboard.Password = True
                            Me.InitButtonMatrix(Me.NumericKeyboard, False)
                            Me.NumericKeyboard.DrawKeyboard(False, 1, 1)
                            'init ALSO initailises the buttons
                            SafeShowMenuPadButtons()
                            SafeShowNewMenuPadButtons()
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.CoreEPOS Then
                                Me.NumericKeyboard.Visible = True
                            End If
                            EnableMenuPad(True)
                        End If
                    Case eMode.eNONE

                End Select

                ' As in the normal layout, a locked terminal brings the lock control to the front
                ' and disables the keyboards after everything else is laid out.
                If Me.m_objTerminalLock Is Nothing = False AndAlso Me.m_objTerminalLock.TerminalLocked = True Then
                    Me.m_objTerminalLock.Visible = True
                    Me.m_objTerminalLock.BringToFront()
                    Me.DisableKeyboards()
                End If
        End Select
    End Sub
End Class
