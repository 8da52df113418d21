Public Class cTimeAttendanceLogoffResult

    Public Enum eReturnCode
        eOK
    End Enum

End Class
