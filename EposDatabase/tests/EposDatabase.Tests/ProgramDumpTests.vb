''' <summary>A program written as a dump for one offset, as a program is sent to another till.</summary>
Public Class ProgramDumpTests
    Inherits TestDatabase

    ' Offset 2's dump clears and brings back offset 2's rows alone: a row added since goes, offset 1 stays.
    <Fact>
    Public Sub DumpOfOneOffsetRestoresThatOffsetOnly()
        Dim objRs As New cAllergens
        Assert.True(objRs.Execute("DELETE FROM Allergens"))
        Row(objRs, "Offset", 1, "Description", "Nuts")
        Row(objRs, "Offset", 2, "Description", "Milk")
        Dim objProg As cRecordset.cProgInfo = Nothing
        For Each objItem As cRecordset.cProgInfo In objRs.ProgramInfo.Items()
            objProg = objItem
        Next
        Dim szFile As String = IO.Path.Combine(Folder, "Allergens-2.sql")
        Using objStream As New IO.FileStream(szFile, IO.FileMode.Create)
            Assert.True(objRs.CreateProgramSQL(objStream, 2, objProg), objRs.ErrorDescription)
        End Using
        Row(objRs, "Offset", 2, "Description", "Extra")

        Assert.Equal(0L, objRs.ReadDump(szFile, Nothing, Nothing, Nothing, False, Nothing, False).lErrors)
        Assert.Equal(1L, objRs.GetRecordCount("Offset = 1"))
        Assert.True(objRs.Find("Offset = 2"))
        Assert.Equal("Milk", objRs.StringValue("Description"))
        Assert.Equal(1L, objRs.GetRecordCount("Offset = 2"))
    End Sub

End Class
