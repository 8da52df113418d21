Public Class cPluRec
End Class
