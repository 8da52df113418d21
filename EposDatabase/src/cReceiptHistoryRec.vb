Public Class cReceiptHistoryRec

    Public m_dtSaleDate As Date
    Public m_iGotFromTerminal As Integer
    Public m_iPrintCount As Integer
    Public m_lID As Long
    Public m_lTransPos As Long
    Public m_szFileName As String
    Public m_szTransGUID As String

End Class
