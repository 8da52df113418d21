''' <summary>
''' A ListView's ListViewItemSorter: orders its items by the text of column Column (0 the item's own
''' text), as numbers when ColumnDataType is "Numeric" and as text otherwise, in SOrder's order.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Public Enum TheSortOrder
        Descending
        Ascending
    End Enum

    Public Property Column As Integer
    Public Property ColumnDataType As String
    Public Property SOrder As TheSortOrder

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim szX As String = ColumnText(x)
        Dim szY As String = ColumnText(y)
        Dim iResult As Integer
        If String.Equals(ColumnDataType, "Numeric", StringComparison.OrdinalIgnoreCase) Then
            iResult = Val(szX).CompareTo(Val(szY))
        Else
            iResult = String.Compare(szX, szY, StringComparison.CurrentCultureIgnoreCase)
        End If
        If SOrder = TheSortOrder.Descending Then Return -iResult
        Return iResult
    End Function

    ''' <summary>The item's text in Column; empty when the item has no such column.</summary>
    Private Function ColumnText(ByVal objItem As Object) As String
        Dim objListItem As ListViewItem = TryCast(objItem, ListViewItem)
        If objListItem Is Nothing OrElse Column < 0 OrElse Column >= objListItem.SubItems.Count Then Return String.Empty
        Return objListItem.SubItems(Column).Text
    End Function
End Class
