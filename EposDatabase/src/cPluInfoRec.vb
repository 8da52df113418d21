Public Class cPluInfoRec
End Class
