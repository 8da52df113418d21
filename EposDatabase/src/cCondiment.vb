Public Class cCondiment
End Class
