Public Class RoundedPanel
    Inherits Panel
End Class
