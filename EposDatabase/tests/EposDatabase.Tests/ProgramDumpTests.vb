''' <summary>A program written as a dump for one offset, as a program is sent to another till.</summary>
Public Class ProgramDumpTests
    Inherits TestDatabase

    ' Offset 2's dump clears and brings back offset 2's rows alone: a row added since goes, offset 1 stays.
    <Fact>
    Public Sub DumpOfOneOffsetRestoresThatOffsetOnly()
        Dim objRs As New cDietaryRequirements
        Assert.True(objRs.Execute("DELETE FROM DietaryRequirements"))
        Row(objRs, "Offset", 1, "Description", "Vegan")
        Row(objRs, "Offset", 2, "Description", "Halal")
        Dim objProg As cRecordset.cProgInfo = Nothing
        For Each objItem As cRecordset.cProgInfo In objRs.ProgramInfo.Items()
            objProg = objItem
        Next
        Dim szFile As String = IO.Path.Combine(Folder, "DietaryRequirements-2.sql")
        Using objStream As New IO.FileStream(szFile, IO.FileMode.Create)
            Assert.True(objRs.CreateProgramSQL(objStream, 2, objProg), objRs.ErrorDescription)
        End Using
        Row(objRs, "Offset", 2, "Description", "Extra")

        Assert.Equal(0L, objRs.ReadDump(szFile, Nothing, Nothing, Nothing, False, Nothing, False).lErrors)
        Dim arrRows As New List(Of String)
        Assert.True(objRs.Open("SELECT Offset, Description FROM DietaryRequirements ORDER BY Offset", True))
        Do While Not objRs.EOF
            arrRows.Add(objRs.LongValue("Offset") & " " & objRs.StringValue("Description"))
            objRs.MoveNext()
        Loop
        Assert.Equal({"1 Vegan", "2 Halal"}, arrRows)
    End Sub

End Class
