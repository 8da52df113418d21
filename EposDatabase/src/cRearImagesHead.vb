Public Class cRearImagesHead
End Class
