''' <summary>
''' A list item that holds values in numbered columns plus two free data slots; the two-argument
''' constructor puts its text in column 1. SetItem overwrites a column, and Item reads one back,
''' giving an empty string for a column never set. ToString shows the ToStringCol column, or column
''' 1 when ToStringCol is zero or less, so that column's text is what a list shows for the item.
''' </summary>
Public Class ComboBoxExItem
    Public Property ItemData As Object
    Public Property ItemData2 As Object
    Public Property ToStringCol As Integer
    Private m_objCols As New Dictionary(Of Integer, Object)

    Public Sub New()
    End Sub

    Public Sub New(ByVal szText As String, ByVal objItemData As Object)
        SetItem(1, szText)
        ItemData = objItemData
    End Sub

    Public Sub SetItem(ByVal iCol As Integer, ByVal objValue As Object)
        m_objCols(iCol) = objValue
    End Sub

    Public Function Item(ByVal iCol As Integer) As Object
        Dim objValue As Object = Nothing
        If m_objCols.TryGetValue(iCol, objValue) Then Return objValue
        Return String.Empty
    End Function

    ''' <summary>The text shown for the item: the column named by ToStringCol, else the first.</summary>
    Public Overrides Function ToString() As String
        Dim objValue As Object = Item(If(ToStringCol > 0, ToStringCol, 1))
        If objValue Is Nothing Then Return String.Empty
        Return objValue.ToString()
    End Function
End Class
