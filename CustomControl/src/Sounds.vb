Public Class Sounds
End Class
