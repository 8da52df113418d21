Public Class cIntervalAreasRec

    Public m_bAddOrderNumber As Boolean
    Public m_bKPRedirect As Boolean
    Public m_bKVRedirect As Boolean
    Public m_lAreaNo As Long

End Class
