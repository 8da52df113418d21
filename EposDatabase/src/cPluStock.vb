Public Class cPluStock
End Class
