''' <summary>The shifts of the rooms sites (RoomShiftNumbers table), by which room charges are posted.</summary>
Public Class cRoomShiftNumbers
    Inherits cRecordset

    Public Sub New()
        MyBase.New("RoomShiftNumbers")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRoomSiteIds, .Description = "Room Shift Numbers", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "SiteId"
    End Sub

    ''' <summary>The number of the site's shift that dtTime falls in, 0 when none.</summary>
    Public Shared Function GetShiftNo(ByVal lSiteID As Long, ByVal dtTime As Date) As Integer
        Dim objRs As New cRoomShiftNumbers
        Dim iShift As Integer = 0
        If objRs.Query("SELECT * FROM " & objRs.TableName & " WHERE SiteId=@p0", True, lSiteID) Then
            Do While Not objRs.EOF AndAlso iShift = 0
                Dim objRec As New cRoomShiftNumbersRec
                objRec.InitFromDatabase(objRs)
                If objRec.InShift(dtTime) Then iShift = objRec.m_iShiftNumber
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        Return iShift
    End Function

    Public Function DeleteAllForSiteID(ByVal lSiteID As Long) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE SiteId=@p0", False, lSiteID)
    End Function

End Class
