Public Class cKioskOrders
    Inherits cRecordset

    Public Class cAllocateOrderResult

        Public m_bError As Boolean
        Public m_szError As String
        Public m_szTrackFile As String

    End Class

    Public Class cKioskOrdersRec

        Public m_dCookingTimeMins As Double
        Public m_dtBusinessDate As Date
        Public m_dtCollectedTime As Date
        Public m_dtCollectionTime As Date
        Public m_dtEventTime As Date
        Public m_dtKPPrintTime As Date
        Public m_dtOrderTime As Date
        Public m_iOnEcr As Integer
        Public m_iTerminalNo As Integer
        Public m_lID As Long
        Public m_lTrackOffset As Long
        Public m_szOrderID As String
        Public m_szReason As String
        Public m_szTrackGUID As String

        Public Class cKioskOrderTenderItem

            Public m_dAmount As Double
            Public m_lMediaID As Long
            Public m_szRef As String

        End Class

        Public Class cKioskOrderVoucherItem

            Public m_dValue As Double
            Public m_szError As String
            Public m_szVoucherCode As String
            Public m_szVoucherType As String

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

        Public m_bError As Boolean
        Public m_szError As String

    End Class

End Class
