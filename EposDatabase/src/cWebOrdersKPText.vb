Public Class cWebOrdersKPText
End Class
