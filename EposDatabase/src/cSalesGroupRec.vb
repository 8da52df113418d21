Public Class cSalesGroupRec
End Class
