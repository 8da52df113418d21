Public Class cPlu
End Class
