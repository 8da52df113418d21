''' <summary>
''' One listening connection through which outside apps (kiosks, order and booking services) send
''' jobs to the till. Each request read is raised as OnDataRecieved; the handler fills in the
''' reply job, reply data and request id that go back to the caller.
''' </summary>
Public Class cStockNetConnection

    Public Enum eVersion
        eV1
        eV2
    End Enum

    Public Enum eJobCode
        eInit
        ePingTerminal
        eConfiguration
        eValidateClerk
        eValidateGiftCard
        eValidateLoyaltyMember
        eGetTables
        eGetTablesStatus
        eGetTableReservations
        eGetMedias
        eGetModifiers
        eGetPriceLevels
        eGetPrintGroups
        eGetPrinters
        eGetAllergens
        eGetDietarySuitability
        eGetKioskOrders
        eGetKioskOrderDetail
        eGetInStoreOrders
        eGetOrder
        eAddOrder
        eUpdateOrder
        eReleaseOrder
        eCalculateOrder
        eAddVoucher
        eGetTransaction
        eGetTransactionList
        ePayTransaction
        eGetReceipt
    End Enum

    Public Enum enumOrderType
        eUnknown
        ePosTransaction
        eKiosk
        eInStore
        ePepper
        e5Loyalty
        eTableCode
        eTableReservation
        eTableAvailability
        eTableBooking
        eRestaurant
        eHotelAvailability
        eHotelRoomBooking
    End Enum

    Public Enum enumSignOnType
        eClerkPin
        eDallas
        eMagCode
    End Enum

    ''' <summary>
    ''' Raised for each request read. The handler sets eReplyJob, szReplyData and szRequestID.
    ''' </summary>
    Public Event OnDataRecieved(ByVal sender As Object, ByVal objReadRes As EposComms.cSocket.cReadResult, ByRef eReplyJob As eJobCode, ByRef szReplyData As String, ByRef szRequestID As String)

    Private m_eVersion As eVersion

    Public Sub New(ByVal eVersionNo As eVersion)
        m_eVersion = eVersionNo
    End Sub

    Public ReadOnly Property VersionNo As eVersion
        Get
            Return m_eVersion
        End Get
    End Property

    ''' <summary>
    ''' The reply to one request, built field by field.
    ''' </summary>
    Public Class cResponse
    End Class

    ''' <summary>
    ''' A held order as the connection keeps it.
    ''' </summary>
    Public Class cHeldOrder
        Public m_objPepperRes As EposDatabase.cTransaction.cGetPepperOrderJsonResult
    End Class

    Public Class cActionHeldOrderResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objOrder As cHeldOrder
    End Class

    Public Class cAddHeldOrderResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

End Class
