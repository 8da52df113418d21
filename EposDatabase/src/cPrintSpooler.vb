Public Class cPrintSpooler
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PrintSpooler")
    End Sub

    ' How long a spooled report is kept for reprinting.
    Private Const KEEP_DAYS As Integer = 7

    ''' <summary>Deletes the spooled reports older than KEEP_DAYS days: their files under SpooledFiles and their rows.</summary>
    Public Function DeleteOldFiles(ByVal szAppPath As String) As Boolean
        Dim dtBefore As Date = Date.Now.AddDays(-KEEP_DAYS)
        If Query("SELECT * FROM " & TableName & " WHERE ReportDateTime<@p0", True, dtBefore) Then
            Do While Not EOF
                cUtilities.DeleteFile(System.IO.Path.Combine(szAppPath, "SpooledFiles", StringValue("ReportFileName") & ".Bin"))
                MoveNext()
            Loop
        End If
        Close()
        Return Query("DELETE FROM " & TableName & " WHERE ReportDateTime<@p0", False, dtBefore)
    End Function

End Class
