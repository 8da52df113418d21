Public Class cTimeAttendanceRec
End Class
