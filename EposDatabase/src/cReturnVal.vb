Public Class cReturnVal

    Public m_bOK As Boolean

End Class
