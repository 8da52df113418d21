Public Class cTimeAttendanceRec

    Public Enum eLogonLogOffType
        eClockedOff
        eClockedOn
        eError
        eLogOff
        eLogon
    End Enum

End Class
