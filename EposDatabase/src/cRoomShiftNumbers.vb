Public Class cRoomShiftNumbers
    Inherits cRecordset
End Class
