Public Class cInStoreOrders
    Inherits cRecordset

    Public Class cInStoreOrdersRec

        Public Enum eKPSendStatus
            NothingToSend
            SendTimeSet
            Sent
        End Enum

        Public Enum eStatusCode
            OrderCancelled
            OrderCollected
            OrderDispensed
            OrderReady
            OrderStarted
        End Enum

    End Class

    Public Class cSetOrderStatusResult
    End Class

End Class
