''' <summary>
''' Lays out receipt fields on a grid of cells where they can be picked, dragged a whole cell at a
''' time, dropped in from a tree, deleted and undone. Fields live in m_arrObjects, each placed by a
''' 1-based Col and Row and sized by MaxWidth and its double width and height flags, and are painted
''' over the zone bands held in m_arrSepBars. Mouse down picks a field with HitObject, mouse move
''' shifts it, and mouse up records a snapshot if it moved. Undo depends on m_arrSnapshots:
''' SaveNewSnapshot must run once the layout is loaded, and every later change adds an entry.
''' Double-clicking a field raises OnItemEdit.
''' </summary>
Public Class ReceiptDesign
    Inherits UserControl
    ''' <summary>
    ''' Members take implicit numbers from 0 in the order written, and FieldType values are
    ''' converted with CInt and named through this enum, so reordering changes what existing numbers
    ''' mean.
    ''' </summary>
    Public Enum eFieldType
        eChangeField
        eClerkField
        eDateField
        eHeaderInfo
        eItemCount
        eLine
        eTotalField
        eTillDesc
        eTransNo
        eText
        eTransInfo
        eQty
        eDescription
        eValue
        eTaxCurrAmount
        eTaxTotalAmount
        ePayDesc
        ePayTotalAmount
        Change
        ClerkText
        DateTime
        FooterText
        HeadingText
        ItemCount
        ItemDescrip
        ItemQty
        ItemValue
        MediaDescrip
        MediaValue
        None
        SalesTotal
        TerminalText
        TransInfoText
        TransNo
        UserText
        VatDescrip
        VatValue
    End Enum

    ''' <summary>
    ''' The constructor builds one zone bar per member in this order, and OnPaint labels bar n with
    ''' the nth name, so order and count here set the zones.
    ''' </summary>
    Public Enum eLineType
        eHeaderLine
        eTransactionInfoLine
        eItems
        eTax
        ePayments
        eFooterLine
    End Enum

    Public Class ObjectClass
        ''' <summary>The alignments a field offers, as the StringAlignment stored in Justification.</summary>
        Public Enum eJustification
            ''' <summary>
            ''' Each value equals a StringAlignment, so a cast moves it straight into Justification.
            ''' </summary>
            Left = StringAlignment.Near
            Centre = StringAlignment.Center
            Right = StringAlignment.Far
        End Enum

        Public Property Col As Object
        Public Property DataBaseID As Object
        Public Property Deleted As Boolean
        Public Property DoubleHeight As Object
        Public Property DoubleWidth As Object
        Public Property FieldType As Object
        Public Property FontStyle As Object
        Public Property Justification As StringAlignment
        Public Property LineType As Object
        Public Property MaxWidth As Object
        Public Property Orintation As Object
        Public Property Row As Object
        Private m_objText As Object
        ''' <summary>What the field shows; a text field prints all of its text, so its width follows it.</summary>
        Public Property Text As Object
            Get
                Return m_objText
            End Get
            Set(ByVal objValue As Object)
                m_objText = objValue
                ' FieldType must already be set for this to apply; for example, setting Text to
                ' "TOTAL" on an eText field gives MaxWidth 5, and Nothing or "" gives 1.
                If FieldType IsNot Nothing AndAlso CInt(FieldType) = eFieldType.eText Then MaxWidth = Math.Max(1, Convert.ToString(objValue).Length)
            End Set
        End Property
        Public Property Zone As Object

        ''' <summary>A copy of the field as it is now (the values it holds, not the objects they point to).</summary>
        Public Function Clone() As ObjectClass
            ' Snapshots rely on this copy: later assignments to the live field's properties
            ' replace references in that field only and leave the snapshot's copy as it was.
            Return CType(Me.MemberwiseClone(), ObjectClass)
        End Function
    End Class

    ''' <summary>
    ''' Carries the field being edited together with the grid size at the time the event is raised.
    ''' </summary>
    Public Class ReceiptDesignEventArgs
        Inherits EventArgs
        Public Property Item As ObjectClass
        Public Property Cols As Integer
        Public Property Rows As Integer
    End Class

    ''' <summary>
    ''' Row is the 1-based first grid row of a zone, and Height is the number of rows it spans.
    ''' </summary>
    Public Class SepBars
        Public Property Row As Integer
        Public Property Height As Integer
    End Class

    Public Event OnItemEdit(ByVal sender As Object, ByVal e As ReceiptDesignEventArgs)
    Public Event RowColsChanged(ByVal sender As Object, ByVal e As ReceiptDesignEventArgs)

    Public Property GridSpacing As Integer
    ''' <summary>
    ''' The grid defaults to 40 by 40 cells; the Cols and Rows setters keep both at least 1.
    ''' </summary>
    Private m_iCols As Integer = 40
    Private m_iRows As Integer = 40
    ''' <summary>
    ''' Paint order is list order, so later fields draw on top; HitObject searches from the end to
    ''' match.
    ''' </summary>
    Private m_arrObjects As New List(Of ObjectClass)
    Private m_arrSepBars As New List(Of SepBars)
    ''' <summary>
    ''' Each entry is a full cloned copy of the field list, and the last entry always mirrors the
    ''' current layout.
    ''' </summary>
    Private m_arrSnapshots As New List(Of List(Of ObjectClass))
    Private m_objSelected As ObjectClass
    ''' <summary>
    ''' Advanced by whole cells during a drag, so the part of a cell the pointer has moved past is
    ''' kept for the next step.
    ''' </summary>
    Private m_objDragStart As Point
    Private m_bDragged As Boolean

    ''' <summary>The layout starts with one zone per kind of line (header, transaction, items, tax, payments, footer).</summary>
    Public Sub New()
        Me.DoubleBuffered = True
        For Each eType As eLineType In [Enum].GetValues(GetType(eLineType))
            ' Zone n starts at row n*5+1 and is 5 rows high: header 1, transaction 6, items 11,
            ' tax 16, payments 21, footer 26, filling rows 1 to 30.
            m_arrSepBars.Add(New SepBars With {.Row = CInt(eType) * 5 + 1, .Height = 5})
        Next
    End Sub

    Public Property Cols As Integer
        Get
            Return m_iCols
        End Get
        Set(ByVal iValue As Integer)
            ' Clamping to 1 keeps CellSize from dividing by zero; the event is raised even when
            ' the value does not change.
            m_iCols = Math.Max(1, iValue)
            Invalidate()
            RaiseEvent RowColsChanged(Me, New ReceiptDesignEventArgs With {.Cols = m_iCols, .Rows = m_iRows})
        End Set
    End Property

    Public Property Rows As Integer
        Get
            Return m_iRows
        End Get
        Set(ByVal iValue As Integer)
            m_iRows = Math.Max(1, iValue)
            Invalidate()
            RaiseEvent RowColsChanged(Me, New ReceiptDesignEventArgs With {.Cols = m_iCols, .Rows = m_iRows})
        End Set
    End Property

    ''' <summary>
    ''' No snapshot is taken, so fields added while loading become part of the undo history only
    ''' when SaveNewSnapshot runs.
    ''' </summary>
    Public Sub AddObject(ByVal objItem As ObjectClass)
        m_arrObjects.Add(objItem)
        Invalidate()
    End Sub

    ''' <summary>Every field, deleted ones too (saving removes those).</summary>
    Public Function GetObjects() As List(Of ObjectClass)
        ' This returns the live list, but undo replaces m_arrObjects with a new list, so a
        ' reference taken earlier stops tracking the layout.
        Return m_arrObjects
    End Function

    ''' <summary>The zone bars, zone 1 first.</summary>
    Public Function GetSepObjects() As List(Of SepBars)
        Return m_arrSepBars
    End Function

    Public Sub SetSeperatorRow(ByVal iZone As Integer, ByVal iRow As Integer)
        ' iZone is 1-based; a number outside the bars is ignored, but the control is still
        ' repainted.
        If iZone >= 1 AndAlso iZone <= m_arrSepBars.Count Then m_arrSepBars(iZone - 1).Row = iRow
        Invalidate()
    End Sub

    Public Sub SetSeperatorHeight(ByVal iZone As Integer, ByVal iHeight As Integer)
        If iZone >= 1 AndAlso iZone <= m_arrSepBars.Count Then m_arrSepBars(iZone - 1).Height = iHeight
        Invalidate()
    End Sub

    ''' <summary>The layout as loaded: the first step Ctrl+Z can go back to.</summary>
    Public Sub SaveNewSnapshot()
        ' This leaves exactly one entry, which Ctrl+Z never removes because it needs more than
        ' one.
        m_arrSnapshots.Clear()
        SaveSnapshot()
    End Sub

    ''' <summary>Keeps the layout as it is now, after a change, so Ctrl+Z can go back to the one before.</summary>
    Public Sub SaveSnapshot()
        m_arrSnapshots.Add(m_arrObjects.Select(Function(o) o.Clone()).ToList())
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Control Or Keys.Z
                ' The last snapshot is the current state, so it is dropped and the one before is
                ' restored as fresh clones; for example, load, drag and then Ctrl+Z removes the
                ' drag entry and restores the loaded copy.
                If m_arrSnapshots.Count > 1 Then
                    m_arrSnapshots.RemoveAt(m_arrSnapshots.Count - 1)
                    m_arrObjects = m_arrSnapshots(m_arrSnapshots.Count - 1).Select(Function(o) o.Clone()).ToList()
                    m_objSelected = Nothing
                    Invalidate()
                End If
                ' The key is consumed even when there is nothing left to undo.
                Return True
            Case Keys.Delete
                If m_objSelected IsNot Nothing Then
                    ' The field is flagged rather than removed, so an earlier snapshot still holds
                    ' an unflagged copy that undo brings back.
                    m_objSelected.Deleted = True
                    m_objSelected = Nothing
                    SaveSnapshot()
                    Invalidate()
                End If
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private ReadOnly Property CellSize As SizeF
        Get
            ' For example, a 400 by 600 client area on a 40 by 40 grid gives cells 10 wide and 15
            ' high.
            Return New SizeF(CSng(Me.ClientSize.Width / m_iCols), CSng(Me.ClientSize.Height / m_iRows))
        End Get
    End Property

    Private Function ObjectRect(ByVal objItem As ObjectClass) As RectangleF
        Dim objCell As SizeF = CellSize
        ' The width in cells is MaxWidth, at least 1, doubled for DoubleWidth; Nothing flags count
        ' as False. For example, Col 3, Row 2, MaxWidth 5, double width and 10 by 15 cells gives x
        ' 20, y 15, width 100, height 15.
        Dim iWidth As Integer = Math.Max(1, CInt(Val(objItem.MaxWidth))) * If(CBool(If(objItem.DoubleWidth, False)), 2, 1)
        Dim iHeight As Integer = If(CBool(If(objItem.DoubleHeight, False)), 2, 1)
        Return New RectangleF((CInt(Val(objItem.Col)) - 1) * objCell.Width, (CInt(Val(objItem.Row)) - 1) * objCell.Height, iWidth * objCell.Width, iHeight * objCell.Height)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim objCell As SizeF = CellSize
        ' Bar labels drop the first character of each name, so "eHeaderLine" shows as
        ' "HeaderLine"; bars beyond the enum's length get no label.
        Dim arrNames() As String = [Enum].GetNames(GetType(eLineType))
        For iZone As Integer = 0 To m_arrSepBars.Count - 1
            Dim objBar As SepBars = m_arrSepBars(iZone)
            Dim objRect As New RectangleF(0, (objBar.Row - 1) * objCell.Height, Me.ClientSize.Width, objBar.Height * objCell.Height)
            ' Even and odd zones alternate between two fill colours so neighbouring zones stand
            ' apart.
            Using objBrush As New SolidBrush(If(iZone Mod 2 = 0, Color.FromArgb(245, 245, 245), Color.FromArgb(230, 236, 245)))
                g.FillRectangle(objBrush, objRect)
            End Using
            g.DrawLine(Pens.SteelBlue, 0, objRect.Top, Me.ClientSize.Width, objRect.Top)
            If iZone < arrNames.Length Then g.DrawString(arrNames(iZone).Substring(1), Me.Font, Brushes.SteelBlue, objRect.Right - 80, objRect.Top)
        Next
        Using objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
            For Each objItem As ObjectClass In m_arrObjects
                ' Deleted fields stay in the list for undo but are neither drawn nor hit.
                If objItem.Deleted Then Continue For
                Dim objRect As RectangleF = ObjectRect(objItem)
                g.FillRectangle(If(objItem Is m_objSelected, SystemBrushes.Highlight, Brushes.White), objRect)
                g.DrawRectangle(Pens.Gray, objRect.X, objRect.Y, objRect.Width, objRect.Height)
                objFormat.Alignment = objItem.Justification
                Dim szText As String = If(objItem.Text Is Nothing, String.Empty, CStr(objItem.Text))
                ' A field with no text shows the name of its field type as a placeholder.
                If szText.Length = 0 AndAlso objItem.FieldType IsNot Nothing Then szText = [Enum].GetName(GetType(eFieldType), CInt(objItem.FieldType))
                Dim eStyle As FontStyle = If(objItem.FontStyle Is Nothing, FontStyle.Regular, CType(CInt(objItem.FontStyle), FontStyle))
                ' Only the style comes from the field; the font family and size are the control's
                ' own.
                g.DrawString(szText, cFonts.SharedFont(Me.Font.Name, Me.Font.Size, eStyle), If(objItem Is m_objSelected, SystemBrushes.HighlightText, Brushes.Black), objRect, objFormat)
            Next
        End Using
    End Sub

    Private Function HitObject(ByVal objPoint As Point) As ObjectClass
        ' Searching backwards returns the topmost field where fields overlap.
        For iIndex As Integer = m_arrObjects.Count - 1 To 0 Step -1
            If Not m_arrObjects(iIndex).Deleted AndAlso ObjectRect(m_arrObjects(iIndex)).Contains(objPoint) Then Return m_arrObjects(iIndex)
        Next
        Return Nothing
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Taking focus lets the Ctrl+Z and Delete keys reach ProcessCmdKey.
        Me.Focus()
        ' A click on empty space clears the selection.
        m_objSelected = HitObject(e.Location)
        m_objDragStart = e.Location
        m_bDragged = False
        Invalidate()
    End Sub

    ''' <summary>Dragging a field moves it a cell at a time.</summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If e.Button <> MouseButtons.Left OrElse m_objSelected Is Nothing Then Exit Sub
        Dim objCell As SizeF = CellSize
        ' Truncation moves the field only after the pointer has crossed a full cell; with 10-pixel
        ' cells, moving 23 pixels right gives 2 columns, the start advances 20 pixels and the
        ' remaining 3 carry forward.
        Dim iCols As Integer = CInt(Math.Truncate((e.X - m_objDragStart.X) / objCell.Width))
        Dim iRows As Integer = CInt(Math.Truncate((e.Y - m_objDragStart.Y) / objCell.Height))
        If iCols = 0 AndAlso iRows = 0 Then Exit Sub
        ' The position is clamped to the grid, so a drag past an edge stops at column or row 1 or
        ' at the last one.
        m_objSelected.Col = Math.Max(1, Math.Min(m_iCols, CInt(Val(m_objSelected.Col)) + iCols))
        m_objSelected.Row = Math.Max(1, Math.Min(m_iRows, CInt(Val(m_objSelected.Row)) + iRows))
        m_objDragStart = New Point(m_objDragStart.X + CInt(iCols * objCell.Width), m_objDragStart.Y + CInt(iRows * objCell.Height))
        m_bDragged = True
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' One snapshot per drag, however many cells it moved, so a single undo reverses the whole
        ' drag.
        If m_bDragged Then SaveSnapshot()
        m_bDragged = False
    End Sub

    ''' <summary>A field dragged from the designer's tree may be dropped here.</summary>
    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
        MyBase.OnDragEnter(e)
        ' Only text data is accepted; anything else leaves the effect at None and the drop is
        ' refused.
        If e.Data.GetDataPresent(DataFormats.Text) Then e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' A field dropped from the tree (its line type, field type, justification, width, description and example,
    ''' each followed by Chr(2)) is placed at the cell where it is let go, in the zone that row is in (0 none),
    ''' showing its example; it is new, so saving adds it.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        MyBase.OnDragDrop(e)
        ' A trailing Chr(2) gives a seventh, empty part; fewer than six parts means the drop is
        ' ignored.
        Dim arrData() As String = CStr(e.Data.GetData(DataFormats.Text)).Split(Chr(2))
        If arrData.Length < 6 Then Exit Sub
        Dim objPoint As Point = PointToClient(New Point(e.X, e.Y))
        Dim objCell As SizeF = CellSize
        ' e.X and e.Y are screen coordinates, hence PointToClient; with 10-pixel cells, x 57 gives
        ' column 6. FieldType is assigned before Text, so an eText field's MaxWidth ends up as its
        ' example's length rather than arrData(3). CInt throws if any of the first three parts is
        ' not a number.
        Dim objItem As New ObjectClass With {.LineType = CInt(arrData(0)), .FieldType = CInt(arrData(1)), .Justification = CType(CInt(arrData(2)), StringAlignment),
                                             .MaxWidth = CInt(Val(arrData(3))), .Text = arrData(5), .DataBaseID = 0, .DoubleHeight = False, .DoubleWidth = False,
                                             .FontStyle = CInt(FontStyle.Regular), .Orintation = 0, .Zone = 0,
                                             .Col = Math.Max(1, Math.Min(m_iCols, CInt(Math.Truncate(objPoint.X / objCell.Width)) + 1)),
                                             .Row = Math.Max(1, Math.Min(m_iRows, CInt(Math.Truncate(objPoint.Y / objCell.Height)) + 1))}
        ' A row outside every bar keeps Zone 0, and where bars overlap the later one wins; row 12
        ' with the default bars falls in zone 3.
        For iZone As Integer = 0 To m_arrSepBars.Count - 1
            If objItem.Row >= m_arrSepBars(iZone).Row AndAlso objItem.Row < m_arrSepBars(iZone).Row + m_arrSepBars(iZone).Height Then objItem.Zone = iZone + 1
        Next
        m_arrObjects.Add(objItem)
        m_objSelected = objItem
        ' The drop is recorded so Ctrl+Z can remove the new field.
        SaveSnapshot()
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim objItem As ObjectClass = HitObject(e.Location)
        ' The handler receives the live field, not a copy, so changes it makes show in the layout
        ' directly.
        If objItem IsNot Nothing Then RaiseEvent OnItemEdit(Me, New ReceiptDesignEventArgs With {.Item = objItem, .Cols = m_iCols, .Rows = m_iRows})
    End Sub
End Class
