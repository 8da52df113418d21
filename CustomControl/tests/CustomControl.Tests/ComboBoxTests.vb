Imports CustomControl

' The controls draw through libgdiplus, which is not safe for two test classes drawing at once under Mono.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ComboBoxTests
    ' The programming screens' designers set SelectedIndex = 0 before their lists are filled.
    <Fact>
    Public Sub SelectedIndexOnAnEmptyListSelectsNothing()
        Using objCombo As New ComboBoxEx2
            objCombo.SelectedIndex = 0
            Assert.Equal(-1, objCombo.SelectedIndex)
            objCombo.Items.Add(New ComboBoxExItem("Cash", 14))
            objCombo.SelectedIndex = 0
            Assert.Equal(14, objCombo.SelectedItemData)
        End Using
    End Sub

    ' A list of enum values meets the number read back from a table, and a list of numbers meets an enum value.
    <Fact>
    Public Sub EnumValueAndItsNumberSelectTheSameItem()
        Using objCombo As New ComboBoxEx2
            objCombo.Items.Add(New ComboBoxExItem("Monday", DayOfWeek.Monday))
            objCombo.Items.Add(New ComboBoxExItem("Tuesday", DayOfWeek.Tuesday))
            objCombo.SelectedItemData = 2L
            Assert.Equal(DayOfWeek.Tuesday, objCombo.SelectedItemData)
            objCombo.Items.Clear()
            objCombo.Items.Add(New ComboBoxExItem("One", 1))
            objCombo.SelectedItemData = DayOfWeek.Monday
            Assert.Equal(0, objCombo.SelectedIndex)
        End Using
    End Sub

    ' A key's font set by name stays chosen, so that saving the key keeps its font.
    <Fact>
    Public Sub FontSetByNameIsSelected()
        Using objCombo As New FontCombo.FontComboBox
            Dim szInstalled As String = FontFamily.Families(0).Name
            objCombo.SelectedItem = szInstalled.ToUpperInvariant()
            Assert.Equal(szInstalled, objCombo.SelectedItem)
            objCombo.SelectedItem = "No Such Face"
            Assert.Equal("No Such Face", objCombo.SelectedItem)
        End Using
    End Sub

    Private Class MeasuredList
        Inherits ListBoxEx
        Public Function Measure() As Integer
            Using objBitmap As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(objBitmap)
                Dim e As New MeasureItemEventArgs(g, 0, 1)
                OnMeasureItem(e)
                Return e.ItemHeight
            End Using
        End Function
    End Class

    ' An item is as high as its lines (the highest line a column is on) with LinePadding added.
    <Fact>
    Public Sub ListItemIsAsHighAsItsLinesAndPadding()
        Using objList As New MeasuredList With {.LinePadding = 8}
            objList.AddCol(1, 1, 50, StringAlignment.Near)
            objList.AddCol(2, 2, 300, StringAlignment.Near)
            Assert.Equal(2 * objList.Font.Height + 8, objList.Measure())
        End Using
    End Sub
End Class
