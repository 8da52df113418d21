''' <summary>
''' The answer to clocking a clerk off by the record's database ID.
''' </summary>
Public Class cTimeAttendanceLogoffResult

    Public Enum eReturnCode
        eOK = 0
        eError = 1
    End Enum

    Public ReturnCode As eReturnCode = eReturnCode.eError

End Class
