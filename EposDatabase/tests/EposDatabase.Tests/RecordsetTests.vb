''' <summary>The recordset the table classes inherit: a row's life, values as parameters, the schema made, a column added.</summary>
Public Class RecordsetTests
    Inherits TestDatabase

    ' A row added is found, changed in place and deleted.
    <Fact>
    Public Sub RowAddedFoundChangedAndDeleted()
        Dim objRs As New cAllergens
        Row(objRs, "Offset", 1, "Description", "Nuts")
        Assert.True(objRs.Find("Offset = 1"))
        objRs.Edit()
        objRs.SetFields("Description", "Peanuts")
        Assert.True(objRs.Update(), objRs.ErrorDescription)

        Assert.True(objRs.Find("Offset = 1"))
        Assert.Equal("Peanuts", objRs.StringValue("Description"))
        Assert.Equal(1L, objRs.GetRecordCount("Offset = 1"))
        Assert.True(objRs.DeleteALL("Offset = 1"))
        Assert.False(objRs.Find("Offset = 1"))
    End Sub

    ' Text holding quotes and SQL is written and changed as a value, never as SQL.
    <Fact>
    Public Sub TextIsWrittenAsAValue()
        Const szText As String = "Nuts'); DROP TABLE Allergens; --"
        Dim objRs As New cAllergens
        Row(objRs, "Offset", 2, "Description", "x")
        Assert.True(objRs.Find("Offset = 2"))
        objRs.SetFields("Description", szText)
        Assert.True(objRs.Update(), objRs.ErrorDescription)

        Assert.True(objRs.Find("Offset = 2"))
        Assert.Equal(szText, objRs.StringValue("Description"))
    End Sub

    ' A new database holds every table of the schema.
    <Fact>
    Public Sub NewDatabaseHoldsEveryTableOfTheSchema()
        Dim szSchema As String
        Using objReader As New IO.StreamReader(GetType(cRecordset).Assembly.GetManifestResourceStream("EposDatabase.sql"))
            szSchema = objReader.ReadToEnd
        End Using
        Dim arrHave As ArrayList = New cAllergens().GetTablesList()

        Dim arrMissing = Text.RegularExpressions.Regex.Matches(szSchema, "CREATE TABLE (\w+) \(").Cast(Of Text.RegularExpressions.Match).Select(Function(o) o.Groups(1).Value).Where(Function(s) Not arrHave.Contains(s))

        Assert.Empty(arrMissing)
    End Sub

    ' An older file whose AdjustmentWatches names its group column AdjustMentGroupNumber gets the
    ' till's AdjustMentGroupNo from the start-up check (the table exists: its columns are checked).
    <Fact>
    Public Sub StartUpCheckAddsTheColumnAnOlderFileLacks()
        Dim objRs As New cAdjustmentWatches
        Assert.True(objRs.Execute("DROP TABLE AdjustmentWatches"))
        Assert.True(objRs.Execute("CREATE TABLE AdjustmentWatches (ID INTEGER PRIMARY KEY AUTOINCREMENT, AdjustMentGroupNumber INTEGER, AdjustMentNo INTEGER, LineNum INTEGER)"))

        Assert.Equal(cRecordset.eCreateTableResult.eTableExists, objRs.CreateTable())
        Assert.True(objRs.CheckColumns(Nothing), objRs.ErrorDescription)

        Row(objRs, "AdjustMentNo", 8, "LineNum", 1, "AdjustMentGroupNo", 3, "RewardValue", 10)
    End Sub

End Class
