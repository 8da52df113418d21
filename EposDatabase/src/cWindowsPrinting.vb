Public Class cWindowsPrinting
End Class
