''' <summary>
''' Pairs a transaction item with its PLU record for stock deduction. The constructor only stores
''' both references.
''' </summary>
Public Class cDeductStockItem
    Public m_objItem As EposDatabase.cTransItem
    Public m_objPLURec As EposDatabase.cPluRec

    Public Sub New(ByVal objItem As EposDatabase.cTransItem, ByVal objPLURec As EposDatabase.cPluRec)
        m_objItem = objItem
        m_objPLURec = objPLURec
    End Sub
End Class
