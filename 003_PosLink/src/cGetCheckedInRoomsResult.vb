''' <summary>
''' Outcome of a checked-in rooms lookup: error, support flag, the chosen room and cancel.
''' </summary>
Public Class cGetCheckedInRoomsResult
    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_bSupported As Boolean
    Public m_szSelectedRoom As String = String.Empty
    Public m_bUserCanceled As Boolean
End Class
