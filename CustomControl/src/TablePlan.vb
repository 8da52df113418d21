''' <summary>
''' The restaurant's floor plan: levels (headers) with a background each, and the tables of the
''' level shown drawn in their shape, with their seats, in the colour of their status and with the
''' text ShowDataMode asks for. A press selects a table (several in MultiSelectMode) and raises
''' TableSelected, a double press TableDoubleClicked; text dropped on a table raises OnDropData.
''' In ProgramMode tables are placed on a grid and each change can be kept as a snapshot, which
''' Ctrl+Z goes back to. With EnableTimer the plan raises OnTimer so the till refreshes statuses.
''' </summary>
Public Class TablePlan
    Inherits cBufferedControl
    ''' <summary>
    ''' Moves a table one GridSpacing step at a time in ChangePosition.
    ''' </summary>
    Public Enum MoveOperation
        Left
        Right
        Up
        Down
    End Enum

    ''' <summary>
    ''' IncreaseTop and ReduceTop change only m_lHeight while m_Y1 stays put, so the table's bottom
    ''' edge is the one that moves.
    ''' </summary>
    Public Enum SizeOperation
        ReduceRight
        IncreaseRight
        IncreaseTop
        ReduceTop
    End Enum

    Public Enum eShowDataMode
        ''' <summary>
        ''' eNone, Default and TablePlan all take TableText's general path (number and name, track,
        ''' customer, covers); eHide and TableNo show only the number and name.
        ''' </summary>
        eNone
        TableNo
        [Default]
        eHide
        TablePlan
        ' The Table Info key's modes (FunctionFlags.cShowTableInfo.eMode) that show a value on each table, at that enum's
        ' values: the till hands the key's mode to the plan by number.
        eTableAmount = 6
        eTableGuests = 7
        eTableTime = 8
    End Enum

    Public Enum enumMode
        TableSelect
        ProgramMode
    End Enum

    ''' <summary>
    ''' GetStatus is set only by the timer. Table is Nothing when a click misses every table, and
    ''' after Ctrl+Z.
    ''' </summary>
    Public Class TablePlanEventArgs
        Inherits EventArgs
        Public Property DataString As String
        Public Property Table As TablePlanDetRec
        Public Property GetStatus As Boolean
    End Class

    Public Event OnDropData(ByVal sender As Object, ByVal e As TablePlanEventArgs)
    Public Event OnTimer(ByVal sender As Object, ByVal e As TablePlanEventArgs)
    Public Event TableDoubleClicked(ByVal sender As Object, ByVal e As TablePlanEventArgs)
    Public Event TableSelected(ByVal sender As Object, ByVal e As TablePlanEventArgs)

    ''' <summary>The size of a new table, in grid spaces.</summary>
    Public m_lDefaultSize As Long = 6
    Public Property BeepDisabled As Boolean
    ''' <summary>
    ''' Sets the step for moves and resizes and the smallest width or height a resize allows; in
    ''' ProgramMode a grid dot is drawn every five steps.
    ''' </summary>
    Public Property GridSpacing As Integer = 10
    Public Property InactivityBillTimeout As Integer
    Public Property InactivityMainTimeout As Integer
    Public Property MaxLevels As Integer
    Public Property Mode As enumMode
    Public Property MouseEventsDisabled As Boolean
    Public Property MultiSelectMode As Boolean
    ''' <summary>
    ''' This Boolean, not Mode, is what the grid, PlanScale and the Ctrl+Z undo check.
    ''' </summary>
    Public Property ProgramMode As Boolean
    Public Property Running As Boolean
    ''' <summary>
    ''' A value above 0 overrides the scale PlanScale would derive from the level's screen size.
    ''' </summary>
    Public Property ScaleHeight As Double
    Public Property ScaleWidth As Double
    ''' <summary>What the tables show as their text (TableText); the plan is drawn again when it changes.</summary>
    Public Property ShowDataMode As eShowDataMode
        Get
            Return m_eShowDataMode
        End Get
        Set(ByVal eMode As eShowDataMode)
            m_eShowDataMode = eMode
            SafeInvalidate()
        End Set
    End Property
    Public Property ShowTableNoOnTablePlan As Boolean
    Public Property ShowTrackNameOnTablePlan As Boolean
    ''' <summary>
    ''' Status colours are chosen in StatusColour; a Billed table uses the in-use colour.
    ''' </summary>
    Public Property Status_BillPrintedColour As Color = Color.Blue
    Public Property Status_FlashColour As Color = Color.Yellow
    Public Property Status_HoldingColour As Color = Color.Orange
    Public Property Status_InUseColour As Color = Color.Red
    Public Property Status_NotOpenColour As Color = Color.White
    Public Property Status_StoredColour As Color = Color.Green
    Public Property Status_StoredWithItemsColour As Color = Color.DarkGreen
    Public Property TableFontName As String
    Public Property TableFontSize As Single
    Public Property TableFontStyle As FontStyle
    ''' <summary>The size of a seat drawn beside a table.</summary>
    Public ReadOnly Property SeatSize As Integer = 16

    ''' <summary>
    ''' Keyed and sorted by level number, so NextHeader and PrevHeader can walk the levels in
    ''' ascending order.
    ''' </summary>
    Private m_objHeaders As New SortedList(Of Integer, cTablePlanHeadRec)
    Private m_eShowDataMode As eShowDataMode
    ''' <summary>
    ''' Tables of every level share this list; later entries are drawn over earlier ones, and
    ''' HitTable finds them first.
    ''' </summary>
    Private m_arrTables As New List(Of TablePlanDetRec)
    ''' <summary>
    ''' Records the order in which tables were highlighted; GetHilightedTables reports them in this
    ''' order.
    ''' </summary>
    Private m_arrHilightOrder As New List(Of TablePlanDetRec)
    Private m_objSelected As TablePlanDetRec
    Private m_iCurrentLevel As Integer
    ''' <summary>
    ''' Undo stack of full table copies, capped at 50 by SaveNewSnapshot.
    ''' </summary>
    Private m_arrSnapshots As New List(Of List(Of TablePlanDetRec))
    Private m_bFlashOn As Boolean
    ''' <summary>
    ''' Counts timer ticks so every sixth one asks for fresh statuses.
    ''' </summary>
    Private m_iTicks As Integer
    Private WithEvents m_objTimer As New Timer With {.Interval = 5000}

    Public Sub New()
        Me.DoubleBuffered = True
        ' Without AllowDrop the drag events below would never reach the control.
        Me.AllowDrop = True
    End Sub

#Region "Levels"
    Public Property CurrentLevel As Integer
        Get
            Return m_iCurrentLevel
        End Get
        Set(ByVal iLevel As Integer)
            ' Only a real change of level drops the selection; highlights and the highlight order
            ' are kept.
            If iLevel <> m_iCurrentLevel Then m_objSelected = Nothing
            m_iCurrentLevel = iLevel
            SafeInvalidate()
        End Set
    End Property

    ''' <summary>Adds a level (or replaces one of the same number) with its screen size, background and name.</summary>
    Public Sub AddHeader(ByVal szAppPath As String, ByVal iLevel As Integer, ByVal objScreenHeight As Object, ByVal objScreenWidth As Object,
                         ByVal szBackImage As String, ByVal objDescription As Object, ByVal bIgnoreTableReservations As Boolean)
        ' A Nothing background name becomes an empty string before the header receives it.
        Dim objHeader As New cTablePlanHeadRec With {.m_Level = iLevel, .m_ScreenHeight = objScreenHeight, .m_ScreenWidth = objScreenWidth,
                                                     .BackImage = If(szBackImage, String.Empty), .Description = objDescription,
                                                     .m_bIgnoreTableReservations = bIgnoreTableReservations}
        objHeader.InitImage(IO.Path.Combine(If(szAppPath, String.Empty), "Images", "TablePlan"))
        ' An existing level of the same number is replaced.
        m_objHeaders(iLevel) = objHeader
        SafeInvalidate()
    End Sub

    Public Function Header(ByVal iLevel As Integer) As cTablePlanHeadRec
        Dim objHeader As cTablePlanHeadRec = Nothing
        m_objHeaders.TryGetValue(iLevel, objHeader)
        Return objHeader
    End Function

    Public ReadOnly Property Headers As IList(Of cTablePlanHeadRec)
        Get
            Return m_objHeaders.Values
        End Get
    End Property

    ''' <summary>The level after the one shown, or Nothing on the last.</summary>
    Public Function NextHeader() As cTablePlanHeadRec
        For Each objHeader As cTablePlanHeadRec In m_objHeaders.Values
            ' Returns the first level numbered above the one shown. With levels 1, 3 and 5,
            ' showing 3 or 4 gives level 5, and showing 5 gives Nothing.
            If objHeader.m_Level > m_iCurrentLevel Then Return objHeader
        Next
        Return Nothing
    End Function

    ''' <summary>The level before the one shown, or Nothing on the first.</summary>
    Public Function PrevHeader() As cTablePlanHeadRec
        Dim objPrev As cTablePlanHeadRec = Nothing
        For Each objHeader As cTablePlanHeadRec In m_objHeaders.Values
            ' With levels 1, 3 and 5, showing 3 gives level 1, while showing 1 or 0 gives Nothing.
            If objHeader.m_Level >= m_iCurrentLevel Then Exit For
            objPrev = objHeader
        Next
        Return objPrev
    End Function

    Public ReadOnly Property CurrentLevelName As String
        Get
            Dim objHeader As cTablePlanHeadRec = Header(m_iCurrentLevel)
            If objHeader Is Nothing OrElse objHeader.Description Is Nothing Then Return String.Empty
            Return CStr(objHeader.Description)
        End Get
    End Property
#End Region

#Region "Tables"
    ''' <summary>Every table on every level.</summary>
    Public ReadOnly Property Tables As List(Of TablePlanDetRec)
        Get
            ' Returns the live list, but Ctrl+Z swaps in a new one, so a caller holding the old
            ' list no longer sees the plan.
            Return m_arrTables
        End Get
    End Property

    ''' <summary>The table of that number on a level (seat iSeatNo of it when above 0), or Nothing.</summary>
    Public Function Table(ByVal lLevel As Long, ByVal lTableNo As Long, ByVal iSeatNo As Integer) As TablePlanDetRec
        ' The seat number must match exactly, so 0 finds only a record whose m_iSeatNo is 0.
        Return m_arrTables.Find(Function(t) t.m_lLevelNo = lLevel AndAlso t.m_lTableNo = lTableNo AndAlso t.m_iSeatNo = iSeatNo)
    End Function

    ''' <summary>Puts a table on a level, in place of the one of that number there.</summary>
    Public Sub SetTable(ByVal lLevel As Long, ByVal lTableNo As Long, ByVal iSeatNo As Integer, ByVal objTable As TablePlanDetRec)
        Dim objOld As TablePlanDetRec = Table(lLevel, lTableNo, iSeatNo)
        ' The new record takes over the old record's keys and is appended at the end, so it is
        ' drawn on top and hit first.
        If objOld IsNot Nothing Then m_arrTables.Remove(objOld)
        objTable.m_lLevelNo = lLevel
        objTable.m_lTableNo = lTableNo
        objTable.m_iSeatNo = iSeatNo
        SetCorners(objTable)
        m_arrTables.Add(objTable)
        SafeInvalidate()
    End Sub

    Public Sub RemoveTable(ByVal lTableNo As Long)
        ' Removes tables from the level shown only, but the highlight order and the selection are
        ' matched by number alone, on any level.
        m_arrTables.RemoveAll(Function(t) t.m_lLevelNo = m_iCurrentLevel AndAlso t.m_lTableNo = lTableNo)
        m_arrHilightOrder.RemoveAll(Function(t) t.m_lTableNo = lTableNo)
        If m_objSelected IsNot Nothing AndAlso m_objSelected.m_lTableNo = lTableNo Then m_objSelected = Nothing
        SafeInvalidate()
    End Sub

    Public ReadOnly Property MaxTableNo As Long
        Get
            ' Returns the highest number on any level, or 0 when there are no tables.
            Return If(m_arrTables.Count = 0, 0, m_arrTables.Max(Function(t) t.m_lTableNo))
        End Get
    End Property

    ''' <summary>Fills a list with the tables of the level shown, each item's data its table, to copy a table's size from.</summary>
    Public Sub initCombo(ByVal objCombo As ComboBoxEx)
        objCombo.Items.Clear()
        ' The first entry carries no table, so choosing it means the default size.
        objCombo.Items.Add(New ComboBoxExItem("Default", Nothing))
        ' Lists the level's records in table-number order; seat records are included.
        For Each objTable As TablePlanDetRec In m_arrTables.Where(Function(t) t.m_lLevelNo = m_iCurrentLevel).OrderBy(Function(t) t.m_lTableNo)
            objCombo.Items.Add(New ComboBoxExItem("Table " & objTable.m_lTableNo & " (" & objTable.m_lWidth & " x " & objTable.m_lHeight & ")", objTable))
        Next
    End Sub

    Private Shared Sub SetCorners(ByVal objTable As TablePlanDetRec)
        ' m_X1 is read through Val, so a leading number is used. X1 = 40 with width 60 gives X2 =
        ' 100.
        objTable.m_X2 = CLng(Val(objTable.m_X1)) + objTable.m_lWidth
        objTable.m_Y2 = CLng(Val(objTable.m_Y1)) + objTable.m_lHeight
    End Sub

    ''' <summary>Redraws a table after its settings changed.</summary>
    Public Sub RefreshTable(ByVal objTable As TablePlanDetRec)
        If objTable IsNot Nothing Then SetCorners(objTable)
        SafeInvalidate()
    End Sub

    Public Sub ChangePosition(ByVal eMove As MoveOperation, ByVal objTable As TablePlanDetRec)
        If objTable Is Nothing Then Exit Sub
        Dim lX As Long = CLng(Val(objTable.m_X1)), lY As Long = CLng(Val(objTable.m_Y1))
        Select Case eMove
            ' Left and up stop at 0; with X1 = 5 and a spacing of 10, Left gives 0. Right and down
            ' have no limit.
            Case MoveOperation.Left : lX = Math.Max(0, lX - GridSpacing)
            Case MoveOperation.Right : lX += GridSpacing
            Case MoveOperation.Up : lY = Math.Max(0, lY - GridSpacing)
            Case MoveOperation.Down : lY += GridSpacing
        End Select
        objTable.m_X1 = lX
        objTable.m_Y1 = lY
        RefreshTable(objTable)
    End Sub

    Public Sub ChangeSize(ByVal eSize As SizeOperation, ByVal objTable As TablePlanDetRec)
        If objTable Is Nothing Then Exit Sub
        Select Case eSize
            ' Width never drops below one grid step: 15 less 10 becomes 10, not 5.
            Case SizeOperation.ReduceRight : objTable.m_lWidth = Math.Max(GridSpacing, objTable.m_lWidth - GridSpacing)
            Case SizeOperation.IncreaseRight : objTable.m_lWidth += GridSpacing
            Case SizeOperation.IncreaseTop : objTable.m_lHeight += GridSpacing
            Case SizeOperation.ReduceTop : objTable.m_lHeight = Math.Max(GridSpacing, objTable.m_lHeight - GridSpacing)
        End Select
        RefreshTable(objTable)
    End Sub

    Public Sub setSeats(ByVal objTable As TablePlanDetRec, ByVal iSeatsAccross As Integer, ByVal iSeatsDown As Integer)
        objTable.m_iSeatsAccross = iSeatsAccross
        objTable.m_iSeatsDown = iSeatsDown
        RefreshTable(objTable)
    End Sub

    Public Sub setCaption(ByVal objTable As TablePlanDetRec, ByVal szCaption As String)
        objTable.Caption = szCaption
        RefreshTable(objTable)
    End Sub

    Public Sub setType(ByVal objTable As TablePlanDetRec, ByVal iType As Integer)
        ' The integer is cast straight to the enum with no range check; an unknown type is drawn
        ' as a rounded rectangle.
        objTable.m_TblType = CType(iType, TablePlanDetRec.TableType)
        RefreshTable(objTable)
    End Sub

    Public Sub setAutoScale(ByVal objTable As TablePlanDetRec, ByVal bAutoSize As Boolean)
        objTable.m_bAutoSizeTable = bAutoSize
        RefreshTable(objTable)
    End Sub

    Public Sub setResTableRef(ByVal objTable As TablePlanDetRec, ByVal szRef As String)
        objTable.ResTableRef = szRef
        RefreshTable(objTable)
    End Sub

    Public Sub setDeliveryCode(ByVal objTable As TablePlanDetRec, ByVal szCode As String, ByVal szLocation As String)
        objTable.DeliveryCode = szCode
        objTable.DeliveryLocation = szLocation
        RefreshTable(objTable)
    End Sub

    Public Sub setWidthHeight(ByVal objTable As TablePlanDetRec, ByVal lWidth As Long, ByVal lHeight As Long)
        objTable.m_lWidth = lWidth
        objTable.m_lHeight = lHeight
        RefreshTable(objTable)
    End Sub

    ''' <summary>Every table back to no bill, reservation or covers.</summary>
    Public Sub ClearAllStatus()
        For Each objTable As TablePlanDetRec In m_arrTables
            objTable.ClearStatus()
        Next
        SafeInvalidate()
    End Sub

    ''' <summary>Ends a table transfer: no table is the one being moved from.</summary>
    Public Sub RemoveTableTransfer()
        For Each objTable As TablePlanDetRec In m_arrTables
            objTable.InTransferMode = False
        Next
        SafeInvalidate()
    End Sub

    ''' <summary>Disables or enables the table of that number on that level (a table reservation system's section).</summary>
    Public Sub SetDisabled(ByVal lTableNo As Long, ByVal lLevel As Long, ByVal bDisabled As Boolean, ByVal bRedraw As Boolean)
        For Each objTable As TablePlanDetRec In m_arrTables
            ' Every record with that number and level changes, seat records included.
            If objTable.m_lTableNo = lTableNo AndAlso objTable.m_lLevelNo = lLevel Then objTable.m_bTableDisabled = bDisabled
        Next
        If bRedraw Then SafeInvalidate()
    End Sub

    Public Sub SetDisabled(ByVal objTable As TablePlanDetRec, ByVal bDisabled As Boolean, ByVal bRedraw As Boolean)
        If objTable Is Nothing Then Exit Sub
        SetDisabled(objTable.m_lTableNo, objTable.m_lLevelNo, bDisabled, bRedraw)
    End Sub
#End Region

#Region "Selection"
    ''' <summary>The table last pressed, or Nothing.</summary>
    Public ReadOnly Property SelectedTable As TablePlanDetRec
        Get
            Return m_objSelected
        End Get
    End Property

    ''' <summary>Selects the table of that number on the level shown.</summary>
    Public Sub SelectedTableNo(ByVal lTableNo As Long)
        ' Seat records are skipped, and other highlights are kept, so this adds to a
        ' multi-selection.
        Dim objTable As TablePlanDetRec = m_arrTables.Find(Function(t) t.m_lLevelNo = m_iCurrentLevel AndAlso t.m_lTableNo = lTableNo AndAlso Not t.m_bIsSeat)
        If objTable Is Nothing Then Exit Sub
        m_objSelected = objTable
        objTable.m_bHiLight = True
        If Not m_arrHilightOrder.Contains(objTable) Then m_arrHilightOrder.Add(objTable)
        SafeInvalidate()
    End Sub

    ''' <summary>No table selected; redrawn when asked.</summary>
    Public Sub unselectALL(ByVal bRedraw As Boolean)
        For Each objTable As TablePlanDetRec In m_arrTables
            objTable.m_bHiLight = False
        Next
        m_arrHilightOrder.Clear()
        m_objSelected = Nothing
        If bRedraw Then SafeInvalidate()
    End Sub

    ''' <summary>The selected tables, in the order they were selected; lNewTable is the first one's number (0 for none).</summary>
    Public Function GetHilightedTables(ByRef lNewTable As Long) As ArrayList
        Dim arrTables As New ArrayList
        For Each objTable As TablePlanDetRec In m_arrHilightOrder
            ' Drops tables no longer highlighted or no longer in the list, for example after
            ' Ctrl+Z. Highlighting 4 and then 2 returns [4, 2] with lNewTable = 4.
            If objTable.m_bHiLight AndAlso m_arrTables.Contains(objTable) Then arrTables.Add(objTable)
        Next
        lNewTable = If(arrTables.Count > 0, CType(arrTables(0), TablePlanDetRec).m_lTableNo, 0)
        Return arrTables
    End Function

    ''' <summary>Adds to objTables (by "level,table") every table of the level joined to the same table as objTable.</summary>
    Public Sub GetJoinedTables(ByVal objTable As TablePlanDetRec, ByVal objTables As Hashtable)
        ' A table not joined (m_lJoinedToTableNo <= 0) adds nothing. Otherwise every non-seat
        ' table on its level sharing its JoinedTableNo is added, objTable included, and the
        ' "level,table" key means repeated calls add nothing twice.
        If objTable Is Nothing OrElse objTable.m_lJoinedToTableNo <= 0 Then Exit Sub
        For Each objOther As TablePlanDetRec In m_arrTables
            If objOther.m_lLevelNo = objTable.m_lLevelNo AndAlso objOther.JoinedTableNo = objTable.JoinedTableNo AndAlso Not objOther.m_bIsSeat Then
                objTables(objOther.m_lLevelNo & "," & objOther.m_lTableNo) = objOther
            End If
        Next
    End Sub
#End Region

#Region "Snapshots, timer and memory"
    ''' <summary>Keeps a copy of the level's tables as they are now; Ctrl+Z goes back to the one before.</summary>
    Public Sub SaveNewSnapshot()
        ' Copies every table on every level, so later edits to the live records leave the snapshot
        ' unchanged; past 50 snapshots the oldest is dropped.
        m_arrSnapshots.Add(m_arrTables.Select(Function(t) t.CopyRec()).ToList())
        If m_arrSnapshots.Count > 50 Then m_arrSnapshots.RemoveAt(0)
    End Sub


    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' The newest snapshot stands for the current state. With snapshots A, B and C, Ctrl+Z
        ' drops C and restores copies of B, keeping B so the next press reaches A; a single
        ' snapshot leaves nothing earlier to go back to.
        If ProgramMode AndAlso keyData = (Keys.Control Or Keys.Z) AndAlso m_arrSnapshots.Count > 1 Then
            m_arrSnapshots.RemoveAt(m_arrSnapshots.Count - 1)
            m_arrTables = m_arrSnapshots(m_arrSnapshots.Count - 1).Select(Function(t) t.CopyRec()).ToList()
            m_objSelected = Nothing
            m_arrHilightOrder.Clear()
            SafeInvalidate()
            ' The selection was cleared, so listeners receive an event with no table.
            RaiseEvent TableSelected(Me, New TablePlanEventArgs)
            ' Returning True consumes the key so it reaches no other control.
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>While on, OnTimer is raised every 5 seconds, asking for fresh statuses every 30.</summary>
    Public Property EnableTimer As Boolean
        Get
            Return m_objTimer.Enabled
        End Get
        Set(ByVal bValue As Boolean)
            m_objTimer.Enabled = bValue
        End Set
    End Property

    Private Sub m_objTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objTimer.Tick
        m_iTicks += 1
        m_bFlashOn = Not m_bFlashOn
        ' Ticks come every 5 s, so GetStatus is True on ticks 6, 12 and so on, once every 30 s;
        ' the flash phase flips each tick.
        RaiseEvent OnTimer(Me, New TablePlanEventArgs With {.GetStatus = (m_iTicks Mod 6 = 0)})
        ' Only tables with an inactive bill change colour with the flash phase, so the plan is
        ' redrawn only while one exists.
        If m_arrTables.Any(Function(t) t.StatusInfo.Cast(Of cTablePlanStatusInfo).Any(Function(i) i.m_bInactive)) Then SafeInvalidate()
    End Sub

    Public Sub SafeInvalidate()
        InvalidateSafely(Me)
    End Sub

    Public Sub SafeInvalidateRect(ByVal objRect As Rectangle)
        If Me.IsDisposed Then Exit Sub
        If Me.InvokeRequired Then
            ' From another thread the redraw is marshalled with BeginInvoke, which needs a window
            ' handle, so before the handle exists the request is dropped.
            If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(Sub() Me.Invalidate(objRect)))
        Else
            Me.Invalidate(objRect)
        End If
    End Sub

#End Region

#Region "Drawing and mouse"
    ''' <summary>The scale from the level's laid-out screen size to the plan's size (1 while programming).</summary>
    Private Function PlanScale() As SizeF
        ' In ProgramMode, stored coordinates are used as pixels, which keeps them on the grid.
        If ProgramMode Then Return New SizeF(1, 1)
        Dim objHeader As cTablePlanHeadRec = Header(m_iCurrentLevel)
        Dim dWidth As Double = If(ScaleWidth > 0, ScaleWidth, 1), dHeight As Double = If(ScaleHeight > 0, ScaleHeight, 1)
        If objHeader IsNot Nothing Then
            ' The level's screen width is read through Val. A level laid out 800 wide on a
            ' 1024-wide plan gives 1024 / 800 = 1.28; with no size set the scale stays 1.
            If ScaleWidth <= 0 AndAlso Val(objHeader.m_ScreenWidth) > 0 Then dWidth = Me.ClientSize.Width / Val(objHeader.m_ScreenWidth)
            If ScaleHeight <= 0 AndAlso Val(objHeader.m_ScreenHeight) > 0 Then dHeight = Me.ClientSize.Height / Val(objHeader.m_ScreenHeight)
        End If
        Return New SizeF(CSng(dWidth), CSng(dHeight))
    End Function

    Private Function TableRect(ByVal objTable As TablePlanDetRec, ByVal objScale As SizeF) As Rectangle
        ' Each side is at least 4 pixels, so a tiny scale still leaves something to see and press.
        Return New Rectangle(CInt(Val(objTable.m_X1) * objScale.Width), CInt(Val(objTable.m_Y1) * objScale.Height),
                             Math.Max(4, CInt(objTable.m_lWidth * objScale.Width)), Math.Max(4, CInt(objTable.m_lHeight * objScale.Height)))
    End Function

    Private Function StatusColour(ByVal objTable As TablePlanDetRec) As Color
        ' On the flash's on-phase, an inactive bill takes precedence over every status colour.
        If objTable.StatusInfo.Cast(Of cTablePlanStatusInfo).Any(Function(i) i.m_bInactive) AndAlso m_bFlashOn Then Return Status_FlashColour
        Select Case objTable.m_TableStatus
            Case TablePlanDetRec.TableStatus.InUse, TablePlanDetRec.TableStatus.Billed : Return Status_InUseColour
            Case TablePlanDetRec.TableStatus.BillPrinted : Return Status_BillPrintedColour
            Case TablePlanDetRec.TableStatus.eReserved : Return Status_HoldingColour
            Case TablePlanDetRec.TableStatus.Stored
                ' A stored bill with any item counted shows the darker stored colour.
                Return If(objTable.StatusInfo.Cast(Of cTablePlanStatusInfo).Any(Function(i) i.m_iPluCount > 0), Status_StoredWithItemsColour, Status_StoredColour)
        End Select
        Return Status_NotOpenColour
    End Function

    ''' <summary>
    ''' The text on a table: its number and name, and the bill's name and covers unless ShowDataMode hides them; in the
    ''' Table Info modes, the one value the mode asks for (the bills' amount, the time the first was opened, the covers).
    ''' </summary>
    Private Function TableText(ByVal objTable As TablePlanDetRec) As String
        Dim szCaption As String = If(objTable.Caption Is Nothing, String.Empty, CStr(objTable.Caption))
        ' The number is shown in TableNo mode, when there is no caption, or when
        ' ShowTableNoOnTablePlan is set. Table 12 captioned "Bar" gives "12 Bar", while caption
        ' "12" gives just "12".
        If ShowDataMode = eShowDataMode.TableNo OrElse szCaption.Length = 0 OrElse ShowTableNoOnTablePlan Then
            szCaption = CStr(objTable.m_lTableNo) & If(szCaption.Length > 0 AndAlso szCaption <> CStr(objTable.m_lTableNo), " " & szCaption, String.Empty)
        End If
        If ShowDataMode = eShowDataMode.eHide OrElse ShowDataMode = eShowDataMode.TableNo Then Return szCaption
        Select Case ShowDataMode
            Case eShowDataMode.eTableAmount, eShowDataMode.eTableTime, eShowDataMode.eTableGuests
                Dim dAmount As Double = 0
                ' MaxValue means no opening time was found; times left at MinValue are ignored.
                Dim dtOpened As Date = Date.MaxValue
                Dim szSymbol As String = String.Empty
                For Each objBill As cTablePlanStatusInfo In objTable.StatusInfo
                    dAmount += objBill.m_dSubTotal
                    ' The currency symbol comes from the last bill.
                    szSymbol = objBill.m_szCurrencySymbol
                    If objBill.m_dtTimeOpened > Date.MinValue AndAlso objBill.m_dtTimeOpened < dtOpened Then dtOpened = objBill.m_dtTimeOpened
                Next
                ' Two bills of 10.5 and 4 on table 12 show "12", then the symbol and "14.50" on
                ' the next line. Amounts are shown only when the table has a bill.
                If ShowDataMode = eShowDataMode.eTableAmount AndAlso objTable.StatusInfo.Count > 0 Then Return szCaption & vbLf & szSymbol & dAmount.ToString("0.00")
                If ShowDataMode = eShowDataMode.eTableTime AndAlso dtOpened < Date.MaxValue Then Return szCaption & vbLf & dtOpened.ToString("HH:mm")
                If ShowDataMode = eShowDataMode.eTableGuests AndAlso objTable.m_lCovers > 0 Then Return szCaption & vbLf & objTable.m_lCovers & " cvr"
                Return szCaption
        End Select
        Dim objInfo As cTablePlanStatusInfo = objTable.StatusInfo.Cast(Of cTablePlanStatusInfo).FirstOrDefault()
        ' Only the first bill's track name is shown.
        If objInfo IsNot Nothing AndAlso ShowTrackNameOnTablePlan AndAlso objInfo.m_szTrackDesc.Length > 0 Then szCaption &= vbLf & objInfo.m_szTrackDesc
        If objTable.CustomerName.Length > 0 Then szCaption &= vbLf & objTable.CustomerName
        If objTable.m_lCovers > 0 Then szCaption &= vbLf & objTable.m_lCovers & " cvr"
        Return szCaption
    End Function

    Protected Overrides Sub DrawControl(ByVal g As Graphics)
        ' A fully transparent BackColor is painted as white.
        g.Clear(If(Me.BackColor.A = 0, Color.White, Me.BackColor))
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim objHeader As cTablePlanHeadRec = Header(m_iCurrentLevel)
        ' The level's background is stretched to the whole control.
        If objHeader IsNot Nothing AndAlso objHeader.Image IsNot Nothing Then g.DrawImage(objHeader.Image, Me.ClientRectangle)
        ' With a spacing of 10, a dot is drawn every 50 pixels; spacings of 2 or less draw no
        ' grid.
        If ProgramMode AndAlso GridSpacing > 2 Then
            For iX As Integer = 0 To Me.ClientSize.Width Step GridSpacing * 5
                For iY As Integer = 0 To Me.ClientSize.Height Step GridSpacing * 5
                    g.FillRectangle(Brushes.Gray, iX, iY, 1, 1)
                Next
            Next
        End If
        Dim objScale As SizeF = PlanScale()
        ' Only a Nothing font name falls back to the control's font; an empty name is passed on as
        ' it is.
        Dim objFont As Font = cFonts.SharedFont(If(TableFontName, Me.Font.Name), If(TableFontSize > 0, TableFontSize, Me.Font.Size), TableFontStyle)
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            For Each objTable As TablePlanDetRec In m_arrTables
                ' Seat records exist only as data and are never drawn as tables.
                If objTable.m_lLevelNo <> m_iCurrentLevel OrElse objTable.m_bIsSeat Then Continue For
                Dim objRect As Rectangle = TableRect(objTable, objScale)
                ' Stores the rectangle drawn this pass on the table record.
                objTable.m_objRect = objRect
                ' Seats are drawn before the table so the table's fill covers any overlap.
                DrawSeats(g, objTable, objRect)
                Using objBrush As New SolidBrush(If(objTable.m_bTableDisabled, Color.Gray, StatusColour(objTable)))
                    Select Case objTable.m_TblType
                        Case TablePlanDetRec.TableType.CircleTable
                            g.FillEllipse(objBrush, objRect)
                            g.DrawEllipse(Pens.Black, objRect)
                        Case TablePlanDetRec.TableType.DiamondTable
                            ' The diamond's points are the midpoints of the rectangle's four
                            ' edges.
                            Dim arrPoints() As Point = {New Point(objRect.Left + objRect.Width \ 2, objRect.Top), New Point(objRect.Right, objRect.Top + objRect.Height \ 2),
                                                        New Point(objRect.Left + objRect.Width \ 2, objRect.Bottom), New Point(objRect.Left, objRect.Top + objRect.Height \ 2)}
                            g.FillPolygon(objBrush, arrPoints)
                            g.DrawPolygon(Pens.Black, arrPoints)
                        Case Else
                            FillRoundedRectangle(objBrush, 4, objRect, g)
                            g.DrawRectangle(Pens.Black, objRect)
                    End Select
                End Using
                If objTable.m_bHiLight OrElse objTable Is m_objSelected OrElse objTable.InTransferMode Then
                    ' A table in transfer shows a dashed orange outline, even when it is also
                    ' highlighted.
                    Using objPen As New Pen(If(objTable.InTransferMode, Color.Orange, SystemColors.Highlight), 3)
                        If objTable.InTransferMode Then objPen.DashStyle = Drawing2D.DashStyle.Dash
                        g.DrawRectangle(objPen, Rectangle.Inflate(objRect, 2, 2))
                    End Using
                End If
                ' Text colour follows the status colour's brightness, even for a disabled table
                ' filled grey.
                Using objText As New SolidBrush(If(StatusColour(objTable).GetBrightness() < 0.5, Color.White, Color.Black))
                    g.DrawString(TableText(objTable), objFont, objText, objRect, objFormat)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The seats across above and below the table and the seats down each side of it.</summary>
    Private Sub DrawSeats(ByVal g As Graphics, ByVal objTable As TablePlanDetRec, ByVal objRect As Rectangle)
        Dim iSize As Integer = SeatSize
        For iSeat As Integer = 0 To objTable.m_iSeatsAccross - 1
            ' Seats sit at the centres of equal slices. Across a 120-wide table, 3 seats centre at
            ' 20, 60 and 100, each shifted left by half a seat.
            Dim iX As Integer = objRect.Left + (iSeat * 2 + 1) * objRect.Width \ (objTable.m_iSeatsAccross * 2) - iSize \ 2
            g.FillEllipse(Brushes.LightGray, iX, objRect.Top - iSize - 2, iSize, iSize)
            g.FillEllipse(Brushes.LightGray, iX, objRect.Bottom + 2, iSize, iSize)
        Next
        For iSeat As Integer = 0 To objTable.m_iSeatsDown - 1
            Dim iY As Integer = objRect.Top + (iSeat * 2 + 1) * objRect.Height \ (objTable.m_iSeatsDown * 2) - iSize \ 2
            g.FillEllipse(Brushes.LightGray, objRect.Left - iSize - 2, iY, iSize, iSize)
            g.FillEllipse(Brushes.LightGray, objRect.Right + 2, iY, iSize, iSize)
        Next
    End Sub

    Private Function HitTable(ByVal objPoint As Point) As TablePlanDetRec
        Dim objScale As SizeF = PlanScale()
        ' Searches from the end so the table drawn last, which is on top, wins.
        For iIndex As Integer = m_arrTables.Count - 1 To 0 Step -1
            Dim objTable As TablePlanDetRec = m_arrTables(iIndex)
            If objTable.m_lLevelNo = m_iCurrentLevel AndAlso Not objTable.m_bIsSeat AndAlso TableRect(objTable, objScale).Contains(objPoint) Then Return objTable
        Next
        Return Nothing
    End Function

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        If MouseEventsDisabled Then Exit Sub
        Dim objTable As TablePlanDetRec = HitTable(e.Location)
        If objTable IsNot Nothing AndAlso Not BeepDisabled Then Sounds.KeyClick()
        ' In single-select mode every highlight is cleared, even when the click hits no table.
        If Not MultiSelectMode Then unselectALL(False)
        If objTable IsNot Nothing Then
            ' Multi-select toggles the table's highlight; single-select always sets it.
            objTable.m_bHiLight = Not (MultiSelectMode AndAlso objTable.m_bHiLight)
            ' Removing and re-adding moves a re-highlighted table to the end of the highlight
            ' order.
            m_arrHilightOrder.Remove(objTable)
            If objTable.m_bHiLight Then m_arrHilightOrder.Add(objTable)
        End If
        ' A miss stores Nothing, so clicking empty floor drops the selection.
        m_objSelected = objTable
        SafeInvalidate()
        RaiseEvent TableSelected(Me, New TablePlanEventArgs With {.Table = objTable})
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        If MouseEventsDisabled Then Exit Sub
        Dim objTable As TablePlanDetRec = HitTable(e.Location)
        If objTable IsNot Nothing Then RaiseEvent TableDoubleClicked(Me, New TablePlanEventArgs With {.Table = objTable})
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
        MyBase.OnDragEnter(e)
        ' Only text data is accepted; otherwise the effect stays None and no drop occurs.
        If e.Data.GetDataPresent(DataFormats.Text) Then e.Effect = DragDropEffects.Copy
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        MyBase.OnDragDrop(e)
        ' The drop point arrives in screen coordinates and is converted before hit testing.
        Dim objTable As TablePlanDetRec = HitTable(PointToClient(New Point(e.X, e.Y)))
        If objTable Is Nothing OrElse Not e.Data.GetDataPresent(DataFormats.Text) Then Exit Sub
        RaiseEvent OnDropData(Me, New TablePlanEventArgs With {.Table = objTable, .DataString = CStr(e.Data.GetData(DataFormats.Text))})
    End Sub
#End Region
End Class
