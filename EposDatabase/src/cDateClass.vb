''' <summary>A date and time held as its parts, each set on its own (as a record is read field by field).</summary>
Public Class cDateClass

    Public Property Day As Integer
    Public Property Month As Integer
    Public Property Year As Integer
    Public Property Hour As Integer
    Public Property Minute As Integer
    Public Property Second As Integer

    Public Sub InitFromDate(ByVal dtDate As Date)
        Day = dtDate.Day
        Month = dtDate.Month
        Year = dtDate.Year
        Hour = dtDate.Hour
        Minute = dtDate.Minute
        Second = dtDate.Second
    End Sub

    ''' <summary>The parts as a Date; Date.MinValue when they make no date.</summary>
    Public Function MakeDate() As Date
        Try
            Return New Date(Year, Month, Day, Hour, Minute, Second)
        Catch ex As ArgumentOutOfRangeException
            Return Date.MinValue
        End Try
    End Function

End Class
