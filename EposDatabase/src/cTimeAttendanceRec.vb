Public Class cTimeAttendanceRec

    Public m_bCommsError As Boolean
    Public m_bUpdated As Boolean
    Public m_bWasNotClockedOFF As Boolean
    Public m_dtTimeOff As Date
    Public m_dtTimeOn As Date
    Public m_iOnEcr As Integer
    Public m_lClerkID As Long
    Public m_lDataBaseID As Long
    Public m_lJobCode As Long
    Public m_lSession As Long
    Public m_szEmployeeCode As String
    Public m_szEmployeeName As String

    Public Enum eLogonLogOffType
        eClockedOff
        eClockedOn
        eError
        eLogOff
        eLogon
    End Enum

End Class
