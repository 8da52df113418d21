Public Class cSession
End Class
