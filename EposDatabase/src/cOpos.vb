Public Class cOpos
End Class
