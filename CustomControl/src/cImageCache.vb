Public Class cImageCache
End Class
