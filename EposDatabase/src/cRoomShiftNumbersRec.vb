Public Class cRoomShiftNumbersRec
End Class
