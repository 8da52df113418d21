Public Class cTableBookings
End Class
