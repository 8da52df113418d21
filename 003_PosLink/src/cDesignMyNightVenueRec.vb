''' <summary>
''' A DesignMyNight venue's settings as the table-reservation interface keeps them.
''' </summary>
Public Class cDesignMyNightVenueRec
    Public m_szVenueGroup As String = String.Empty

    Public Class cTableRec
        Public m_iMaxCovers As Integer
        Public m_iMinCovers As Integer
        Public m_szID As String = String.Empty
        Public m_szName As String = String.Empty
        Public m_szZoneID As String = String.Empty
    End Class

End Class
