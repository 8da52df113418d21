Public Class cThemes
End Class
