''' <summary>The table reservations this till holds itself (Reservations table).</summary>
Public Class cReservation
    Inherits cRecordset

    Public Sub New()
        MyBase.New("Reservations")
    End Sub

    ''' <summary>Opens a table's reservations of a status; True when there is one.</summary>
    Public Function FindReservation(ByVal lTableNo As Long, ByVal eStatus As cReservationRec.eStatus, ByVal bReadOnly As Boolean) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE TableNo=@p0 AND Status=@p1", bReadOnly, lTableNo, CInt(eStatus)) AndAlso Not EOF
    End Function

    ''' <summary>Opens the reservation with an ID; True when it exists.</summary>
    Public Function FindByID(ByVal lID As Long, ByVal bReadOnly As Boolean) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE ID=@p0", bReadOnly, lID) AndAlso Not EOF
    End Function

End Class
