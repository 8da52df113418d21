''' <summary>
''' A DesignMyNight venue's settings as the table-reservation interface keeps them.
''' </summary>
Public Class cDesignMyNightVenueRec

    Public Class cTableRec
    End Class

End Class
