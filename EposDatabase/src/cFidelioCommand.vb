Public Class cFidelioCommand
End Class
