''' <summary>The machine's time zone.</summary>
Public Class cTimeZoneInfo

    ''' <summary>Whether dtDate falls in daylight saving time where the till is.</summary>
    Public Shared Function IsDaylightSavingTime(ByVal dtDate As Date) As Boolean
        Return TimeZoneInfo.Local.IsDaylightSavingTime(dtDate)
    End Function

End Class
