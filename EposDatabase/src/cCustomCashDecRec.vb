''' <summary>
''' One custom cash declaration line; InitFromDatabase copies it from the recordset's current row,
''' so the caller must position the recordset first, and the fields keep their defaults until then.
''' </summary>
Public Class cCustomCashDecRec

    Public m_bEnterByValue As Boolean
    Public m_dFactor As Double
    Public m_lCustomCashNo As Long
    Public m_lMediaNo As Long
    Public m_szDescription As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lCustomCashNo = objRs.LongValue("CustomCashNo")
        m_szDescription = objRs.StringValue("Description")
        m_lMediaNo = objRs.LongValue("MediaNo")
        m_dFactor = objRs.DoubleValue("Factor")
        m_bEnterByValue = objRs.BoolValue("EnterByValue")
    End Sub

End Class
