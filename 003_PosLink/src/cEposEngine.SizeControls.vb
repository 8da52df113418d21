' Lays out the point-of-sale screen's controls inside the base form's client rectangle: the
' journal, the keyboards, the function bar, the table plan, the report viewer, the menus and the
' two status bars. One routine reads the client size and the status-bar height, then picks one of
' three geometries from gblOptions.eDeviceMode: a stacked small-device layout, a column layout for
' normal devices, or a portrait layout whose code follows the device-mode Select. Inside each
' geometry, a second Select on CurrentMode places only the controls that mode uses. Status-bar
' item widths are recomputed only when the client width differs from m_objLastSize, which the
' normal and portrait paths store on exit.
Option Strict Off
Option Explicit On

Imports EposDatabase.modMain
Imports CustomControl
Imports PosLink.mainModule

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Rebuilds every size and position from the form's current client rectangle on each call, so
    ''' the result does not depend on where controls were before. The one exception is the
    ''' status-bar width cache in m_objLastSize. Each CurrentMode case sets bounds only for its own
    ''' controls, so controls that belong to other modes keep whatever bounds they last received.
    ''' </summary>
    Private Sub DoSizeControls()
        Dim objClientRec As Rectangle

        Dim iMargin As Integer
        Dim iTopBarSize As Integer
        ' Both status bars are treated as StatusBarHeight tall. That is why most heights below
        ' subtract iTopBarSize twice, once for the top bar and once for the bottom bar.
        iTopBarSize = Me.StatusBarHeight
        ' With no base form, objClientRec keeps its default value, the all-zero Rectangle. If
        ' reading ClientRectangle throws, assigning Nothing to the structure gives that same empty
        ' rectangle.
        If m_ObjBaseForm Is Nothing = False Then
            Try
                objClientRec = m_ObjBaseForm.ClientRectangle
            Catch ex As Exception
                objClientRec = Nothing
            End Try
        End If

        ' An empty client area stops the layout before any control is moved or resized. A
        ' rectangle with only one zero side still goes through.
        If objClientRec.Width = 0 AndAlso objClientRec.Height = 0 Then Exit Sub

        ' The 20-pixel iMargin serves two purposes. It is the fixed width of the narrow status
        ' items, and it is the gutter subtracted before the bar width is shared among the wide
        ' items.
        iMargin = 20
        ' The small and normal cases each end with Exit Sub. ePortrait has an empty case, so
        ' control leaves this Select and runs the portrait code after End Select. Any other device
        ' mode returns without laying anything out.
        Select Case gblOptions.eDeviceMode

            Case enumDeviceMode.eSmallDevice
                'SMALL DEVICE

                Dim iTablePlanKeyHeight, iJournalInfoHeight, iKeyboardHeight As Integer
                ' The strip under the table plan is fixed at 50 pixels. The journal keeps whatever
                ' height it already has, and the function bar, keyboards and lists share what
                ' remains between the status bars.
                iTablePlanKeyHeight = 50
                iJournalInfoHeight = m_objJournal.Height
                iKeyboardHeight = 245

                Dim iFunctionBarWidth As Integer

                ' The vertical function bar takes one fifth of the client width. A 480-wide client
                ' gives exactly 96, and 500 gives 100. CInt rounds halves to even.
                iFunctionBarWidth = CInt(objClientRec.Width / 5)
                Dim iHalfHeight As Integer
                iHalfHeight = CInt((objClientRec.Height - iJournalInfoHeight - iTopBarSize - iTopBarSize) / 6)

                Dim iWidth As Integer
                iWidth = objClientRec.Width

                Dim iHeight As Integer
                Dim iJournalHeight As Integer

                iJournalHeight = iHalfHeight * 5
                ' iHeight is the band between the two bars less the journal. For example, an
                ' 800-high client with 30-pixel bars and a 200-pixel journal leaves 540. The
                ' function bar and the main keyboard both use this height.
                iHeight = objClientRec.Height - iTopBarSize - iTopBarSize - iJournalInfoHeight
                ' sizeFBar is applied to m_objJournal, not to FunctionBar: it is full width by the
                ' journal's current height. The journal is placed at locFBarVert.
                Dim sizeFBar As New Size(iWidth, iJournalInfoHeight)
                Dim sizeJournal As New Size(iWidth, iKeyboardHeight)
                Dim sizeFBarVert As New Size(iFunctionBarWidth, iHeight)

                Dim sizeKeyboardVert As New Size(objClientRec.Width - iFunctionBarWidth, objClientRec.Height - iTopBarSize - iTopBarSize - iJournalInfoHeight)
                ' The table-plan area sits beside the function bar. Its height is the band less
                ' the 50-pixel key strip, so the plan plus the strip exactly fill the space
                ' between the bars.
                Dim sizeDefaultList As New Size(objClientRec.Width - iFunctionBarWidth, objClientRec.Height - (iTopBarSize + iTopBarSize) - iTablePlanKeyHeight)

                ' The report viewer takes the lower half of the client below the top bar. With an
                ' 800-high client and a 30-pixel bar, it is 770 / 2 = 385 high and starts at y
                ' 385.
                Dim sizeReports As New Size(objClientRec.Width, CInt((objClientRec.Height - iTopBarSize) / 2))
                Dim sizeProgrammableList As New Size(objClientRec.Width, objClientRec.Height - iTopBarSize - iTopBarSize - iJournalInfoHeight)

                Dim sizeKeyboardEdit As New Size(objClientRec.Width, objClientRec.Height - (iTopBarSize + iTopBarSize))

                ' This is the default keyboard origin, just right of the function bar and directly
                ' under the top bar. Several mode cases replace it with an x of 0 so the keyboard
                ' can use the full width.
                Dim locKeyboardHoriz As New Point(iFunctionBarWidth, m_objStatusBarTop.Top + iTopBarSize)
                Dim locTableFBar As New Point(0, m_objStatusBarTop.Top + iTopBarSize)

                Dim locReportList As New Point(0, CInt((objClientRec.Height - iTopBarSize) / 2))

                ' The journal's top is placed one journal height plus one bar above the client's
                ' bottom edge. Its lower edge therefore meets the bottom status bar: 800 − 200 −
                ' 30 = 570.
                Dim locFBarVert As New Point(0, objClientRec.Height - iJournalInfoHeight - iTopBarSize)
                Dim locKeyboardVert As New Point(sizeKeyboardVert.Width + iFunctionBarWidth, locFBarVert.Y + sizeFBar.Height)

                ' The table plan starts right of the function bar. locTableBar puts the key strip
                ' directly under it, at the plan's top plus the plan's height.
                Dim locFBarTableBar As New Point(sizeFBarVert.Width, m_objStatusBarTop.Top + iTopBarSize)
                Dim locTableBar As New Point(sizeFBarVert.Width, sizeDefaultList.Height + locFBarTableBar.Y)

                ' In this layout the function bar sits at the left edge, so its home button is set
                ' to the near end.
                FunctionBar.HomeButtonLocation = StringAlignment.Near
                ' The side-info width is computed only while it is below 1, so a value already set
                ' survives later resizes here. The normal and portrait paths reset it to 0, so
                ' coming back to this layout recomputes it. It is eleven regular-style character
                ' widths, with 7 pixels assumed when the measured width rounds below 1 (giving
                ' 77).
                If m_objJournal.SideInfoWidth < 1 Then
                    Dim iWidthChar As Integer
                    Dim sizeFont As SizeF
                    sizeFont = m_objJournal.GetCharHeightSize(-1, FontStyle.Regular)
                    iWidthChar = CInt(sizeFont.Width)
                    If iWidthChar < 1 Then iWidthChar = 7
                    iWidthChar = iWidthChar * 11
                    m_objJournal.SideInfoWidth = iWidthChar
                End If

                ' The programmable panel covers the whole band between the bars whatever the mode.
                ' It is sized here even while hidden, so it already fits when split-bill or
                ' program mode shows it.
                m_objProgPanel.Left = 0
                m_objProgPanel.Top = iTopBarSize
                m_objProgPanel.Size = sizeKeyboardEdit

                ' Status items are resized only when the width changed. This branch returns before
                ' any assignment to m_objLastSize, so the comparison is against the size recorded
                ' by the last normal or portrait layout.
                If m_objLastSize.Width <> objClientRec.Width Then
                    Dim iSpaces As Double
                    ' Multiplying the margin by zero leaves the full width. The two top items each
                    ' get half of it: a 480-wide client gives 240 each.
                    iSpaces = (((objClientRec.Width - (iMargin * 0)) / 2))
                    Dim iItemWidth As Double
                    ' On the bottom bar, the clerk, table and float total items each get a quarter
                    ' of the width after four margins are removed. For a 480-wide client that is
                    ' (480 − 80) / 4 = 100 each. The count, covers, spare and battery items get
                    ' the fixed 20 pixels.
                    iItemWidth = (((objClientRec.Width - (iMargin * 4)) / 4))

                    m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stMode, -1)
                    m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stMode, CInt(iSpaces))

                    m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stNumTrans, -1)
                    m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stNumTrans, CInt(iSpaces))

                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stClerk, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stClerk, CInt(iItemWidth))
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stTable, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stTable, CInt(iItemWidth))
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stFloatTotal, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stFloatTotal, CInt(iItemWidth))

                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stTransCount, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stTransCount, iMargin)
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stCovers, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stCovers, iMargin)

                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stSpare, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stSpare, iMargin)
                    ' Battery items are sized only when the bottom bar already contains them.
                    ' Unlike the normal and portrait paths, this test does not consult
                    ' m_bShowBatteryIcon.
                    If m_objStatusBarBottom.HasItem(StatusBarControl.eStatusTypes.stBatteryPercentText) = True Then
                        m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stBatteryPercentText, -1)
                        m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stBatteryPercentText, iMargin)
                    End If
                    If m_objStatusBarBottom.HasItem(StatusBarControl.eStatusTypes.stBatteryLevel) = True Then
                        m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stBatteryLevel, -1)
                        m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stBatteryLevel, iMargin)
                    End If
                End If

                ' Signed-off table plan, table transfer and condiment modes have empty cases here,
                ' as does eNONE. Any mode not listed is also not handled. All of these leave their
                ' controls where they already are in the small layout.
                Select Case CurrentMode
                    Case EngineEnums.eMode.eTablePlanSignedOff, EngineEnums.eMode.eTableTransfer, EngineEnums.eMode.eCondmentMode

                    Case EngineEnums.eMode.eMenu
                        ' A configured main-menu keyboard fills the whole area between the
                        ' status bars. Otherwise a masked PIN pad is shown across the top
                        ' half, with the menu and the menu pad (only one is shown) below it.
                        If gblOptions.cThisECR.MainMenuKeyboard > 0 Then
                            locKeyboardHoriz = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                            MainKeyboard.Height = objClientRec.Height - iTopBarSize - iTopBarSize
                            MainKeyboard.Width = objClientRec.Width
                            MainKeyboard.Location = locKeyboardHoriz
                        Else
                            NumericKeyboard.BackColor = m_ObjBaseForm.BackColor
                            ' The PIN pad is inset 20 pixels from the top bar and from both sides,
                            ' which is why the width drops by 40. Its height is half the band
                            ' between the bars: 800 high with 30-pixel bars gives 370.
                            NumericKeyboard.Top = iTopBarSize + 20
                            NumericKeyboard.Left = 20
                            NumericKeyboard.Width = objClientRec.Width - 40
                            NumericKeyboard.Height = CInt((objClientRec.Height - iTopBarSize - iTopBarSize) / 2)
                            NumericKeyboard.Password = True

                            If m_objNewMenu Is Nothing = False Then
                                m_objNewMenu.BackColor = m_ObjBaseForm.BackColor
                                ' The menu and the menu pad get identical bounds. They start 5
                                ' pixels below the PIN pad and stop 5 pixels above the bottom bar.
                                ' With the pad from 50 to 420 on an 800-high client, both start at
                                ' 425 and are 800 − 420 − 30 − 5 = 345 high.
                                m_objNewMenu.Top = NumericKeyboard.Top + NumericKeyboard.Height + 5
                                m_objNewMenu.Left = NumericKeyboard.Left
                                m_objNewMenu.Width = NumericKeyboard.Width
                                m_objNewMenu.Height = objClientRec.Height - (NumericKeyboard.Top + NumericKeyboard.Height) - iTopBarSize - 5
                            End If

                            If m_objMenuPad Is Nothing = False Then
                                m_objMenuPad.BackColor = m_ObjBaseForm.BackColor
                                m_objMenuPad.Top = NumericKeyboard.Top + NumericKeyboard.Height + 5
                                m_objMenuPad.Left = NumericKeyboard.Left
                                m_objMenuPad.Width = NumericKeyboard.Width
                                Dim iMenuPadHeight As Integer
                                ' This is the same height formula used for the menu, written in
                                ' steps. It keeps both controls' bottom edges at the same place.
                                iMenuPadHeight = objClientRec.Height - (NumericKeyboard.Top + NumericKeyboard.Height)
                                iMenuPadHeight = iMenuPadHeight - iTopBarSize
                                iMenuPadHeight = iMenuPadHeight - 5
                                m_objMenuPad.Height = iMenuPadHeight
                            End If

                        End If
                    Case EngineEnums.eMode.eSplitBill
                        ' Split bill reuses the programmable panel. When the panel is visible,
                        ' each of its child controls is stretched to the panel's full size, so the
                        ' size set earlier becomes the split-bill view's size.
                        If m_objProgPanel.Visible = True Then
                            Dim ctrl As Control
                            For Each ctrl In m_objProgPanel.Controls
                                ctrl.Top = 0
                                ctrl.Left = 0
                                ctrl.Width = m_objProgPanel.Width
                                ctrl.Height = m_objProgPanel.Height
                            Next
                        End If
                    Case EngineEnums.eMode.eReportMode
                        m_objReportViewer.Size = sizeReports
                        m_objReportViewer.Location = locReportList
                        locKeyboardHoriz = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                        ' The keyboard fills what the report viewer leaves below the top bar. With
                        ' an 800-high client, 30-pixel bars and the 385-high viewer, it is 800 −
                        ' 60 − 385 = 355 high from y 30, ending where the viewer begins when the
                        ' top bar sits at y 0.
                        MainKeyboard.Height = objClientRec.Height - iTopBarSize - iTopBarSize - m_objReportViewer.Height
                        MainKeyboard.Width = objClientRec.Width
                        MainKeyboard.Location = locKeyboardHoriz

                    Case EngineEnums.eMode.eProgramMode
                        m_objReportViewer.Size = sizeReports
                        m_objReportViewer.Location = locReportList
                        locKeyboardHoriz = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                        MainKeyboard.Height = objClientRec.Height - iTopBarSize - iTopBarSize - m_objReportViewer.Height
                        MainKeyboard.Width = objClientRec.Width
                        MainKeyboard.Location = locKeyboardHoriz

                        ' The panel is given the same size already set before the mode switch. Its
                        ' children are then stretched to it only if it is currently shown.
                        m_objProgPanel.Size = sizeKeyboardEdit

                        If m_objProgPanel.Visible = True Then
                            Dim ctrl As Control
                            For Each ctrl In m_objProgPanel.Controls
                                ctrl.Top = 0
                                ctrl.Left = 0
                                ctrl.Width = m_objProgPanel.Width
                                ctrl.Height = m_objProgPanel.Height
                            Next
                        End If

                    Case EngineEnums.eMode.ePaymentScreen
                        locKeyboardHoriz = New Point(0, m_objStatusBarTop.Top + iTopBarSize)

                        MainKeyboard.Width = objClientRec.Width

                        Dim iPanelHeight As Integer
                        ' The payment band is what lies between the bars above the journal. The
                        ' main keyboard takes the top half and the numeric keyboard the bottom
                        ' half. Under Option Strict Off, the Double quotient is rounded half to
                        ' even on assignment, so a 541 band gives 270 to each keyboard.
                        iPanelHeight = objClientRec.Height - iTopBarSize - iTopBarSize - iJournalInfoHeight
                        MainKeyboard.Height = iPanelHeight / 2

                        MainKeyboard.Location = locKeyboardHoriz

                        NumericKeyboard.Height = iPanelHeight / 2
                        NumericKeyboard.Width = objClientRec.Width
                        ' The numeric keyboard's top is read back from MainKeyboard after its
                        ' Location and Height are set. Those assignments must come first or the
                        ' two keyboards would overlap.
                        NumericKeyboard.Top = MainKeyboard.Top + MainKeyboard.Height
                        NumericKeyboard.Left = 0

                        m_objJournal.Location = locFBarVert
                        m_objJournal.Size = sizeFBar

                    ' Adjustment rewards uses the payment-screen arrangement exactly: keyboard
                    ' over numeric pad over the journal at the bottom.
                    Case EngineEnums.eMode.eAdjustmentRewards
                        locKeyboardHoriz = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                        MainKeyboard.Width = objClientRec.Width
                        Dim iPanelHeight As Integer
                        iPanelHeight = objClientRec.Height - iTopBarSize - iTopBarSize - iJournalInfoHeight
                        MainKeyboard.Height = iPanelHeight / 2

                        MainKeyboard.Location = locKeyboardHoriz

                        NumericKeyboard.Height = iPanelHeight / 2
                        NumericKeyboard.Width = objClientRec.Width
                        NumericKeyboard.Top = MainKeyboard.Top + MainKeyboard.Height
                        NumericKeyboard.Left = 0

                        m_objJournal.Location = locFBarVert
                        m_objJournal.Size = sizeFBar

                    Case EngineEnums.eMode.ePluOptions

                        locKeyboardHoriz = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                        m_objButtonOptionsListControl.Width = objClientRec.Width

                        Dim iPanelHeight As Integer
                        iPanelHeight = objClientRec.Height - iTopBarSize - iTopBarSize - iJournalInfoHeight
                        ' The options list takes the upper half of the payment band, in the place
                        ' the main keyboard has on the payment screen.
                        m_objButtonOptionsListControl.Height = iPanelHeight / 2

                        m_objButtonOptionsListControl.Location = locKeyboardHoriz

                        ' List rows are one eleventh of the band, and headers are half a row.
                        ' These are kept as Single, so a 540 band gives rows of about 49.09 and
                        ' headers of about 24.55 without rounding.
                        m_objButtonOptionsListControl.ListItemHeight = CSng(iPanelHeight / 11)
                        m_objButtonOptionsListControl.HeaderItemHeight = m_objButtonOptionsListControl.ListItemHeight / 2

                        NumericKeyboard.Height = iPanelHeight / 2
                        NumericKeyboard.Width = objClientRec.Width
                        ' As on the payment screen, the numeric pad's top depends on the list's
                        ' bounds being assigned first.
                        NumericKeyboard.Top = m_objButtonOptionsListControl.Top + m_objButtonOptionsListControl.Height
                        NumericKeyboard.Left = 0

                        m_objJournal.Location = locFBarVert
                        m_objJournal.Size = sizeFBar

                    Case EngineEnums.eMode.eTablePlan
                        m_objTablePlan.Location = locFBarTableBar
                        m_objTablePlan.Size = sizeDefaultList

                        m_objTablePlanKey.Location = locTableBar
                        m_objTablePlanKey.Width = m_objTablePlan.Width
                        m_objTablePlanKey.Height = iTablePlanKeyHeight

                        FunctionBar.Location = locTableFBar
                        FunctionBar.Size = sizeFBarVert
                        ' The function bar's height is overridden to the plan plus the key strip,
                        ' which equals the band between the bars. The bar thus runs the full
                        ' height beside both.
                        FunctionBar.Height = (m_objTablePlan.Height + iTablePlanKeyHeight)

                    Case EngineEnums.eMode.eSalesMode
                        m_objJournal.Location = locFBarVert
                        m_objJournal.Size = sizeFBar

                        FunctionBar.Location = locTableFBar
                        FunctionBar.Size = sizeFBarVert

                        ' In self-serve mode, the space above the journal is split in half. The
                        ' quick-service keyboard goes on top and the main keyboard below. With an
                        ' 800-high client, 30-pixel bars, a 200-pixel journal and the top bar at y
                        ' 0: 270 each, quick service from 30 to 300, main from 300 to 570, journal
                        ' from 570.
                        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.SelfServe Then
                            Dim iKeysHeight As Integer

                            iKeysHeight = objClientRec.Height - (iTopBarSize + iTopBarSize + sizeFBar.Height)
                            iKeysHeight = CInt(iKeysHeight / 2)

                            MainKeyboard.Left = 0
                            MainKeyboard.Top = iKeysHeight + iTopBarSize
                            MainKeyboard.Height = iKeysHeight
                            MainKeyboard.Width = objClientRec.Width

                            QuickServiceKeyboard.Left = MainKeyboard.Left
                            QuickServiceKeyboard.Top = m_objStatusBarTop.Top + iTopBarSize
                            QuickServiceKeyboard.Height = iKeysHeight
                            QuickServiceKeyboard.Width = MainKeyboard.Width

                        Else
                            ' Other terminals put the main keyboard beside the function bar, with
                            ' the same height as the function bar.
                            MainKeyboard.Size = sizeKeyboardVert
                            MainKeyboard.Location = locKeyboardHoriz
                        End If

                    Case EngineEnums.eMode.eNONE
                End Select

                ' Returning here means the portrait code after the device-mode Select never runs
                ' for small devices, and m_objLastSize keeps its old value.
                Exit Sub

            Case enumDeviceMode.eNormal
                Dim iTableKeyMargin As Integer
                Dim iPadHeight As Integer
                Dim iNumPadHeight As Integer
                ' The normal layout uses fixed pixel sizes: a 100-pixel strip under the table plan
                ' and a 245-pixel numeric pad under the journal. The 280 in iPadHeight is replaced
                ' in menu mode before it is read.
                iTableKeyMargin = 100
                iPadHeight = 280
                iNumPadHeight = 245

                ' The width is split into equal columns: three for the journal, plus the keyboard
                ' and function column counts from cGlobalFlags. With, say, 6 keyboard and 3
                ' function columns, a 1024-wide client gives 1024 / 12 ≈ 85.33 → 85. The journal
                ' and the function bar are then 255 each, and the main keyboard in both-mode gets
                ' the remaining 514, absorbing the rounding.
                Dim iColWidth As Integer = CInt(objClientRec.Width / (3 + EposDatabase.cGlobalFlags.KeyboardCols + EposDatabase.cGlobalFlags.FunctionCols))
                Dim iJournalColsWidth As Integer = iColWidth * 3
                Dim iFunctionColsWidth As Integer = iColWidth * EposDatabase.cGlobalFlags.FunctionCols

                Dim iKeySpacing As Integer = 0
                Dim iHalfSpacing As Integer
                ' The gap between journal and numeric pad comes from KeyGap only when a terminal
                ' record is loaded; otherwise it stays 0.
                If Not gblOptions.cThisECR Is Nothing Then
                    iKeySpacing = KeyGap
                    If iKeySpacing > 0 Then
                        iHalfSpacing = CInt(iKeySpacing / 2)
                    End If
                End If
                Dim bJournalOnRight As Boolean
                ' The journal side follows the signed-on clerk's preference. With no clerk, or a
                ' ClerkID of 0 or below, the flag stays False and the journal goes on the left.
                If Not gblOptions.objCurrentClerk Is Nothing Then
                    If gblOptions.objCurrentClerk.ClerkID > 0 Then
                        bJournalOnRight = gblOptions.objCurrentClerk.m_bJournalOnRight
                    End If
                End If

                ' The journal is given the band less the numeric pad and the gap. For example, 768
                ' high with 30-pixel bars and a 4-pixel gap gives 708 − 245 − 4 = 459. The pad is
                ' placed beneath it, so together they fill the band.
                Dim sizeJournalPanel As New Size(iJournalColsWidth, objClientRec.Height - (iTopBarSize + iTopBarSize) - iNumPadHeight - iKeySpacing)
                Dim sizeNumPad As New Size(iJournalColsWidth, iNumPadHeight)
                Dim sizeFunctionPanel As New Size(iFunctionColsWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))
                ' sizeMainBoth lies between the journal and function columns. The function and
                ' numeric variants are both everything except the journal column. Each spans the
                ' band between the bars.
                Dim sizeMainBoth As New Size(objClientRec.Width - iJournalColsWidth - iFunctionColsWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))
                Dim sizeMainFunction As New Size(objClientRec.Width - iJournalColsWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))
                Dim sizeMainNumeric As New Size(objClientRec.Width - iJournalColsWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))

                ' A visible screen saver covers the whole client area, including both status bars.
                If Not m_objScreenSaver Is Nothing AndAlso m_objScreenSaver.Visible = True Then
                    m_objScreenSaver.Left = 0
                    m_objScreenSaver.Top = 0
                    m_objScreenSaver.Width = objClientRec.Width
                    m_objScreenSaver.Height = objClientRec.Height
                End If

                ' The table plan takes every column except the function bar's. Its height is the
                ' band less the 100-pixel key strip placed directly below it.
                Dim sizeTablePlanPanel As New Size(objClientRec.Width - iFunctionColsWidth, objClientRec.Height - (iTopBarSize + iTopBarSize) - iTableKeyMargin)
                Dim sizeReportPanel As New Size(iJournalColsWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))
                Dim sizeMainPanel As New Size(objClientRec.Width - iJournalColsWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))
                Dim sizeProgPanel As New Size(objClientRec.Width, objClientRec.Height - (iTopBarSize + iTopBarSize))

                Dim pointMain As Point
                Dim pointReport As Point
                Dim pointJournalPanel As Point
                Dim pointNumPad As Point
                Dim pointTablePlanPanel As Point
                Dim pointFunctionPanel As Point
                Dim pointTablePlanKeyPanel As Point

                ' With the journal on the right, the function bar sits at x 0 and the main
                ' keyboard and table plan start after it. The journal, numeric pad and report
                ' viewer sit in the right-hand column, which begins at the client width less the
                ' journal width.
                If bJournalOnRight = True Then
                    pointFunctionPanel = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                    pointMain = New Point(sizeFunctionPanel.Width, m_objStatusBarTop.Top + iTopBarSize)
                    pointReport = New Point(sizeMainPanel.Width, m_objStatusBarTop.Top + iTopBarSize)
                    pointJournalPanel = New Point(sizeMainBoth.Width + iFunctionColsWidth, m_objStatusBarTop.Top + iTopBarSize)
                    pointNumPad = New Point(sizeMainBoth.Width + iFunctionColsWidth, pointJournalPanel.Y + sizeJournalPanel.Height)
                    pointTablePlanPanel = New Point(sizeFunctionPanel.Width, m_objStatusBarTop.Top + iTopBarSize)
                    pointTablePlanKeyPanel = New Point(sizeFunctionPanel.Width, sizeTablePlanPanel.Height + pointTablePlanPanel.Y)
                    FunctionBar.HomeButtonLocation = StringAlignment.Near
                Else
                    ' With the journal on the left, the journal, numeric pad, report viewer and
                    ' table plan start at x 0. The main keyboard begins after the journal column,
                    ' and the function bar is pinned to the right edge.
                    pointMain = New Point(iJournalColsWidth, m_objStatusBarTop.Top + iTopBarSize)
                    pointReport = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                    pointJournalPanel = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                    pointNumPad = New Point(0, pointJournalPanel.Y + sizeJournalPanel.Height + iKeySpacing)
                    pointTablePlanPanel = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                    pointFunctionPanel = New Point(objClientRec.Width - iFunctionColsWidth, m_objStatusBarTop.Top + iTopBarSize)
                    pointTablePlanKeyPanel = New Point(0, sizeTablePlanPanel.Height + pointTablePlanPanel.Y)
                    FunctionBar.HomeButtonLocation = StringAlignment.Far
                End If

                ' The normal layout shows no journal side info. The programmable panel again
                ' covers the band between the bars.
                m_objJournal.SideInfoWidth = 0
                m_objProgPanel.Left = 0
                m_objProgPanel.Top = iTopBarSize
                m_objProgPanel.Size = sizeProgPanel

                ' Each status bar is rebuilt only when the width changed. The top bar's five wide
                ' items get (W − 20) / 5 each: 1024 gives 200.8 → 201. The bottom bar's five wide
                ' items get (W − 20·n) / 5, where n is 3, or 5 when battery icons show: 1024 gives
                ' 193 or 185. Narrow items get 20.
                If m_objLastSize.Width <> objClientRec.Width Then
                    Dim iStatusItems As Integer
                    iStatusItems = 3
                    If m_bShowBatteryIcon = True Then
                        iStatusItems = iStatusItems + 2
                    End If
                    Dim dTopItemWidth As Double
                    dTopItemWidth = (((objClientRec.Width - (iMargin * 1)) / 5))
                    Dim dBottomItemWidth As Double
                    dBottomItemWidth = (((objClientRec.Width - (iMargin * iStatusItems)) / 5))

                    m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stDate, -1)
                    m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stDate, CInt(dTopItemWidth))
                    m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stTime, -1)
                    m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stTime, CInt(dTopItemWidth))
                    m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stMode, -1)
                    m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stMode, CInt(dTopItemWidth))
                    m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stPrinterStatus, -1)
                    m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stPrinterStatus, CInt(dTopItemWidth))
                    m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stNumTrans, -1)
                    m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stNumTrans, CInt(dTopItemWidth))
                    m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stShift, -1)
                    m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stShift, iMargin)
                    ' Each bar is repainted once after all of its items have their new widths,
                    ' rather than after each item.
                    m_objStatusBarTop.SafeInvalidate()

                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stClerk, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stClerk, CInt(dBottomItemWidth))
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stTerminal, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stTerminal, CInt(dBottomItemWidth))
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stDrawer, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stDrawer, CInt(dBottomItemWidth))
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stTable, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stTable, CInt(dBottomItemWidth))
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stFloatTotal, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stFloatTotal, CInt(dBottomItemWidth))
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stTransCount, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stTransCount, iMargin)
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stCovers, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stCovers, iMargin)
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stSpare, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stSpare, iMargin)
                    ' Battery items are laid out only when the icon is enabled and the bar
                    ' actually contains that item.
                    If m_bShowBatteryIcon = True Then
                        If m_objStatusBarBottom.HasItem(StatusBarControl.eStatusTypes.stBatteryPercentText) = True Then
                            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stBatteryPercentText, -1)
                            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stBatteryPercentText, iMargin)
                        End If
                        If m_objStatusBarBottom.HasItem(StatusBarControl.eStatusTypes.stBatteryLevel) = True Then
                            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stBatteryLevel, -1)
                            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stBatteryLevel, iMargin)
                        End If
                    End If
                    m_objStatusBarBottom.SafeInvalidate()
                End If

                Select Case CurrentMode
                    Case EngineEnums.eMode.eMenu
                        ' A configured main-menu keyboard fills the band between the bars at full
                        ' width. Otherwise a square PIN pad sits at the top left.
                        If gblOptions.cThisECR.MainMenuKeyboard > 0 Then
                            pointMain = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                            MainKeyboard.Height = objClientRec.Height - iTopBarSize - iTopBarSize
                            MainKeyboard.Width = objClientRec.Width
                            MainKeyboard.Location = pointMain
                        Else
                            Dim iLogoutHeight As Integer = 0

                            ' The PIN pad's side is the band divided by 2.5. At 768 high with
                            ' 30-pixel bars, 708 / 2.5 = 283.2 → 283, placed at (20, 50).
                            ' iLogoutHeight adds nothing to the top.
                            Dim iWork As Integer = (objClientRec.Height - (iTopBarSize * 2))
                            Dim dWorking As Double
                            dWorking = iWork / 2.5
                            NumericKeyboard.Top = iTopBarSize + iLogoutHeight + 20
                            NumericKeyboard.Left = 20
                            NumericKeyboard.Width = CInt(dWorking)
                            NumericKeyboard.Height = CInt(dWorking)
                            NumericKeyboard.Password = True

                            ' The menu pad's height is the band less the PIN pad's bottom edge and
                            ' a 20-pixel gap. Continuing the example, 708 − 333 − 20 = 355, so the
                            ' pad runs from 353 to 708.
                            iPadHeight = iWork - (NumericKeyboard.Top + NumericKeyboard.Height) - 20
                            If m_objNewMenu Is Nothing = False Then
                                ' The menu sits right of the PIN pad and shows the form behind it.
                                ' At 1024 wide it starts at 20 + 283 + 5 = 308 and is 1024 − 303 −
                                ' 20 = 701 wide. Its height is 708 − 50 = 658, so it ends at 708.
                                m_objNewMenu.BackColor = Color.Transparent
                                m_objNewMenu.Top = NumericKeyboard.Top
                                m_objNewMenu.Left = NumericKeyboard.Left + NumericKeyboard.Width + 5
                                m_objNewMenu.Width = objClientRec.Width - (NumericKeyboard.Left + NumericKeyboard.Width) - 20
                                m_objNewMenu.Height = objClientRec.Height - iTopBarSize - iTopBarSize - NumericKeyboard.Top
                            End If

                            If m_objMenuPad Is Nothing = False Then
                                m_objMenuPad.Top = NumericKeyboard.Top + NumericKeyboard.Height + 20
                                m_objMenuPad.Left = NumericKeyboard.Left
                                m_objMenuPad.Width = NumericKeyboard.Width
                                m_objMenuPad.Height = iPadHeight
                                ' If the pad would reach past the top of the bottom status bar
                                ' (client height less one bar), its height is cut by exactly the
                                ' overshoot.
                                If m_objMenuPad.Top + m_objMenuPad.Height > objClientRec.Height - iTopBarSize Then
                                    Dim iLessen As Integer
                                    iLessen = (m_objMenuPad.Top + m_objMenuPad.Height) - (objClientRec.Height - iTopBarSize)
                                    m_objMenuPad.Height = iPadHeight - iLessen
                                End If
                            End If
                        End If
                    Case EngineEnums.eMode.eSplitBill
                        If Not m_objProgPanel Is Nothing AndAlso m_objProgPanel.Visible = True Then
                            Dim ctrl As Control
                            For Each ctrl In m_objProgPanel.Controls
                                ctrl.Top = 0
                                ctrl.Left = 0
                                ctrl.Width = m_objProgPanel.Width
                                ctrl.Height = m_objProgPanel.Height
                            Next
                        End If

                    Case EngineEnums.eMode.eReportMode
                        ' The report viewer takes the journal's column, and the keyboard fills the
                        ' rest. When the journal column is on the right, the keyboard moves to x 0
                        ' because no function bar is placed in this mode.
                        m_objReportViewer.Size = sizeReportPanel
                        m_objReportViewer.Location = pointReport
                        If bJournalOnRight = True Then
                            pointMain = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                        Else
                            pointMain = New Point(iJournalColsWidth, m_objStatusBarTop.Top + iTopBarSize)
                        End If
                        MainKeyboard.Size = sizeMainPanel
                        MainKeyboard.Location = pointMain

                    Case EngineEnums.eMode.eProgramMode
                        m_objReportViewer.Size = sizeReportPanel
                        m_objReportViewer.Location = pointReport
                        If bJournalOnRight = True Then
                            pointMain = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                        Else
                            pointMain = New Point(iJournalColsWidth, m_objStatusBarTop.Top + iTopBarSize)
                        End If
                        MainKeyboard.Size = sizeMainPanel
                        MainKeyboard.Location = pointMain

                        m_objProgPanel.Size = sizeProgPanel

                        If Not m_objProgPanel Is Nothing AndAlso m_objProgPanel.Visible = True Then
                            Dim ctrl As Control
                            For Each ctrl In m_objProgPanel.Controls
                                ctrl.Top = 0
                                ctrl.Left = 0
                                ctrl.Width = sizeProgPanel.Width
                                ctrl.Height = sizeProgPanel.Height
                            Next
                        End If

                    Case EngineEnums.eMode.ePaymentScreen
                        ' The payment keyboard takes everything beside the journal column. It
                        ' starts at x 0 when the journal is on the right, otherwise just after the
                        ' journal.
                        If bJournalOnRight = True Then
                            MainKeyboard.Left = 0
                            MainKeyboard.Top = m_objStatusBarTop.Top + iTopBarSize
                        Else
                            MainKeyboard.Location = pointMain
                        End If

                        m_objJournal.Location = pointJournalPanel
                        NumericKeyboard.Location = pointNumPad
                        ' For quick-service terminals, the journal is lengthened by the full
                        ' 245-pixel pad height, so it extends down over the band the numeric pad
                        ' is still given below.
                        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                            sizeJournalPanel.Height = sizeJournalPanel.Height + iNumPadHeight
                            m_objJournal.Size = sizeJournalPanel
                        Else
                            m_objJournal.Size = sizeJournalPanel
                        End If
                        NumericKeyboard.Size = sizeNumPad
                        MainKeyboard.Size = sizeMainPanel

                    ' PLU options puts the options list where the payment keyboard goes, with rows
                    ' one eleventh of the band. At 708 high the rows are about 64.36 and the
                    ' headers about 32.18.
                    Case EngineEnums.eMode.ePluOptions
                        If bJournalOnRight = True Then
                            m_objButtonOptionsListControl.Left = 0
                            m_objButtonOptionsListControl.Top = m_objStatusBarTop.Top + iTopBarSize
                        Else
                            m_objButtonOptionsListControl.Location = pointMain
                        End If
                        m_objButtonOptionsListControl.Size = sizeMainPanel
                        m_objButtonOptionsListControl.ListItemHeight = CSng(sizeMainPanel.Height / 11)
                        m_objButtonOptionsListControl.HeaderItemHeight = m_objButtonOptionsListControl.ListItemHeight / 2

                        m_objJournal.Location = pointJournalPanel
                        NumericKeyboard.Location = pointNumPad
                        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                            sizeJournalPanel.Height = sizeJournalPanel.Height + iNumPadHeight
                            m_objJournal.Size = sizeJournalPanel
                        Else
                            m_objJournal.Size = sizeJournalPanel
                        End If
                        NumericKeyboard.Size = sizeNumPad
                        ' The size is assigned again with the same value already set above.
                        m_objButtonOptionsListControl.Size = sizeMainPanel

                    ' Show-adjustments uses the payment-screen arrangement: keyboard beside the
                    ' journal column, and the journal lengthened for quick-service terminals.
                    Case EngineEnums.eMode.eShowAdjustments
                        If bJournalOnRight = True Then
                            MainKeyboard.Left = 0
                            MainKeyboard.Top = m_objStatusBarTop.Top + iTopBarSize
                        Else
                            MainKeyboard.Location = pointMain
                        End If

                        m_objJournal.Location = pointJournalPanel
                        NumericKeyboard.Location = pointNumPad
                        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                            sizeJournalPanel.Height = sizeJournalPanel.Height + iNumPadHeight
                            m_objJournal.Size = sizeJournalPanel
                        Else
                            m_objJournal.Size = sizeJournalPanel
                        End If
                        NumericKeyboard.Size = sizeNumPad
                        MainKeyboard.Size = sizeMainPanel

                    ' Employee rewards repeats the payment-screen arrangement unchanged.
                    Case EngineEnums.eMode.eEmployeeRewards
                        If bJournalOnRight = True Then
                            MainKeyboard.Left = 0
                            MainKeyboard.Top = m_objStatusBarTop.Top + iTopBarSize
                        Else
                            MainKeyboard.Location = pointMain
                        End If

                        m_objJournal.Location = pointJournalPanel
                        NumericKeyboard.Location = pointNumPad
                        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                            sizeJournalPanel.Height = sizeJournalPanel.Height + iNumPadHeight
                            m_objJournal.Size = sizeJournalPanel
                        Else
                            m_objJournal.Size = sizeJournalPanel
                        End If
                        NumericKeyboard.Size = sizeNumPad
                        MainKeyboard.Size = sizeMainPanel

                    ' Adjustment rewards repeats the payment-screen arrangement unchanged.
                    Case EngineEnums.eMode.eAdjustmentRewards
                        If bJournalOnRight = True Then
                            MainKeyboard.Left = 0
                            MainKeyboard.Top = m_objStatusBarTop.Top + iTopBarSize
                        Else
                            MainKeyboard.Location = pointMain
                        End If

                        m_objJournal.Location = pointJournalPanel
                        NumericKeyboard.Location = pointNumPad
                        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                            sizeJournalPanel.Height = sizeJournalPanel.Height + iNumPadHeight
                            m_objJournal.Size = sizeJournalPanel
                        Else
                            m_objJournal.Size = sizeJournalPanel
                        End If
                        NumericKeyboard.Size = sizeNumPad
                        MainKeyboard.Size = sizeMainPanel

                    ' The signed-on and signed-off table plans share the same layout: plan,
                    ' 100-pixel key strip beneath it, and the full-height function bar on the
                    ' clerk's chosen side.
                    Case EngineEnums.eMode.eTablePlan
                        m_objTablePlan.Location = pointTablePlanPanel
                        m_objTablePlan.Size = sizeTablePlanPanel

                        m_objTablePlanKey.Location = pointTablePlanKeyPanel
                        m_objTablePlanKey.Width = m_objTablePlan.Width
                        m_objTablePlanKey.Height = iTableKeyMargin

                        FunctionBar.Location = pointFunctionPanel
                        FunctionBar.Size = sizeFunctionPanel

                    Case EngineEnums.eMode.eTablePlanSignedOff
                        m_objTablePlan.Location = pointTablePlanPanel
                        m_objTablePlan.Size = sizeTablePlanPanel

                        m_objTablePlanKey.Location = pointTablePlanKeyPanel
                        m_objTablePlanKey.Width = m_objTablePlan.Width
                        m_objTablePlanKey.Height = iTableKeyMargin

                        FunctionBar.Location = pointFunctionPanel
                        FunctionBar.Size = sizeFunctionPanel

                    ' Condiment mode places the journal, pad and function bar as in sales. Here
                    ' the journal is not lengthened for quick-service terminals, and the keyboard
                    ' is sized by its screen mode.
                    Case EngineEnums.eMode.eCondmentMode
                        m_objJournal.Location = pointJournalPanel
                        m_objJournal.Size = sizeJournalPanel
                        NumericKeyboard.Location = pointNumPad
                        NumericKeyboard.Size = sizeNumPad
                        FunctionBar.Location = pointFunctionPanel
                        FunctionBar.Size = sizeFunctionPanel
                        MainKeyboard.Size = sizeMainBoth
                        MainKeyboard.Location = pointMain

                        ' A numeric-only keyboard spans the full client width from x 0, whichever
                        ' side the journal is on. Function-only covers everything beside the
                        ' journal, including the function column. Both-mode sits between the
                        ' journal and the function bar. Location is applied last, after pointMain
                        ' may have changed.
                        Select Case MainKeyboard.ScreenMode
                            Case KeyboardControl.eScreenMode.eNumeric
                                MainKeyboard.Size = sizeMainNumeric
                                MainKeyboard.Width = objClientRec.Width
                                If bJournalOnRight = True Then
                                    pointMain = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                                Else
                                    pointMain = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                                End If

                            Case KeyboardControl.eScreenMode.eBoth
                                MainKeyboard.Size = sizeMainBoth
                            Case KeyboardControl.eScreenMode.eFunction
                                MainKeyboard.Size = sizeMainFunction
                        End Select
                        MainKeyboard.Location = pointMain

                    Case EngineEnums.eMode.eSalesMode
                        m_objJournal.Location = pointJournalPanel
                        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                            sizeJournalPanel.Height = sizeJournalPanel.Height + iNumPadHeight
                            m_objJournal.Size = sizeJournalPanel
                        Else
                            m_objJournal.Size = sizeJournalPanel
                        End If
                        NumericKeyboard.Location = pointNumPad
                        NumericKeyboard.Size = sizeNumPad
                        FunctionBar.Location = pointFunctionPanel
                        FunctionBar.Size = sizeFunctionPanel

                        ' In self-serve mode, the band is halved. With 768 high and 30-pixel bars
                        ' that gives 354 each: the quick-service keyboard sits under the top bar
                        ' and the main keyboard below it. Both are the client width less the
                        ' journal width, and start after the journal when it is on the left.
                        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.SelfServe Then
                            Dim iKeysHeight As Integer

                            iKeysHeight = objClientRec.Height - (iTopBarSize + iTopBarSize)
                            iKeysHeight = CInt((iKeysHeight / 2))

                            If bJournalOnRight = True Then
                                MainKeyboard.Left = 0
                                MainKeyboard.Top = iKeysHeight + iTopBarSize
                                MainKeyboard.Height = iKeysHeight
                                MainKeyboard.Width = objClientRec.Width - sizeJournalPanel.Width

                                QuickServiceKeyboard.Left = MainKeyboard.Left
                                QuickServiceKeyboard.Top = m_objStatusBarTop.Top + iTopBarSize
                                QuickServiceKeyboard.Height = iKeysHeight
                                QuickServiceKeyboard.Width = MainKeyboard.Width
                            Else
                                MainKeyboard.Left = pointJournalPanel.X + sizeJournalPanel.Width
                                MainKeyboard.Top = iKeysHeight + iTopBarSize
                                MainKeyboard.Height = iKeysHeight
                                MainKeyboard.Width = objClientRec.Width - sizeJournalPanel.Width

                                QuickServiceKeyboard.Left = MainKeyboard.Left
                                QuickServiceKeyboard.Top = m_objStatusBarTop.Top + iTopBarSize
                                QuickServiceKeyboard.Height = iKeysHeight
                                QuickServiceKeyboard.Width = MainKeyboard.Width
                            End If
                        Else

                            ' A numeric-only keyboard spans the full width from x 0, over the
                            ' journal's column. Function-only keeps pointMain when the journal is
                            ' on the left, extending across the function column, and moves to x 0
                            ' when the journal is on the right. Both-mode keeps pointMain from the
                            ' column layout.
                            Select Case MainKeyboard.ScreenMode
                                Case KeyboardControl.eScreenMode.eNumeric
                                    MainKeyboard.Size = sizeMainNumeric
                                    MainKeyboard.Width = objClientRec.Width
                                    pointMain = New Point(0, m_objStatusBarTop.Top + iTopBarSize)

                                Case KeyboardControl.eScreenMode.eFunction
                                    MainKeyboard.Size = sizeMainFunction
                                    If bJournalOnRight = True Then
                                        pointMain = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                                    End If
                                Case KeyboardControl.eScreenMode.eBoth
                                    MainKeyboard.Size = sizeMainBoth
                            End Select
                            MainKeyboard.Location = pointMain

                        End If

                    Case EngineEnums.eMode.eNONE

                End Select

                ' Recording the size lets the next call skip the status-bar width work when only
                ' the height changes.
                m_objLastSize = objClientRec
                Exit Sub

            Case enumDeviceMode.ePortrait

            Case Else
                Exit Sub
        End Select

        'PORTRAIT
        Dim iRows As Integer = 4
        ' Portrait uses a 100-pixel strip under the table plan. The numeric keypad gets no height
        ' here, so the numeric keyboard is sized 0 by 0 wherever it is placed. The 280 in
        ' iButtonSectionHeight is replaced in menu mode before it is read.
        Dim iFBMargin As Integer = 100
        Dim iButtonSectionHeight As Integer = 280
        Dim iNumKeypadHeight As Integer = 0

        '24 seems correct from measurement
        Dim iKeyWidth As Integer = CInt(objClientRec.Width / (3 + EposDatabase.cGlobalFlags.KeyboardCols + EposDatabase.cGlobalFlags.FunctionCols))
        ' Rows are the client height over 24. For example, a 1080 × 1920 client gives 80-pixel
        ' rows, so the journal section at the top is 4 × 80 = 320 high. The column width, and the
        ' journal width built from it, are used for the function keys and the report column.
        Dim iKeyHeight As Integer = CInt(objClientRec.Height / (20 + iRows))
        Dim iScreenWidth As Integer = objClientRec.Width
        Dim iJournalWidth As Integer = iKeyWidth * 3
        Dim iTopSectionHeight As Integer = iKeyHeight * iRows
        Dim iFunctionWidth As Integer = iKeyWidth * EposDatabase.cGlobalFlags.FunctionCols
        ' iLowerHeight is what the keyboards get below the journal section. For example, 1920 −
        ' (40 + 40 + 320) = 1520 with 40-pixel bars.
        Dim iLowerHeight As Integer = objClientRec.Height - (iTopBarSize + iTopBarSize + iTopSectionHeight)

        Dim iSpaceBetweenKeys As Integer = 0
        Dim iKeyBorder As Integer
        If Not gblOptions.cThisECR Is Nothing Then
            iSpaceBetweenKeys = KeyGap
            If iSpaceBetweenKeys > 0 Then
                iKeyBorder = CInt(iSpaceBetweenKeys / 2)
            End If
        End If
        ' In portrait, every test of this flag below leads to the same bounds in both branches,
        ' because the journal spans the full width and the keyboards start at x 0 either way.
        Dim bClerkJournalOnRight As Boolean
        If Not gblOptions.objCurrentClerk Is Nothing Then
            If gblOptions.objCurrentClerk.ClerkID > 0 Then
                bClerkJournalOnRight = gblOptions.objCurrentClerk.m_bJournalOnRight
            End If
        End If

        ' The journal section runs the full width at the top. The function keys form a right-hand
        ' column under it, with the both-mode keyboard to their left. The function-only and
        ' numeric-only keyboards take the full width under the journal.
        Dim sizeJournalArea As New Size(iScreenWidth, iTopSectionHeight)
        Dim sizeNumKeys As New Size(0, iNumKeypadHeight)
        Dim sizeFunctKeys As New Size(iFunctionWidth, iLowerHeight)
        Dim sizeFunctBarFull As New Size(iFunctionWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))
        Dim sizeKeysBoth As New Size(objClientRec.Width - iFunctionWidth, iLowerHeight)
        Dim sizeKeysFunction As New Size(objClientRec.Width, objClientRec.Height - (iTopBarSize + iTopBarSize) - iTopSectionHeight)
        Dim sizeKeysNumeric As New Size(objClientRec.Width, iLowerHeight)

        If Not m_objScreenSaver Is Nothing AndAlso m_objScreenSaver.Visible = True Then
            m_objScreenSaver.Left = 0
            m_objScreenSaver.Top = 0
            m_objScreenSaver.Width = objClientRec.Width
            m_objScreenSaver.Height = objClientRec.Height
        End If

        ' The table plan fills every column except the function bar's, which spans the full band
        ' on the right. The 100-pixel key strip is placed directly below the plan.
        Dim sizeTablePlanArea As New Size(objClientRec.Width - iFunctionWidth, objClientRec.Height - (iTopBarSize + iTopBarSize) - iFBMargin)
        Dim sizeReportArea As New Size(iJournalWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))
        Dim sizeKeysArea As New Size(objClientRec.Width, objClientRec.Height - (iTopBarSize + iTopBarSize + iTopSectionHeight))
        Dim sizeReportKeys As New Size(objClientRec.Width - iJournalWidth, objClientRec.Height - (iTopBarSize + iTopBarSize))
        Dim sizeProgArea As New Size(objClientRec.Width, objClientRec.Height - (iTopBarSize + iTopBarSize))

        ' pointKeys is directly under the journal section. Several modes replace it with the top
        ' of the band when the keyboard should start at the top bar.
        Dim pointKeys As New Point(0, m_objStatusBarTop.Top + iTopBarSize + iTopSectionHeight)
        Dim pointReportArea As New Point(0, m_objStatusBarTop.Top + iTopBarSize)
        Dim pointJournalArea As New Point(0, m_objStatusBarTop.Top + iTopBarSize)
        Dim pointNumKeys As New Point(0, pointJournalArea.Y + sizeJournalArea.Height + iSpaceBetweenKeys)
        Dim pointTablePlanArea As New Point(0, m_objStatusBarTop.Top + iTopBarSize)
        Dim pointFunctKeys As New Point(objClientRec.Width - iFunctionWidth, m_objStatusBarTop.Top + iTopBarSize + iTopSectionHeight)
        Dim pointTableFunctBar As New Point(objClientRec.Width - iFunctionWidth, m_objStatusBarTop.Top + iTopBarSize)
        Dim pointTablePlanKey As New Point(0, sizeTablePlanArea.Height + pointTablePlanArea.Y)

        ' Portrait places the function bar on the right edge, so its home button goes at the far
        ' end. No journal side info is shown.
        FunctionBar.HomeButtonLocation = StringAlignment.Far
        m_objJournal.SideInfoWidth = 0

        m_objProgPanel.Left = 0
        m_objProgPanel.Top = iTopBarSize
        m_objProgPanel.Size = sizeProgArea

        ' Status widths follow the normal layout. Five top items get (W − 20) / 5 each, so 1080
        ' gives 212. Bottom items get (W − 20·n) / 5 with n of 3 or 5, so 1080 gives 204 or 196.
        If m_objLastSize.Width <> objClientRec.Width Then

            Dim iNoItemsToFit As Integer
            iNoItemsToFit = 3
            If m_bShowBatteryIcon = True Then
                iNoItemsToFit = iNoItemsToFit + 2
            End If
            Dim iSpaces As Double
            iSpaces = (((objClientRec.Width - (iMargin * 1)) / 5))
            Dim iItemWidth As Double
            iItemWidth = (((objClientRec.Width - (iMargin * iNoItemsToFit)) / 5))

            m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stDate, -1)
            m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stDate, CInt(iSpaces))

            m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stTime, -1)
            m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stTime, CInt(iSpaces))

            m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stMode, -1)
            m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stMode, CInt(iSpaces))

            m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stPrinterStatus, -1)
            m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stPrinterStatus, CInt(iSpaces))

            m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stNumTrans, -1)
            m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stNumTrans, CInt(iSpaces))

            m_objStatusBarTop.SetPosition(StatusBarControl.eStatusTypes.stShift, -1)
            m_objStatusBarTop.SetItemWidth(StatusBarControl.eStatusTypes.stShift, iMargin)
            m_objStatusBarTop.SafeInvalidate()

            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stClerk, -1)
            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stClerk, CInt(iItemWidth))
            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stTerminal, -1)
            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stTerminal, CInt(iItemWidth))
            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stDrawer, -1)
            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stDrawer, CInt(iItemWidth))
            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stTable, -1)
            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stTable, CInt(iItemWidth))
            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stFloatTotal, -1)
            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stFloatTotal, CInt(iItemWidth))
            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stTransCount, -1)
            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stTransCount, iMargin)
            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stCovers, -1)
            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stCovers, iMargin)

            m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stSpare, -1)
            m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stSpare, iMargin)
            If m_bShowBatteryIcon = True Then
                If m_objStatusBarBottom.HasItem(StatusBarControl.eStatusTypes.stBatteryPercentText) = True Then
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stBatteryPercentText, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stBatteryPercentText, iMargin)
                End If
                If m_objStatusBarBottom.HasItem(StatusBarControl.eStatusTypes.stBatteryLevel) = True Then
                    m_objStatusBarBottom.SetPosition(StatusBarControl.eStatusTypes.stBatteryLevel, -1)
                    m_objStatusBarBottom.SetItemWidth(StatusBarControl.eStatusTypes.stBatteryLevel, iMargin)
                End If
            End If
            m_objStatusBarBottom.SafeInvalidate()
        End If

        Select Case CurrentMode
            ' The menu layout matches the normal device: either a full-band configured keyboard,
            ' or a square PIN pad with the menu beside it and the menu pad below.
            Case EngineEnums.eMode.eMenu
                If gblOptions.cThisECR.MainMenuKeyboard > 0 Then
                    pointKeys = New Point(0, m_objStatusBarTop.Top + iTopBarSize)
                    MainKeyboard.Height = objClientRec.Height - iTopBarSize - iTopBarSize
                    MainKeyboard.Width = objClientRec.Width
                    MainKeyboard.Location = pointKeys
                Else
                    Dim iLogoutHeight As Integer = 0

                    Dim iWork As Integer = (objClientRec.Height - (iTopBarSize * 2))
                    Dim dWorking As Double = iWork / 2.5
                    NumericKeyboard.Top = iTopBarSize + iLogoutHeight + 20
                    NumericKeyboard.Left = 20
                    NumericKeyboard.Width = CInt(dWorking)
                    NumericKeyboard.Height = CInt(dWorking)
                    NumericKeyboard.Password = True

                    iButtonSectionHeight = iWork - (NumericKeyboard.Top + NumericKeyboard.Height) - 20
                    If m_objNewMenu Is Nothing = False Then
                        m_objNewMenu.BackColor = Color.Transparent
                        m_objNewMenu.Top = NumericKeyboard.Top
                        m_objNewMenu.Left = NumericKeyboard.Left + NumericKeyboard.Width + 5
                        m_objNewMenu.Width = objClientRec.Width - (NumericKeyboard.Left + NumericKeyboard.Width) - 20
                        m_objNewMenu.Height = objClientRec.Height - iTopBarSize - iTopBarSize - NumericKeyboard.Top
                    End If

                    If m_objMenuPad Is Nothing = False Then
                        m_objMenuPad.Top = NumericKeyboard.Top + NumericKeyboard.Height + 20
                        m_objMenuPad.Left = NumericKeyboard.Left
                        m_objMenuPad.Width = NumericKeyboard.Width
                        m_objMenuPad.Height = iButtonSectionHeight
                        If m_objMenuPad.Top + m_objMenuPad.Height > objClientRec.Height - iTopBarSize Then
                            Dim iLessen As Integer
                            iLessen = (m_objMenuPad.Top + m_objMenuPad.Height) - (objClientRec.Height - iTopBarSize)
                            m_objMenuPad.Height = iButtonSectionHeight - iLessen
                        End If
                    End If
                End If
            Case EngineEnums.eMode.eSplitBill
                If Not m_objProgPanel Is Nothing AndAlso m_objProgPanel.Visible = True Then
                    Dim ctrl As Control
                    For Each ctrl In m_objProgPanel.Controls
                        ctrl.Top = 0
                        ctrl.Left = 0
                        ctrl.Width = m_objProgPanel.Width
                        ctrl.Height = m_objProgPanel.Height
                    Next
                End If

            ' The report viewer is a journal-width column at the left edge of the band, and the
            ' keyboard fills the remaining width to its right.
            Case EngineEnums.eMode.eReportMode
                m_objReportViewer.Size = sizeReportArea
                m_objReportViewer.Location = pointReportArea
                pointKeys = New Point(iJournalWidth, m_objStatusBarTop.Top + iTopBarSize)
                MainKeyboard.Size = sizeReportKeys
                MainKeyboard.Location = pointKeys

            Case EngineEnums.eMode.eProgramMode
                m_objReportViewer.Size = sizeReportArea
                m_objReportViewer.Location = pointReportArea
                pointKeys = New Point(iJournalWidth, m_objStatusBarTop.Top + iTopBarSize)
                MainKeyboard.Size = sizeReportKeys
                MainKeyboard.Location = pointKeys

                m_objProgPanel.Size = sizeProgArea

                If Not m_objProgPanel Is Nothing AndAlso m_objProgPanel.Visible = True Then
                    Dim ctrl As Control
                    For Each ctrl In m_objProgPanel.Controls
                        ctrl.Top = 0
                        ctrl.Left = 0
                        ctrl.Width = sizeProgArea.Width
                        ctrl.Height = sizeProgArea.Height
                    Next
                End If

            ' On the payment screen, the journal section stays at the top and the main keyboard
            ' fills everything below it at full width. The numeric keyboard is only resized, to
            ' zero.
            Case EngineEnums.eMode.ePaymentScreen
                MainKeyboard.Location = pointKeys
                m_objJournal.Location = pointJournalArea
                m_objJournal.Size = sizeJournalArea
                NumericKeyboard.Size = sizeNumKeys
                MainKeyboard.Size = sizeKeysArea

            ' The options list fills the area below the journal, with rows one eleventh of that
            ' height. Adding the zero keypad height for quick-service terminals leaves the
            ' journal's size unchanged.
            Case EngineEnums.eMode.ePluOptions
                ' With the journal on the right, the list is still placed at the left edge
                ' directly under the journal section.
                If bClerkJournalOnRight = True Then
                    m_objButtonOptionsListControl.Left = 0
                    m_objButtonOptionsListControl.Top = m_objStatusBarTop.Top + iTopBarSize + iTopSectionHeight
                Else
                    m_objButtonOptionsListControl.Location = pointKeys
                End If
                m_objButtonOptionsListControl.Size = sizeKeysArea
                m_objButtonOptionsListControl.ListItemHeight = CSng(sizeKeysArea.Height / 11)
                m_objButtonOptionsListControl.HeaderItemHeight = m_objButtonOptionsListControl.ListItemHeight / 2

                m_objJournal.Location = pointJournalArea
                NumericKeyboard.Location = pointNumKeys
                If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                    sizeJournalArea.Height = sizeJournalArea.Height + iNumKeypadHeight
                    m_objJournal.Size = sizeJournalArea
                Else
                    m_objJournal.Size = sizeJournalArea
                End If
                NumericKeyboard.Size = sizeNumKeys
                m_objButtonOptionsListControl.Size = sizeKeysArea

            ' Adjustment rewards puts the main keyboard under the journal section at full width.
            ' Both branches give the same position.
            Case EngineEnums.eMode.eAdjustmentRewards
                If bClerkJournalOnRight = True Then
                    MainKeyboard.Left = 0
                    MainKeyboard.Top = m_objStatusBarTop.Top + iTopBarSize + iTopSectionHeight
                Else
                    MainKeyboard.Location = pointKeys
                End If

                m_objJournal.Location = pointJournalArea
                NumericKeyboard.Location = pointNumKeys
                If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                    sizeJournalArea.Height = sizeJournalArea.Height + iNumKeypadHeight
                    m_objJournal.Size = sizeJournalArea
                Else
                    m_objJournal.Size = sizeJournalArea
                End If

                NumericKeyboard.Size = sizeNumKeys
                MainKeyboard.Size = sizeKeysArea

            ' The signed-on and signed-off table plans share this layout. The plan is at the top
            ' left, with the strip below it and the full-height function bar on the right.
            Case EngineEnums.eMode.eTablePlan
                m_objTablePlan.Location = pointTablePlanArea
                m_objTablePlan.Size = sizeTablePlanArea

                m_objTablePlanKey.Location = pointTablePlanKey
                m_objTablePlanKey.Width = m_objTablePlan.Width
                m_objTablePlanKey.Height = iFBMargin

                FunctionBar.Location = pointTableFunctBar
                FunctionBar.Size = sizeFunctBarFull

            Case EngineEnums.eMode.eTablePlanSignedOff
                m_objTablePlan.Location = pointTablePlanArea
                m_objTablePlan.Size = sizeTablePlanArea

                m_objTablePlanKey.Location = pointTablePlanKey
                m_objTablePlanKey.Width = m_objTablePlan.Width
                m_objTablePlanKey.Height = iFBMargin

                FunctionBar.Location = pointTableFunctBar
                FunctionBar.Size = sizeFunctBarFull

            Case EngineEnums.eMode.eCondmentMode
                m_objJournal.Location = pointJournalArea
                m_objJournal.Size = sizeJournalArea
                NumericKeyboard.Location = pointNumKeys
                NumericKeyboard.Size = sizeNumKeys
                FunctionBar.Location = pointFunctKeys
                FunctionBar.Size = sizeFunctKeys
                MainKeyboard.Size = sizeKeysBoth
                MainKeyboard.Location = pointKeys

                ' Each screen mode only chooses the keyboard's size. The Location assigned after
                ' the Select places the keyboard at pointKeys in every case, including after the
                ' numeric branch sets Left and Top.
                Select Case MainKeyboard.ScreenMode
                    Case KeyboardControl.eScreenMode.eNumeric
                        MainKeyboard.Left = 0
                        MainKeyboard.Top = iTopBarSize
                        MainKeyboard.Size = sizeKeysNumeric
                        MainKeyboard.Width = objClientRec.Width

                    Case KeyboardControl.eScreenMode.eFunction
                        MainKeyboard.Size = sizeKeysFunction
                    Case KeyboardControl.eScreenMode.eBoth
                        MainKeyboard.Size = sizeKeysBoth
                End Select
                MainKeyboard.Location = pointKeys
            Case EngineEnums.eMode.eSalesMode
                m_objJournal.Location = pointJournalArea
                If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.QuickService Then
                    sizeJournalArea.Height = sizeJournalArea.Height + iNumKeypadHeight
                    m_objJournal.Size = sizeJournalArea
                Else
                    m_objJournal.Size = sizeJournalArea
                End If
                NumericKeyboard.Location = pointNumKeys
                NumericKeyboard.Size = sizeNumKeys
                FunctionBar.Location = pointFunctKeys
                FunctionBar.Size = sizeFunctKeys

                ' Self-serve stacks the quick-service keyboard over the main keyboard, each
                ' taking half of the height below the journal section.
                If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.SelfServe Then
                    Dim iKeysHeight As Integer

                    ' For example, a 1920-high client with 40-pixel bars and a 320 journal section
                    ' gives (1920 − 400) / 2 = 760. The quick-service keyboard sits at
                    ' pointKeys.Y, and the main keyboard starts 760 pixels lower.
                    iKeysHeight = objClientRec.Height - (iTopBarSize + iTopBarSize + sizeJournalArea.Height)
                    iKeysHeight = CInt((iKeysHeight / 2))

                    If bClerkJournalOnRight = True Then
                        MainKeyboard.Left = 0
                        MainKeyboard.Top = pointKeys.Y + iKeysHeight
                        MainKeyboard.Height = iKeysHeight
                        MainKeyboard.Width = objClientRec.Width

                        QuickServiceKeyboard.Left = MainKeyboard.Left
                        QuickServiceKeyboard.Top = pointKeys.Y
                        QuickServiceKeyboard.Height = iKeysHeight
                        QuickServiceKeyboard.Width = MainKeyboard.Width
                    Else
                        MainKeyboard.Left = pointJournalArea.X
                        MainKeyboard.Top = pointKeys.Y + iKeysHeight
                        MainKeyboard.Height = iKeysHeight
                        MainKeyboard.Width = objClientRec.Width

                        QuickServiceKeyboard.Left = MainKeyboard.Left
                        QuickServiceKeyboard.Top = pointKeys.Y
                        QuickServiceKeyboard.Height = iKeysHeight
                        QuickServiceKeyboard.Width = MainKeyboard.Width
                    End If
                Else

                    ' Outside self-serve, the keyboard's size again depends on its screen mode,
                    ' and the final Location puts it at pointKeys whichever mode applies.
                    Select Case MainKeyboard.ScreenMode
                        Case KeyboardControl.eScreenMode.eNumeric
                            MainKeyboard.Left = 0
                            MainKeyboard.Top = iTopBarSize
                            MainKeyboard.Size = sizeKeysNumeric
                            MainKeyboard.Width = objClientRec.Width

                        Case KeyboardControl.eScreenMode.eFunction
                            MainKeyboard.Size = sizeKeysFunction
                        Case KeyboardControl.eScreenMode.eBoth
                            MainKeyboard.Size = sizeKeysBoth
                    End Select
                    MainKeyboard.Location = pointKeys

                End If

            Case EngineEnums.eMode.eNONE

        End Select

        ' The portrait path records the client size as the normal path does, so the status bars
        ' are rebuilt only after a width change.
        m_objLastSize = objClientRec
    End Sub
End Class
