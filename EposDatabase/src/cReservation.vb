Public Class cReservation
    Inherits cRecordset

    Public Sub New()
        MyBase.New("Reservations")
    End Sub

End Class
