Public Class cLocationsRec

    Public m_szDescription As String

End Class
