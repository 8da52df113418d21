Public Class cBackgroundImages
End Class
