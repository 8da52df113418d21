Public Class cReservation
    Inherits cRecordset
End Class
