Imports CustomControl

Public Class ComboBoxEx2Tests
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
End Class
