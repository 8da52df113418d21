''' <summary>A receipt template: a row of ReceiptDesignHead (its size and its zones, Zone1Row, Zone1Height ...).</summary>
Public Class cReceiptDesignHeadRec

    Public m_lTemplateNo As Long
    Public m_lRows As Long
    Public m_lCols As Long
    ''' <summary>The row each zone starts at, zone 1 first.</summary>
    Public m_arrZoneRows() As Integer = {}
    ''' <summary>The rows each zone takes, zone 1 first.</summary>
    Public m_arrZoneHeights() As Integer = {}

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lTemplateNo = objRs.LongValue("TemplateNo")
        m_lRows = objRs.LongValue("TotalRows")
        m_lCols = objRs.LongValue("TotalCols")
        Dim arrRows As New List(Of Integer)
        Dim arrHeights As New List(Of Integer)
        For iZone As Integer = 1 To [Enum].GetValues(GetType(eReceiptDesignRec.eZone)).Length
            Dim iRow As Integer = objRs.IntValue("Zone" & iZone & "Row")
            If iRow <= 0 Then Exit For
            arrRows.Add(iRow)
            arrHeights.Add(objRs.IntValue("Zone" & iZone & "Height"))
        Next
        m_arrZoneRows = arrRows.ToArray()
        m_arrZoneHeights = arrHeights.ToArray()
    End Sub

End Class
