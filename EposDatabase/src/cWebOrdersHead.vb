''' <summary>The web orders this till holds (WebOrdersHeader table: a row an order, by customer and order number) and what was sent of each.</summary>
Public Class cWebOrdersHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WebOrdersHeader")
    End Sub

    ''' <summary>An order's local state: whether it was posted to rooms and sent to Atreemo, with the sale it became.</summary>
    Public Class cWebOrderHeadRec

        Public m_lCustomerID As Long
        Public m_lOrderNo As Long
        Public m_lCurrentTransNo As Long
        Public m_szTransactionGuid As String = String.Empty
        Public m_eAtreemoSendStatus As eAPIStatus
        Public m_eRoomsSendStatus As eAPIStatus
        Public m_eCanceledStatus As eNumCanceledStatus
        Public m_bStockDeducted As Boolean

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lCustomerID = objRs.LongValue("Customer")
            m_lOrderNo = objRs.LongValue("OrderNo")
            m_lCurrentTransNo = objRs.LongValue("CurrentTransNo")
            m_szTransactionGuid = objRs.StringValue("TransactionGuid")
            m_eAtreemoSendStatus = CType(objRs.IntValue("AtreemoSendStatus"), eAPIStatus)
            m_eRoomsSendStatus = CType(objRs.IntValue("RoomsSendStatus"), eAPIStatus)
            m_eCanceledStatus = CType(objRs.IntValue("CanceledStatus"), eNumCanceledStatus)
            m_bStockDeducted = objRs.BoolValue("StockDeducted")
        End Sub

    End Class

    Public Enum eAPIOrderStatus
        Paid
    End Enum

    ' Whether an order was sent to an outside system; the names of one state share its value.
    Public Enum eAPIStatus
        eNotSent = 0
        NotSent = 0
        eSent = 1
        Sent = 1
        eError = 2
        Failed = 2
    End Enum

    ' Whether an order was cancelled; the names of one state share its value.
    Public Enum eNumCanceledStatus
        NotCanceled = 0
        eNotCanceled = 0
        ToBeCancelled = 1
        Cancelled = 2
    End Enum

    ''' <summary>Whether an at-table order stored here still waits to be accepted on the till.</summary>
    Public Enum LocalAppAcceptSatus
        enumNotRequired
        enumToBeAccepted
        enumAccepted
    End Enum

    Public Enum eWebOrderStatus
        eProcessingComplete
    End Enum

    ''' <summary>Opens an order's row; True when it exists.</summary>
    Private Function FindOrder(ByVal lCustomerID As Long, ByVal lOrderNo As Long, ByVal bReadOnly As Boolean) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE Customer=@p0 AND OrderNo=@p1", bReadOnly, lCustomerID, lOrderNo) AndAlso Not EOF
    End Function

    ''' <summary>An order's local state, or Nothing when the till does not hold it.</summary>
    Public Function GetOrder(ByVal lCustomerID As Long, ByVal lOrderNo As Long) As cWebOrderHeadRec
        Dim objRec As cWebOrderHeadRec = Nothing
        If FindOrder(lCustomerID, lOrderNo, True) Then
            objRec = New cWebOrderHeadRec
            objRec.InitFromDatabase(Me)
        End If
        Close()
        Return objRec
    End Function

    ''' <summary>True once for an order whose stock is not yet taken off: it is marked taken off as it answers.</summary>
    Public Function NeedStockDeduction(ByVal lCustomerID As Long, ByVal lOrderNo As Long) As Boolean
        Dim bNeed As Boolean = False
        If FindOrder(lCustomerID, lOrderNo, False) AndAlso Not BoolValue("StockDeducted") Then
            SetFields("StockDeducted", True)
            bNeed = Update()
        End If
        Close()
        Return bNeed
    End Function

    Private Function UpdateSendStatus(ByVal szStatusField As String, ByVal lCustomerID As Long, ByVal lOrderNo As Long, ByVal eStatus As eAPIStatus, ByVal lTransNo As Long, ByVal szTransGuid As String) As Boolean
        Dim bOK As Boolean = False
        If FindOrder(lCustomerID, lOrderNo, False) Then
            SetFields(szStatusField, CInt(eStatus))
            SetFields("CurrentTransNo", lTransNo)
            SetFields("TransactionGuid", szTransGuid)
            bOK = Update()
        End If
        Close()
        Return bOK
    End Function

    ''' <summary>Records that an order was (or failed to be) sent to Atreemo, with the sale number and GUID sent.</summary>
    Public Function UpdateAtreemoStatus(ByVal lCustomerID As Long, ByVal lOrderNo As Long, ByVal eStatus As eAPIStatus, ByVal lTransNo As Long, ByVal szTransGuid As String) As Boolean
        Return UpdateSendStatus("AtreemoSendStatus", lCustomerID, lOrderNo, eStatus, lTransNo, szTransGuid)
    End Function

    ''' <summary>Records that an order was (or failed to be) posted to rooms, with the sale number and GUID posted.</summary>
    Public Function UpdateRoomsSendStatus(ByVal lCustomerID As Long, ByVal lOrderNo As Long, ByVal eStatus As eAPIStatus, ByVal lTransNo As Long, ByVal szTransGuid As String) As Boolean
        Return UpdateSendStatus("RoomsSendStatus", lCustomerID, lOrderNo, eStatus, lTransNo, szTransGuid)
    End Function

End Class
