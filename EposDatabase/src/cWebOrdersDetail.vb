Public Class cWebOrdersDetail
End Class
