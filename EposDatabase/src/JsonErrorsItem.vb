Public Class JsonErrorsItem
End Class
