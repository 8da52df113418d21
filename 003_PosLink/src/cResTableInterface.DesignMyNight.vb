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

        ''' <summary>Reads area x of the reply's payload.areas.</summary>
        Public Sub Decode(ByVal objReader As EposDatabase.cSimpleJSONRead, ByVal x As Integer)
            m_szName = objReader.GetString("payload.areas", x, "name")
            Zone = objReader.GetString("payload.areas", x, "zone")
            m_lTableNo = objReader.GetLong("payload.areas", x, "table")
            m_iMinPeople = objReader.GetInteger("payload.areas", x, "min_people")
            m_iMaxPeople = objReader.GetInteger("payload.areas", x, "max_people")
            m_dtAvailableTime = objReader.GetDate("payload.areas", x, "time")
            m_dtBookableFrom = objReader.GetDate("payload.areas", x, "bookable_from")
        End Sub
    End Class

    ''' <summary>
    ''' A reservation-service user's labels and notes, added to the booking found for them.
    ''' </summary>
    Private Class cDesignMyNightCustomerRec
        Public m_arrLabels As ArrayList
        Public m_arrNotes As ArrayList

        ''' <summary>
        ''' Reads the user reply's payload labels and notes; notes are split into lines, empty
        ''' lines dropped, as a booking's are.
        ''' </summary>
        Public Sub Decode(ByVal objReader As EposDatabase.cSimpleJSONRead)
            Dim objLabels As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue("payload.labels")
            If objLabels IsNot Nothing Then m_arrLabels = New ArrayList(objLabels.m_arrArrayVals)
            For Each szLine As String In objReader.GetString("payload.notes").Split(ControlChars.Lf)
                If szLine.Trim.Length = 0 Then Continue For
                If m_arrNotes Is Nothing Then m_arrNotes = New ArrayList
                m_arrNotes.Add(szLine)
            Next
        End Sub
    End Class

End Class
