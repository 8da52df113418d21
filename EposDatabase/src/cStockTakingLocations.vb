''' <summary>The stock control locations (StockTakingLocations table: Location, Description).</summary>
Public Class cStockTakingLocations
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingLocations")
    End Sub

    ''' <summary>Lists every location but szExclude (ItemData the location).</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szExclude As String)
        objCombo.Items.Clear()
        ' The query runs read-only with szExclude bound as @p0, and a Nothing exclude is passed as
        ' an empty string so the parameter still binds.
        If Query("SELECT * FROM " & TableName & " WHERE Location<>@p0 ORDER BY Location", True, If(szExclude, String.Empty)) Then
            Do While Not EOF
                Dim szLocation As String = StringValue("Location")
                Dim szDesc As String = StringValue("Description")
                ' An entry shows the code and description, or the code alone when the description
                ' is empty; location "B1" with "Bar" shows "B1 Bar", and its ItemData is "B1".
                objCombo.Items.Add(New CustomControl.ComboBoxExItem(If(szDesc.Length > 0, szLocation & " " & szDesc, szLocation), szLocation))
                MoveNext()
            Loop
        End If
        ' Close runs whether or not the query succeeded.
        Close()
    End Sub

End Class
