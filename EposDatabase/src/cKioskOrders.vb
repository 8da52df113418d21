Public Class cKioskOrders
    Inherits cRecordset

    Public Class cAllocateOrderResult
    End Class

    Public Class cKioskOrdersRec

        Public Class cKioskOrderTenderItem
        End Class

        Public Class cKioskOrderVoucherItem

            Public Enum eVoucherStatus
                Failed
                Pending
                Processed
            End Enum

        End Class

        Public Enum eFunctionIds
            AllocateOrderKiosk
            eUpdate
        End Enum

        Public Enum eKPSendStatus
            eAuthorised
            eKPNotSend
            eKPPending
            eKPPrinterNotFound
            eKPSend
            eNoItems
            eNotSendAsNotHot
            eNotSent
            ePrinted
            eSent
            eSentToPrinter
            Failed
            NoneRequired
            NotSetUp
            Pending
            PendingPrint
            Printed
            Sent
            WaitToSend
        End Enum

        Public Enum eStatusCode
            Cancelled
            Closed
            Complete
            eAccepted
            eCancelled
            eCollected
            eComplete
            eEposComplete
            eEposPending
            eNew
            ePaid
            eReady
            eStarted
            OrderComplete
            pending
            Placed
        End Enum

    End Class

    Public Class cSetOrderStatusResult
    End Class

End Class
