Public Class cManagerProgOptions
End Class
