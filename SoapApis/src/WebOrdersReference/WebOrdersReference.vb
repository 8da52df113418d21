Namespace WebOrdersReference

    Public Class cAddPaymentResult
    End Class

    Public Class cGetWebOrdersResult
    End Class

    Public Class cPollWebOrdersResult
    End Class

    Public Class cServiceTestResult
    End Class

    Public Class cUpdateAtStoreStatusResult
    End Class

    Public Class cUpdateTotalsResult
    End Class

    Public Class cWebOrderAdjustmentRec
    End Class

    Public Class cWebOrderDetailRec
    End Class

    Public Class cWebOrderPaymentsRec
    End Class

    Public Class cWebOrderRec
    End Class

    Public Enum eAtStoreStatus
        eAccept
        eReject
    End Enum

    Public Enum eInuse
        Disabled
        Enabled
    End Enum

    Public Enum eNumAcceptStatus
        eActive
        eAutoAccepted
        eAutoRejected
        eCancelled
        eCollected
        eOrderAccepted
        eOrderComplete
        eOrderRejected
        ePending
        eReject
        eUnknown
    End Enum

    Public Enum eNumCanceledStatus
        constNotCanceled
        eNormal
        eOrderToBeCancelled
        NotCanceled
    End Enum

    Public Enum eOrderStatus
        eCancelled
        eCancelledAtKP
        eDelivered
        eDeliveryCollected
        ePaid
        eReady
        eReadyForCollection
        eReadyFordelivery
        eReadyToSendToKP
        eReceivedByClerk
        eReturnedFromKP
        eSentToKP
        New_Order
        Picked_On_Till
    End Enum

    Public Enum eOrderType
        eAtTable
        eBoth
        eCollect
        eCollection
        eDelivery
        eEatAtTable
        eEatIn
        eEpos
        ePickUp
    End Enum

    Public Enum ePrintOrderStatus
        eOrderAcknowledgedNotPrinted
        eOrderAcknowledgedPrinted
        ePrinted
        ePrintFailed
        ePrintRejected
    End Enum

End Namespace
