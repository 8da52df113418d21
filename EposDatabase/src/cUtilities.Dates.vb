''' <summary>
''' Dates and times: building them from their parts and writing them as the till shows them
''' (day/month/year, 24-hour clock). A time held as a number is HHMMSS: 173000 is 17:30:00.
''' </summary>
Partial Public Class cUtilities

    ''' <summary>The date from its parts; Date.MinValue when the parts make no date.</summary>
    Public Shared Function MakeDate(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, Optional ByVal iHour As Integer = 0, Optional ByVal iMinute As Integer = 0, Optional ByVal iSecond As Integer = 0) As Date
        Try
            Return New Date(iYear, iMonth, iDay, iHour, iMinute, iSecond)
        Catch ex As ArgumentOutOfRangeException
            Return Date.MinValue
        End Try
    End Function

    ''' <summary>The day as "dd/MM/yyyy".</summary>
    Public Shared Function MakeDate(ByVal dtDate As Date) As String
        Return FormatDate(dtDate)
    End Function

    Public Shared Function FormatDate(ByVal dtDate As Date) As String
        Return dtDate.ToString("dd/MM/yyyy", m_objInvariant)
    End Function

    Public Shared Function FormatDate(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As String
        Return FormatDate(MakeDate(iDay, iMonth, iYear))
    End Function

    ''' <summary>The day as "dd/MM/yyyy" (b4DigitYear False: "dd/MM/yy") with the separator given.</summary>
    Public Shared Function FormatDateString(ByVal dtDate As Date, Optional ByVal b4DigitYear As Boolean = True, Optional ByVal szSeparator As String = "/") As String
        Return dtDate.ToString("dd'" & szSeparator & "'MM'" & szSeparator & "'" & If(b4DigitYear, "yyyy", "yy"), m_objInvariant)
    End Function

    Public Shared Function FormatLongDateString(ByVal dtDate As Date) As String
        Return dtDate.ToString("dddd d MMMM yyyy", m_objInvariant)
    End Function

    Public Shared Function Make2DigitYear(ByVal dtDate As Date) As String
        Return FormatDateString(dtDate, False, "/")
    End Function

    ''' <summary>"dd/MM/yyyy HH:mm".</summary>
    Public Shared Function FormatDateTime(ByVal dtDate As Date) As String
        Return FormatDate(dtDate) & " " & MakeShortTime(dtDate)
    End Function

    Public Shared Function FormatDateTime(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMinute As Integer, ByVal iSecond As Integer) As String
        Return FormatDateTime(MakeDate(iDay, iMonth, iYear, iHour, iMinute, iSecond))
    End Function

    ''' <summary>"dd/MM/yyyy HH:mm:ss".</summary>
    Public Shared Function MakeDateTimeString(ByVal dtDate As Date) As String
        Return FormatDate(dtDate) & " " & FormatTime(dtDate, True)
    End Function

    ''' <summary>"yyyyMMdd", as file and folder names take it.</summary>
    Public Shared Function MakeDateString(ByVal dtDate As Date) As String
        Return dtDate.ToString("yyyyMMdd", m_objInvariant)
    End Function

    ''' <summary>"HHmmss", as file names take it.</summary>
    Public Shared Function MakeTimeString(ByVal dtDate As Date) As String
        Return dtDate.ToString("HHmmss", m_objInvariant)
    End Function

    Public Shared Function MakeTimeString(ByVal iHour As Integer, ByVal iMinute As Integer) As String
        Return iHour.ToString("00") & ":" & iMinute.ToString("00")
    End Function

    ''' <summary>"HH:mm", or with bSeconds "HH:mm:ss".</summary>
    Public Shared Function FormatTime(ByVal dtDate As Date, ByVal bSeconds As Boolean) As String
        Return dtDate.ToString(If(bSeconds, "HH:mm:ss", "HH:mm"), m_objInvariant)
    End Function

    Public Shared Function FormatTime(ByVal iHour As Integer, ByVal iMinute As Integer) As String
        Return MakeTimeString(iHour, iMinute)
    End Function

    ''' <summary>A time held as HHMMSS, as "HH:mm".</summary>
    Public Shared Function FormatTime(ByVal iTime As Integer) As String
        Return MakeTimeString(iTime \ 10000, (iTime \ 100) Mod 100)
    End Function

    Public Shared Function FormatTimeString(ByVal dtDate As Date, ByVal bSeconds As Boolean) As String
        Return FormatTime(dtDate, bSeconds)
    End Function

    Public Shared Function MakeTime(ByVal dtDate As Date, ByVal bSeconds As Boolean) As String
        Return FormatTime(dtDate, bSeconds)
    End Function

    Public Shared Function MakeShortTime(ByVal dtDate As Date) As String
        Return FormatTime(dtDate, False)
    End Function

    ''' <summary>The length of time between the two as "H:mm".</summary>
    Public Shared Function FormatTimePeriod(ByVal dtStart As Date, ByVal dtEnd As Date) As String
        Dim objSpan As TimeSpan = dtEnd - dtStart
        If objSpan.Ticks < 0 Then objSpan = TimeSpan.Zero
        Return CInt(Math.Floor(objSpan.TotalHours)) & ":" & objSpan.Minutes.ToString("00")
    End Function

    ''' <summary>A number of seconds in words: 150 gives "2 Minutes 30 Seconds".</summary>
    Public Shared Function TimeFromSeconds(ByVal lSeconds As Long) As String
        Dim objSpan As TimeSpan = TimeSpan.FromSeconds(Math.Max(0, lSeconds))
        Dim arrParts As New List(Of String)
        If CInt(Math.Floor(objSpan.TotalHours)) > 0 Then arrParts.Add(CInt(Math.Floor(objSpan.TotalHours)) & If(objSpan.TotalHours >= 2, " Hours", " Hour"))
        If objSpan.Minutes > 0 Then arrParts.Add(objSpan.Minutes & If(objSpan.Minutes = 1, " Minute", " Minutes"))
        If objSpan.Seconds > 0 OrElse arrParts.Count = 0 Then arrParts.Add(objSpan.Seconds & If(objSpan.Seconds = 1, " Second", " Seconds"))
        Return String.Join(" ", arrParts)
    End Function

    ''' <summary>An ISO 8601 time with its zone, as fiscal services take it: "2024-03-13T15:04:05.000+00:00".</summary>
    Public Shared Function FiscalDateTimeString(ByVal dtDate As Date) As String
        Return dtDate.ToString("yyyy-MM-ddTHH:mm:ss.fffzzz", m_objInvariant)
    End Function

    Public Shared Function DateFromTicks(ByVal lTicks As Long) As Date
        If lTicks < Date.MinValue.Ticks OrElse lTicks > Date.MaxValue.Ticks Then Return Date.MinValue
        Return New Date(lTicks)
    End Function

    ''' <summary>The date, or today where it lies outside what a date picker can show (an unset date).</summary>
    Public Shared Function FixDate(ByVal dtDate As Date) As Date
        If dtDate < DateTimePicker.MinimumDateTime OrElse dtDate > DateTimePicker.MaximumDateTime Then Return Date.Today
        Return dtDate
    End Function

    ''' <summary>The time to the minute below: 15:04:59 gives 15:04:00.</summary>
    Public Shared Function RoundDownTime(ByVal dtDate As Date) As Date
        Return New Date(dtDate.Year, dtDate.Month, dtDate.Day, dtDate.Hour, dtDate.Minute, 0, dtDate.Kind)
    End Function

    ''' <summary>The day at the time in the text ("15:04" or "3:04 PM").</summary>
    Public Shared Function MakeDateFromTimeString(ByVal dtDate As Date, ByVal szTime As String) As Date
        Return StringToTime(dtDate, szTime)
    End Function

    ''' <summary>A "yyMMdd" date: "240313" gives 13 Mar 2024; Date.MinValue when unreadable.</summary>
    Public Shared Function StringToDateYYMMDD(ByVal szDate As String) As Date
        Dim dtRet As Date
        If Date.TryParseExact(Trim(StringtoString(szDate)), "yyMMdd", m_objInvariant, Globalization.DateTimeStyles.None, dtRet) Then Return dtRet
        Return Date.MinValue
    End Function

    ''' <summary>True when the card's expiry day is before today.</summary>
    Public Shared Function Expired(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As Boolean
        Return MakeDate(iDay, iMonth, iYear) < Date.Today
    End Function

    ''' <summary>True when the day of dtDate falls between the days of dtFrom and dtTo, both included.</summary>
    Public Shared Function DateRangeValid(ByVal dtDate As Date, ByVal dtFrom As Date, ByVal dtTo As Date) As Boolean
        Return dtDate.Date >= dtFrom.Date AndAlso dtDate.Date <= dtTo.Date
    End Function

    ''' <summary>True when today falls between the two days, both included.</summary>
    Public Shared Function inDateRange(ByVal dtFrom As Date, ByVal dtTo As Date) As Boolean
        Return DateRangeValid(Date.Now, dtFrom, dtTo)
    End Function

    ''' <summary>
    ''' True when the time now (HHMMSS) falls between the two times, both included; a range past
    ''' midnight (22:00 to 02:00) wraps.
    ''' </summary>
    Public Shared Function inTimeRange(ByVal iFrom As Integer, ByVal iTo As Integer) As Boolean
        Dim iNow As Integer = Date.Now.Hour * 10000 + Date.Now.Minute * 100 + Date.Now.Second
        If iFrom <= iTo Then Return iNow >= iFrom AndAlso iNow <= iTo
        Return iNow >= iFrom OrElse iNow <= iTo
    End Function

End Class
