''' <summary>One receipt of the receipt history: the sale (its GUID and bill) and when it was made.</summary>
Public Class cReceiptHistoryRec

    Public m_dtSaleDate As Date
    Public m_iGotFromTerminal As Integer
    Public m_iPrintCount As Integer
    Public m_lID As Long
    Public m_lTransPos As Long
    Public m_szFileName As String = String.Empty
    Public m_szTransGUID As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lID = objRs.LongValue("ID")
        m_dtSaleDate = objRs.DateValue("SaleDate")
        m_iPrintCount = objRs.IntValue("PrintCount")
        m_lTransPos = objRs.LongValue("TransPos")
        m_szTransGUID = objRs.StringValue("TransGUID")
        m_szFileName = objRs.StringValue("FileName")
    End Sub

End Class
