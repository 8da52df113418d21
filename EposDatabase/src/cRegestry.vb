Public Class cRegestry
End Class
