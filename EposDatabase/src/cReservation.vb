Public Class cReservation
End Class
