''' <summary>A shift of a rooms site: a row of RoomShiftNumbers (its times as "HH:mm" text).</summary>
Public Class cRoomShiftNumbersRec

    Public m_lSiteID As Long
    Public m_iShiftNumber As Integer

    Public Property Description As String = String.Empty
    Public Property StartTime As String = String.Empty
    Public Property EndTime As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lSiteID = objRs.LongValue("SiteId")
        m_iShiftNumber = objRs.IntValue("ShiftNumber")
        Description = objRs.StringValue("Description")
        StartTime = objRs.StringValue("StartTime")
        EndTime = objRs.StringValue("EndTime")
    End Sub

    ''' <summary>Whether the time of day of dtTime falls in the shift (which may run past midnight).</summary>
    Public Function InShift(ByVal dtTime As Date) As Boolean
        Dim tsStart, tsEnd As TimeSpan
        If Not TimeSpan.TryParse(StartTime, tsStart) OrElse Not TimeSpan.TryParse(EndTime, tsEnd) Then Return False
        Dim tsNow As TimeSpan = dtTime.TimeOfDay
        If tsStart <= tsEnd Then Return tsNow >= tsStart AndAlso tsNow < tsEnd
        Return tsNow >= tsStart OrElse tsNow < tsEnd
    End Function

End Class
