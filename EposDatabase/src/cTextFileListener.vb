Public Class cTextFileListener

    Public Event GotFile(sender As Object, e As cTextFileListener.TextFileEventArgs)

    Public Class TextFileEventArgs
        Inherits EventArgs
    End Class

End Class
