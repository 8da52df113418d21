Public Class RecordsetFieldTests
    Inherits TestDatabase

    ' The adjustments screen for a new adjustment reads its fields after a Find that found no row,
    ' into numbers and flags: with no current row a field is Nothing, which reads as 0.
    <Fact>
    Public Sub AFieldWithNoCurrentRowReadsAsNothing()
        Dim objRs As New cAdjustments
        objRs.Find("AdjustMentNo = 999", False)
        Assert.True(objRs.EOF)
        Assert.Null(objRs.Fields("Flags1"))
        Dim lFlags As Long = objRs.Fields("Flags1")
        Assert.Equal(0L, lFlags)
        objRs.Close()
    End Sub
End Class
