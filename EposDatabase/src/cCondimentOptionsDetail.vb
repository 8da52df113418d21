Public Class cCondimentOptionsDetail
End Class
