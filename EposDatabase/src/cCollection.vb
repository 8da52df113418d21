Public Class cCollection
End Class
