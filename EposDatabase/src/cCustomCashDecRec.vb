Public Class cCustomCashDecRec

    Public m_bEnterByValue As Boolean
    Public m_dFactor As Double
    Public m_lCustomCashNo As Long
    Public m_lMediaNo As Long
    Public m_szDescription As String

End Class
