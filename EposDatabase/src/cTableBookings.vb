''' <summary>The table bookings the till keeps (TableBookings table: one row a booking, by its BookingDate).</summary>
Public Class cTableBookings
    Inherits cRecordset

    Public Sub New()
        MyBase.New("TableBookings")
    End Sub

    ''' <summary>Drops the bookings of days before dtBusDate (at the end of day).</summary>
    Public Function Purge(ByVal dtBusDate As Date) As Boolean
        Return Query("DELETE FROM " & TableName & " WHERE BookingDate < @p0", False, dtBusDate.Date)
    End Function

End Class
