Public Class cEpos
End Class
