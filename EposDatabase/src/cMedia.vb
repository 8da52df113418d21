Public Class cMedia
End Class
