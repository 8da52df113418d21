Public Class cPrintGroupRec
End Class
