Public Class cInStoreOrders
    Inherits cRecordset

    Public Class cInStoreOrdersRec

        Public m_dCookingTimeMins As Double
        Public m_dtBusinessDate As Date
        Public m_dtCollectedTime As Date
        Public m_dtCollectionTime As Date
        Public m_dtKPPrintTime As Date
        Public m_dtOrderTime As Date
        Public m_iOnEcr As Integer
        Public m_iTerminalNo As Integer
        Public m_lID As Long
        Public m_lTrackOffset As Long
        Public m_szTrackGUID As String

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
