Public Class cRoomShiftNumbers
End Class
