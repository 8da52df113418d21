Public Class cBaseDraw
    Public Enum eTheme
        eVista
        eWindows10
    End Enum

    Public Property Theme As Object
End Class
