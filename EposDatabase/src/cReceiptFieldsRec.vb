Public Class cReceiptFieldsRec

    Public m_szColWidth As String
    Public m_szDesc As String
    Public m_szExampleText As String

End Class
