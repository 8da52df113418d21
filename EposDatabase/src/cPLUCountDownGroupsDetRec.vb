Public Class cPLUCountDownGroupsDetRec

    Public m_lOffset As Long
    Public m_lPluNo As Long

End Class
