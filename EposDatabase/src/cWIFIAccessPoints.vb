''' <summary>The WiFi access points the till may join (WIFIAccessPoints table: Offset, SSID, Password, Threshold).</summary>
Public Class cWIFIAccessPoints
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WIFIAccessPoints")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramWIFIAccessPoints, .Description = "WIFI Access Points", .SetupForm = "frmWIFIAccessPoints", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>Deletes the current row (an access point); False when there is none.</summary>
    Public Function Delete() As Boolean
        If EOF Then Return False
        Return Query("DELETE FROM " & TableName & " WHERE Offset=@p0", False, LongValue("Offset"))
    End Function

End Class
