Public Class cReturnVal
End Class
