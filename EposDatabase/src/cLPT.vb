Public Class cLPT
End Class
