''' <summary>
''' Holds one row of the intervals table, which the cIntervalAreas cache fills through
''' InitFromDatabase, and says whether the interval's items go to a given kitchen printer or video
''' by testing that number's bit in KPFlag or KVFlag.
''' </summary>
Public Class cIntervalAreasRec

    Public m_bAddOrderNumber As Boolean
    Public m_bKPRedirect As Boolean
    Public m_bKVRedirect As Boolean
    Public m_lAreaNo As Long
    Public m_szDescription As String = String.Empty
    Public Property JournalDesc As String = String.Empty
    ''' <summary>The kitchen printers and videos the interval's items go to, a bit each (bit 1 the first).</summary>
    Public m_lKPFlag As Long
    Public m_lKVFlag As Long

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lAreaNo = objRs.LongValue("AreaNo")
        m_szDescription = objRs.StringValue("Description")
        JournalDesc = objRs.StringValue("JournalDescription")
        m_bKPRedirect = objRs.BoolValue("KPRedirect")
        m_bKVRedirect = objRs.BoolValue("KVRedirect")
        m_lKPFlag = objRs.LongValue("KPFlag")
        m_lKVFlag = objRs.LongValue("KVFlag")
        ' The order-number option is read from the AddBillNumber column.
        m_bAddOrderNumber = objRs.BoolValue("AddBillNumber")
    End Sub

    Public Function SendToKP(ByVal iKP As Integer) As Boolean
        ' BitSet's behaviour for a number of 0 or below is defined there, not here.
        Return BitSet(m_lKPFlag, iKP)
    End Function

    Public Function SendToKV(ByVal iKV As Integer) As Boolean
        Return BitSet(m_lKVFlag, iKV)
    End Function

End Class
