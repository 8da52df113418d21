Public Class cFonts
End Class
