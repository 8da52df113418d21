''' <summary>
''' Edits the counted quantities of one stock taking item; OK leaves them in the record passed in.
''' </summary>
Partial Public Class frmEditStockValue
    Private m_objRec As EposDatabase.cStockTakingItemRec

    Public Sub New(ByRef objRec As EposDatabase.cStockTakingItemRec)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objRec = objRec
    End Sub
End Class
