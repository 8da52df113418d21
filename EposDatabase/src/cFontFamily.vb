Public Class cFontFamily
End Class
