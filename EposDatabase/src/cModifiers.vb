Public Class cModifiers
End Class
