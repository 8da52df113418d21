''' <summary>The locations stock may be transferred to from each location (StockTakingTransferLocations table: FromLocation, ToLocation, Description).</summary>
Public Class cStockTakingTransferLocations
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingTransferLocations")
    End Sub

    ''' <summary>The number of rows (szField "*"), or of rows with szField set, matching szWhere (all when empty).</summary>
    Public Function Count(ByVal szField As String, ByVal szWhere As String) As Long
        If szField = "*" OrElse String.IsNullOrEmpty(szField) Then Return GetRecordCount(szWhere)
        Return GetRecordCount(If(String.IsNullOrEmpty(szWhere), String.Empty, "(" & szWhere & ") AND ") & szField & " IS NOT NULL")
    End Function

    ''' <summary>Lists the locations szFromLocation may transfer to (ItemData the location).</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szFromLocation As String)
        objCombo.Items.Clear()
        If Query("SELECT * FROM " & TableName & " WHERE FromLocation=@p0 ORDER BY ToLocation", True, szFromLocation) Then
            Do While Not EOF
                Dim szTo As String = StringValue("ToLocation")
                Dim szDesc As String = StringValue("Description")
                objCombo.Items.Add(New CustomControl.ComboBoxExItem(If(szDesc.Length > 0, szTo & " " & szDesc, szTo), szTo))
                MoveNext()
            Loop
        End If
        Close()
    End Sub

End Class
