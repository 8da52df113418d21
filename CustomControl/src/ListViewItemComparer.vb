Public Class ListViewItemComparer
    Public Enum TheSortOrder
        Descending
        Ascending
    End Enum

    Public Property Column As Integer
    Public Property ColumnDataType As String
    Public Property SOrder As TheSortOrder
End Class
