' Result holder: JSON text, an error flag and message, and a track type with its offset.
Imports EposDatabase.cTransaction

Public Class ProcessKioskOrderProcResult
    Public m_szJSON As String = String.Empty
    Public m_bError As Boolean = False
    Public m_szError As String = String.Empty
    Public m_eTrackType As eTrackType
    Public m_lTrackOffset As Long
End Class
