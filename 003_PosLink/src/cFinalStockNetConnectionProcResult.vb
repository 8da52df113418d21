''' <summary>
''' Holds JSON text for a stock connection step. It starts empty.
''' </summary>
Public Class cFinalStockNetConnectionProcResult
    Public m_szJSON As String = String.Empty
End Class
