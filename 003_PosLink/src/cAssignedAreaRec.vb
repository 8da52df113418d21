''' <summary>
''' An area assigned to a booking.
''' </summary>
Public Class cAssignedAreaRec
    Public m_szID As String = String.Empty
    Public m_szName As String = String.Empty
    Public m_szZone As String = String.Empty
End Class
