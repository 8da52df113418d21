Public Class cTimeAttendanceLogoffResult

    Public Enum eReturnCode
        eOK = 0
    End Enum

End Class
