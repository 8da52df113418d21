Public Class cPluConsolidator
End Class
