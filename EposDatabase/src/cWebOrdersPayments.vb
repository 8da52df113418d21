Public Class cWebOrdersPayments
End Class
