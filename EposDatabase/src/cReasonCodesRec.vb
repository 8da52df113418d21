Public Class cReasonCodesRec

    Public m_bDisabled As Boolean
    Public m_lCodeNo As Long

End Class
