''' <summary>The stock control sub-categories (StockTakingSubCategories table: Category, SubCat, Description).</summary>
Public Class cStockTakingSubCategories
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingSubCategories")
    End Sub

    ''' <summary>
    ''' Lists szAllText (ItemData 0) then the category's sub-categories that colInUse holds as keys
    ''' (ItemData the sub-category); one with no row is listed by number.
    ''' </summary>
    Public Sub InitCombo(ByVal lCategory As Long, ByVal colInUse As SortedList, ByVal objCombo As CustomControl.ComboBoxEx, ByVal szAllText As String)
        Dim colNames As New Dictionary(Of Long, String)
        If Query("SELECT * FROM " & TableName & " WHERE Category=@p0", True, lCategory) Then
            Do While Not EOF
                colNames(LongValue("SubCat")) = StringValue("Description")
                MoveNext()
            Loop
        End If
        Close()
        objCombo.Items.Clear()
        objCombo.Items.Add(New CustomControl.ComboBoxExItem(szAllText, 0L))
        For Each objKey As Object In colInUse.Keys
            Dim lSubCat As Long = CLng(objKey)
            Dim szName As String = Nothing
            objCombo.Items.Add(New CustomControl.ComboBoxExItem(If(colNames.TryGetValue(lSubCat, szName) AndAlso szName.Length > 0, szName, CStr(lSubCat)), lSubCat))
        Next
    End Sub

End Class
