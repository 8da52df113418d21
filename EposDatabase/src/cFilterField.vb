Public Class cFilterField
End Class
