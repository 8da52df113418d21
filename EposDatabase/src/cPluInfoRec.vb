Public Class cPluInfoRec

    Public m_szPluImage As String
    Public m_szPluNotes As String

End Class
