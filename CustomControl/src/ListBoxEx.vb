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
