''' <summary>
''' Advanced PLU stock levels kept for the till.
''' </summary>
Public Class cPLUStockAdvanced
End Class
