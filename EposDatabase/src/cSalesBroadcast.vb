Public Class cSalesBroadcast
End Class
