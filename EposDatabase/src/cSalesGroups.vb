Public Class cSalesGroups
End Class
