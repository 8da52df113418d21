''' <summary>A timed event: a row of TimedEvents, active each day between its start and end times.</summary>
Public Class cTimedEventRec

    Public Enum eEventTypes
        AgeEvery
        AgeOverride
        eKPKvConsolidation
        ePLU
        eSchCashFloat
        eSchDayEnd
        eTimedDisablePLU
        GlobalPriceLevel
        RefusalCounter
        SelectPriceLevel
        SetPriceByDefault
    End Enum

    Public m_lEventNo As Long
    Public m_eEventType As eEventTypes
    Public m_Description As String = String.Empty
    ''' <summary>What the event applies to or sets (a price level, an age, a PLU group ...), by its type.</summary>
    Public m_Offset1 As Long
    Public m_Offset2 As Long
    Public m_dtStartTime As Date
    Public m_dtEndTime As Date

    ''' <summary>The business date on which the event is switched off (none when it is an earlier date).</summary>
    Public Property DisableOnBusDay As Date

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lEventNo = rst.LongValue("EventNo")
        m_eEventType = CType(rst.IntValue("EventType"), eEventTypes)
        m_Description = rst.StringValue("Description")
        m_Offset1 = rst.LongValue("Offset1")
        m_Offset2 = rst.LongValue("Offset2")
        m_dtStartTime = rst.DateValue("StartTime")
        m_dtEndTime = rst.DateValue("EndTime")
        DisableOnBusDay = rst.DateValue("DisableOnBusDay")
    End Sub

    ''' <summary>Whether the time of day of dtNow falls in the event's times (which may run past midnight).</summary>
    Public Function InTime(ByVal dtNow As Date) As Boolean
        Dim tsNow As TimeSpan = dtNow.TimeOfDay
        Dim tsStart As TimeSpan = m_dtStartTime.TimeOfDay
        Dim tsEnd As TimeSpan = m_dtEndTime.TimeOfDay
        If tsStart <= tsEnd Then Return tsNow >= tsStart AndAlso tsNow <= tsEnd
        Return tsNow >= tsStart OrElse tsNow <= tsEnd
    End Function

End Class
