Namespace WebOrdersReference

    Public Class cAddPaymentResult

        Public m_objError As New cWebServiceError
    End Class

    Public Class cGetWebOrdersResult

        Public m_arrRecs As cWebOrderRec()
        Public m_objError As New cWebServiceError
    End Class

    Public Class cPollWebOrdersResult

        Public m_arrRecs As cWebOrderRec()
        Public m_iWebOrdersInProgress As Integer
        Public m_objError As New cWebServiceError
    End Class

    Public Class cServiceTestResult

        Public m_bTillIsAuthed As Boolean
        Public m_bWebServiceCredentialsValid As Boolean
        Public m_eCompanyError As Global.SoapApis.EposDataImport.eNumErrorStatus
        Public m_eLocationError As Global.SoapApis.EposDataImport.eNumErrorStatus
        Public m_objError As New cWebServiceError
        Public m_szCompanyError As String
        Public m_szLocationError As String
        Public m_szVersion As String
    End Class

    Public Class cUpdateAtStoreStatusResult

        Public m_eAcceptStatus As eNumAcceptStatus
        Public m_objError As New cWebServiceError
    End Class

    Public Class cUpdateTotalsResult

        Public m_eNumAcceptStatus As eNumAcceptStatus
        Public m_objError As New cWebServiceError
    End Class

    Public Class cWebOrderAdjustmentRec

        Public m_dTotalValue As Double
        Public m_lAdjustmentNo As Long
        Public m_szDescription As String
    End Class

    Public Class cWebOrderDetailRec

        Public m_dGross As Double
        Public m_dQty As Double
        Public m_iModifierNo As Integer
        Public m_lLineNum As Long
        Public m_lLinkedLineNum As Long
        Public m_lPluNo As Long
        Public m_szDescription As String
    End Class

    Public Class cWebOrderPaymentsRec

        Public m_dTakings As Double
        Public m_lMediaNo As Long
        Public m_szCardNo As String
    End Class

    Public Class cWebOrderRec

        Public m_arrAdjustments As cWebOrderAdjustmentRec()
        Public m_arrDetails As cWebOrderDetailRec()
        Public m_arrPayments As cWebOrderPaymentsRec()
        Public m_dtDeliveryDate As Date
        Public m_dTotalDisc As Double
        Public m_dTotalGross As Double
        Public m_eAcceptStatus As eNumAcceptStatus
        Public m_eCanceledStatus As eNumCanceledStatus
        Public m_eNumOrderStatus As eOrderStatus
        Public m_eNumOrderType As eOrderType
        Public m_eReceiptPrintedStatus As ePrintOrderStatus
        Public m_iSeatingArea As Integer
        Public m_iTillNoPolled As Integer
        Public m_lCustomerID As Long
        Public m_lOrderNo As Long
        Public m_szAddress1 As String
        Public m_szAddress2 As String
        Public m_szAddress3 As String
        Public m_szAddress4 As String
        Public m_szDeliveryInstructions As String
        Public m_szDelTimeFrom As String
        Public m_szDisplayOrderNo As String
        Public m_szName As String
        Public m_szPhone As String
        Public m_szPostCode As String
        Public m_szRef As String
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
        eCollected
        eInPreparation
        eNone
        eReadyToCollect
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
        Collection
        Delivery
        InStore
        Kiosk
        PayAtTable
    End Enum

    Public Enum ePrintOrderStatus
        eOrderAcknowledgedNotPrinted
        eOrderAcknowledgedPrinted
        ePrinted
        ePrintFailed
        ePrintRejected
    End Enum

    Public Class cWebServiceError

        Public m_bError As Boolean
        Public m_szError As String
    End Class

End Namespace
