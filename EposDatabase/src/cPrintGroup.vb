Public Class cPrintGroup
End Class
