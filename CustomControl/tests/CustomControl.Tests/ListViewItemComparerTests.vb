Imports CustomControl

Public Class ListViewItemComparerTests
    ' The keyboard setup screens sort their item list by a heading pressed: column 0 by number, the rest as text.
    <Fact>
    Public Sub SortsAListViewByItsColumnTypeAndOrder()
        Using objList As New ListView
            objList.CreateControl() ' a ListView sorts once it has its window, as on a screen
            For Each arrRow As String() In {({"10", "Tea"}), ({"9", "Cake"}), ({"100", "Coffee"})}
                objList.Items.Add(New ListViewItem(arrRow))
            Next
            Dim objSorter As New ListViewItemComparer With {.Column = 0, .ColumnDataType = "Numeric", .SOrder = ListViewItemComparer.TheSortOrder.Ascending}
            objList.ListViewItemSorter = objSorter
            objList.Sort()
            Assert.Equal({"9", "10", "100"}, objList.Items.Cast(Of ListViewItem).Select(Function(o) o.Text))

            objSorter.Column = 1
            objSorter.ColumnDataType = "String"
            objSorter.SOrder = ListViewItemComparer.TheSortOrder.Descending
            objList.Sort()
            Assert.Equal({"Tea", "Coffee", "Cake"}, objList.Items.Cast(Of ListViewItem).Select(Function(o) o.SubItems(1).Text))
        End Using
    End Sub
End Class
