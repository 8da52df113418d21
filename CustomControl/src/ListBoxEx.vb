Public Class ListBoxEx
    Inherits ListBox
    Public Class ListBoxExItem
        Public Property ItemData As Object
        Private m_objCells As New Dictionary(Of Long, Object)

        Public Sub SetItem(ByVal iCol As Integer, ByVal iLine As Integer, ByVal objValue As Object)
            m_objCells(CLng(iCol) * 1000L + iLine) = objValue
        End Sub

        Public Function Item(ByVal iCol As Integer, ByVal iLine As Integer) As Object
            Dim objValue As Object = Nothing
            If m_objCells.TryGetValue(CLng(iCol) * 1000L + iLine, objValue) Then Return objValue
            Return String.Empty
        End Function

        ''' <summary>The first line of the first column, which the list shows when it is not owner drawn.</summary>
        Public Overrides Function ToString() As String
            Return CStr(Item(1, 1))
        End Function
    End Class

    Public Property HilightForeColour As Color
    Public Property LinePadding As Integer
    Public Property MultiSelectMode As Boolean
    Public Property ThemeColour As Color
    Public Sub New()
    End Sub

    Public Sub New(ByVal objContainer As System.ComponentModel.IContainer)
        Me.New()
        objContainer.Add(Me)
    End Sub

    ''' <summary>One column: its position, width and alignment.</summary>
    Public Class cColumn
        Public m_iCol As Integer
        Public m_iLine As Integer
        Public m_iWidth As Integer
        Public m_eAlign As StringAlignment
    End Class

    Private m_arrCols As New ArrayList

    Public Sub AddCol(ByVal iCol As Integer, ByVal iLine As Integer, ByVal iWidth As Integer, ByVal eAlign As StringAlignment)
        Dim objCol As New cColumn
        objCol.m_iCol = iCol
        objCol.m_iLine = iLine
        objCol.m_iWidth = iWidth
        objCol.m_eAlign = eAlign
        m_arrCols.Add(objCol)
        Me.Invalidate()
    End Sub

    ''' <summary>The lines an item takes: the highest line a column is on (one when no column is set).</summary>
    Private ReadOnly Property LinesPerItem As Integer
        Get
            Dim iLines As Integer = 1
            For Each objCol As cColumn In m_arrCols
                iLines = Math.Max(iLines, objCol.m_iLine)
            Next
            Return iLines
        End Get
    End Property

    ''' <summary>An item is a line of the list's font for each of its lines, with LinePadding added.</summary>
    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        MyBase.OnMeasureItem(e)
        e.ItemHeight = Math.Min(255, LinesPerItem * Me.Font.Height + Math.Max(0, LinePadding))
    End Sub

    ''' <summary>
    ''' Draws an item: each column's cell in its width on its line (the item's text when no column
    ''' is set); a selected item in ThemeColour (the system's highlight when none) with HilightForeColour.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        MyBase.OnDrawItem(e)
        If e.Index < 0 OrElse e.Index >= Me.Items.Count Then Exit Sub
        Dim bSelected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected
        Dim objBack As Color = If(bSelected, If(ThemeColour.IsEmpty, SystemColors.Highlight, ThemeColour), Me.BackColor)
        Dim objFore As Color = If(bSelected, If(HilightForeColour.IsEmpty, SystemColors.HighlightText, HilightForeColour), Me.ForeColor)
        Using objBrush As New SolidBrush(objBack), objText As New SolidBrush(objFore),
              objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
            e.Graphics.FillRectangle(objBrush, e.Bounds)
            Dim iTop As Integer = e.Bounds.Top + Math.Max(0, LinePadding) \ 2
            Dim objItem As ListBoxExItem = TryCast(Me.Items(e.Index), ListBoxExItem)
            If objItem Is Nothing OrElse m_arrCols.Count = 0 Then
                e.Graphics.DrawString(Me.GetItemText(Me.Items(e.Index)), Me.Font, objText, New Rectangle(e.Bounds.Left, iTop, e.Bounds.Width, Me.Font.Height), objFormat)
            Else
                Dim objLefts As New Dictionary(Of Integer, Integer)
                For Each objCol As cColumn In m_arrCols
                    Dim iLeft As Integer = e.Bounds.Left
                    If objLefts.ContainsKey(objCol.m_iLine) Then iLeft = objLefts(objCol.m_iLine)
                    objFormat.Alignment = objCol.m_eAlign
                    e.Graphics.DrawString(Convert.ToString(objItem.Item(objCol.m_iCol, objCol.m_iLine)), Me.Font, objText,
                                          New Rectangle(iLeft, iTop + (Math.Max(1, objCol.m_iLine) - 1) * Me.Font.Height, objCol.m_iWidth, Me.Font.Height), objFormat)
                    objLefts(objCol.m_iLine) = iLeft + objCol.m_iWidth
                Next
            End If
        End Using
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>The value in a cell of the item at row lRow (0 = the first item).</summary>
    Public Function ItemValue(ByVal lRow As Long, ByVal iCol As Integer, ByVal iLine As Integer) As Object
        If lRow < 0 OrElse lRow >= Me.Items.Count Then Return String.Empty
        Dim objItem As ListBoxExItem = TryCast(Me.Items(CInt(lRow)), ListBoxExItem)
        If objItem Is Nothing Then Return String.Empty
        Return objItem.Item(iCol, iLine)
    End Function

    ''' <summary>The ItemData of the selected item; setting it selects the item that carries it.</summary>
    Public Property SelectedItemData As Object
        Get
            Dim objItem As ListBoxExItem = TryCast(Me.SelectedItem, ListBoxExItem)
            If objItem Is Nothing Then Return Nothing
            Return objItem.ItemData
        End Get
        Set(ByVal value As Object)
            For iLoop As Integer = 0 To Me.Items.Count - 1
                Dim objItem As ListBoxExItem = TryCast(Me.Items(iLoop), ListBoxExItem)
                If objItem IsNot Nothing AndAlso objItem.ItemData IsNot Nothing AndAlso value IsNot Nothing AndAlso objItem.ItemData.ToString() = value.ToString() Then
                    Me.SelectedIndex = iLoop
                    Exit Property
                End If
            Next
            Me.SelectedIndex = -1
        End Set
    End Property
End Class
