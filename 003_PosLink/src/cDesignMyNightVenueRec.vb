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

    Private ReadOnly m_arrTables As New List(Of cTableRec)

    ''' <summary>
    ''' Reads the venue reply: its group (payload.venue.venue_group) and its tables
    ''' (payload.venue.tables: _id, name, zone, min_covers, max_covers).
    ''' </summary>
    Public Sub Decode(ByVal objReader As EposDatabase.cSimpleJSONRead)
        m_szVenueGroup = objReader.GetString("payload.venue.venue_group")
        m_arrTables.Clear()
        Dim objTables As EposDatabase.cSimpleJSONRead.cFieldRec = objReader.GetValue("payload.venue.tables")
        If objTables Is Nothing Then Exit Sub
        For x As Integer = 0 To objTables.m_iMaxArray
            m_arrTables.Add(New cTableRec With {
                .m_szID = objReader.GetString("payload.venue.tables", x, "_id"),
                .m_szName = objReader.GetString("payload.venue.tables", x, "name"),
                .m_szZoneID = objReader.GetString("payload.venue.tables", x, "zone"),
                .m_iMinCovers = objReader.GetInteger("payload.venue.tables", x, "min_covers"),
                .m_iMaxCovers = objReader.GetInteger("payload.venue.tables", x, "max_covers")})
        Next
    End Sub

    ''' <summary>The table of that name (case aside), or Nothing.</summary>
    Public Function GetTableRec(ByVal szName As String) As cTableRec
        Return m_arrTables.Find(Function(t) String.Equals(t.m_szName, szName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The table with that reference (its ID), or Nothing.</summary>
    Public Function GetTableRecFromRef(ByVal szRef As String) As cTableRec
        If String.IsNullOrEmpty(szRef) Then Return Nothing
        Return m_arrTables.Find(Function(t) t.m_szID = szRef)
    End Function

    ''' <summary>The table by name, else by reference.</summary>
    Public Function GetTableRecNameOrRef(ByVal szName As String, ByVal szRef As String) As cTableRec
        Return If(GetTableRec(szName), GetTableRecFromRef(szRef))
    End Function

End Class
