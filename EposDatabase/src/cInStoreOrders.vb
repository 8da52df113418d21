Public Class cInStoreOrders

    Public Class cInStoreOrdersRec
    End Class

End Class
