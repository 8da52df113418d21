Partial Public Class cResTableInterface

    ''' <summary>
    ''' One area the reservation service offers for a booking: its name, zone, table, party sizes
    ''' and times.
    ''' </summary>
    Private Class cDesignMyNightAreaRec
        Public m_szName As String
        Public m_lTableNo As Long
        Public m_iMinPeople As Integer
        Public m_iMaxPeople As Integer
        Public m_dtAvailableTime As Date
        Public m_dtBookableFrom As Date
        Public Property Zone As String
    End Class

    ''' <summary>
    ''' A reservation-service user's labels and notes, added to the booking found for them.
    ''' </summary>
    Private Class cDesignMyNightCustomerRec
        Public m_arrLabels As ArrayList
        Public m_arrNotes As ArrayList
    End Class

End Class
