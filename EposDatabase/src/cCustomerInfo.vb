Public Class cCustomerInfo
End Class
