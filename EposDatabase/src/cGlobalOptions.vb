Public Class cGlobalOptions
End Class
