''' <summary>The ranges of table numbers that make up each seating area (SeatingAreaTableZones table: AreaNo, TableFrom, TableTo).</summary>
Public Class cSeatingAreaTableZones
    Inherits cRecordset

    ''' <summary>
    ''' One range of table numbers belonging to an area; an area may have several ranges, each with
    ''' its own ID.
    ''' </summary>
    Private Class cZoneRec

        Public m_lID As Long
        Public m_lAreaNo As Long
        Public m_lTableFrom As Long
        Public m_lTableTo As Long

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lID = objRs.LongValue("ID")
            m_lAreaNo = objRs.LongValue("AreaNo")
            m_lTableFrom = objRs.LongValue("TableFrom")
            m_lTableTo = objRs.LongValue("TableTo")
        End Sub

    End Class

    ''' <summary>
    ''' The cache is keyed by the range's ID, not by its area, so several ranges of one area can be
    ''' held at once.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cZoneRec)(Function() New cSeatingAreaTableZones, Function(objRec) objRec.m_lID, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("SeatingAreaTableZones")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramSeatingAreas, .Description = "Seating Area Table Zones", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "AreaNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The seating area whose ranges hold a table number, 0 when none does.</summary>
    Public Function FindZone(ByVal lTableNo As Long) As Long
        ' Both ends of a range are inclusive. With a range of 10 to 19 for area 2, tables 10 and
        ' 19 give 2, and table 20 gives 0 unless another range holds it. When ranges overlap, the
        ' first one enumerated wins, and a range whose from is above its to matches nothing.
        For Each objRec As cZoneRec In m_objCache.Items.Values
            If lTableNo >= objRec.m_lTableFrom AndAlso lTableNo <= objRec.m_lTableTo Then Return objRec.m_lAreaNo
        Next
        Return 0
    End Function

    ''' <summary>Lists an area's ranges (from, to), ItemData the range's ID.</summary>
    Public Sub InitListView(ByVal objList As CustomControl.ListBoxEx, ByVal lAreaNo As Long)
        ' The cache is cleared before Items is read here, unlike FindZone, which reads it as it
        ' stands.
        m_objCache.Clear()
        objList.Items.Clear()
        For Each objRec As cZoneRec In m_objCache.Items.Values
            If objRec.m_lAreaNo <> lAreaNo Then Continue For
            Dim objItem As New CustomControl.ListBoxEx.ListBoxExItem
            objItem.SetItem(1, 1, objRec.m_lTableFrom)
            objItem.SetItem(2, 1, objRec.m_lTableTo)
            ' The range's ID is carried in ItemData so that a listed range can be matched back to
            ' its row.
            objItem.ItemData = objRec.m_lID
            objList.Items.Add(objItem)
        Next
    End Sub

End Class
