Public Class cHTTPListener

    Public Event OnData(ByVal sender As Object, ByRef e As HttpListenerEventArgs)

    Public Class HttpListenerEventArgs
        Inherits EventArgs
    End Class

    Public Class cStartResult
    End Class

End Class
