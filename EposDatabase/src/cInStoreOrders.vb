''' <summary>
''' The in-store orders (InStoreOrders, one row an order by OrderId and Training): their status, kitchen
''' printing and the file (InStoreOrders\TrackGUID.bin under the app path) that holds the sale.
''' </summary>
Public Class cInStoreOrders
    Inherits cRecordset

    Public Sub New()
        MyBase.New("InStoreOrders")
    End Sub

    ''' <summary>The file that holds an order's sale.</summary>
    Public Shared Function GetFileName(ByVal szAppPath As String, ByVal szTrackGUID As String) As String
        Return szAppPath & "InStoreOrders\" & szTrackGUID & ".bin"
    End Function

    ''' <summary>An order; as a comparer it puts orders oldest first (then by order id).</summary>
    Public Class cInStoreOrdersRec
        Implements IComparer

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
        Public m_szTrackGUID As String = String.Empty
        Public m_lBillNo As Long
        Public m_bTraining As Boolean
        Public m_eStatusCode As eStatusCode
        Public m_eKPStatus As eKPSendStatus
        Public m_eOrderType As cTransaction.eNumWebOrderType
        Public m_eTrackType As cTransaction.eTrackType

        Public Property OrderId As String = String.Empty

        ''' <summary>The kitchen printing of an order, numbered as cKioskOrders.cKioskOrdersRec.eKPSendStatus (which the print loop reads).</summary>
        Public Enum eKPSendStatus
            SendTimeSet = cKioskOrders.cKioskOrdersRec.eKPSendStatus.Pending
            Sent = cKioskOrders.cKioskOrdersRec.eKPSendStatus.Sent
            NothingToSend = cKioskOrders.cKioskOrdersRec.eKPSendStatus.eNoItems
        End Enum

        ''' <summary>An order's status, numbered as cKioskOrders.cKioskOrdersRec.eStatusCode (the order placing code writes those).</summary>
        Public Enum eStatusCode
            OrderStarted = cKioskOrders.cKioskOrdersRec.eStatusCode.eStarted
            OrderReady = cKioskOrders.cKioskOrdersRec.eStatusCode.eReady
            OrderCollected = cKioskOrders.cKioskOrdersRec.eStatusCode.eCollected
            OrderDispensed = cKioskOrders.cKioskOrdersRec.eStatusCode.eComplete
            OrderCancelled = cKioskOrders.cKioskOrdersRec.eStatusCode.eCancelled
        End Enum

        Public Sub InitFromDataBase(ByVal objRs As cRecordset)
            m_lID = objRs.LongValue("ID")
            OrderId = objRs.StringValue("OrderId")
            m_bTraining = objRs.BoolValue("Training")
            m_eStatusCode = CType(objRs.IntValue("StatusCode"), eStatusCode)
            m_eKPStatus = CType(objRs.IntValue("KPStatus"), eKPSendStatus)
            m_eOrderType = CType(objRs.IntValue("OrderType"), cTransaction.eNumWebOrderType)
            m_eTrackType = CType(objRs.IntValue("TrackType"), cTransaction.eTrackType)
            m_lTrackOffset = objRs.LongValue("TrackOffset")
            m_iTerminalNo = objRs.IntValue("TerminalNo")
            m_szTrackGUID = objRs.StringValue("TrackGUID")
            m_lBillNo = objRs.LongValue("BillNo")
            m_dtOrderTime = objRs.DateValue("OrderTime")
            m_dtKPPrintTime = objRs.DateValue("KPPrintTime")
            m_dtBusinessDate = objRs.DateValue("BusinessDate")
            m_dtCollectionTime = objRs.DateValue("CollectionTime")
            m_dtCollectedTime = objRs.DateValue("CollectedTime")
            m_dCookingTimeMins = objRs.DoubleValue("CookingTimeMins")
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim objX As cInStoreOrdersRec = TryCast(x, cInStoreOrdersRec), objY As cInStoreOrdersRec = TryCast(y, cInStoreOrdersRec)
            If objX Is Nothing OrElse objY Is Nothing Then Return If(objX Is Nothing, If(objY Is Nothing, 0, -1), 1)
            Dim iResult As Integer = objX.m_dtOrderTime.CompareTo(objY.m_dtOrderTime)
            If iResult = 0 Then iResult = String.CompareOrdinal(objX.OrderId, objY.OrderId)
            Return iResult
        End Function

        Public Property TrackGUID() As String
            Get
                Return m_szTrackGUID
            End Get
            Set(ByVal value As String)
                m_szTrackGUID = If(value, String.Empty)
            End Set
        End Property

        ''' <summary>Whole minutes since the order was taken ("" before it has a time).</summary>
        Public ReadOnly Property Elapsed() As String
            Get
                Return cKioskOrders.cKioskOrdersRec.MinutesText(Date.Now - m_dtOrderTime, m_dtOrderTime)
            End Get
        End Property

        ''' <summary>Whole minutes until the kitchen gets the order while it waits to print ("" otherwise).</summary>
        Public ReadOnly Property KPRemainTime() As String
            Get
                If m_eKPStatus <> eKPSendStatus.SendTimeSet Then Return String.Empty
                Return cKioskOrders.cKioskOrdersRec.MinutesText(m_dtKPPrintTime - Date.Now, m_dtKPPrintTime)
            End Get
        End Property

        Public ReadOnly Property OrderType() As String
            Get
                Return EnumText(m_eOrderType)
            End Get
        End Property

        Public ReadOnly Property StatusString() As String
            Get
                Return cKioskOrders.cKioskOrdersRec.GetStatusString(CType(m_eStatusCode, cKioskOrders.cKioskOrdersRec.eStatusCode))
            End Get
        End Property

        ''' <summary>The track the order is on (its kind and number).</summary>
        Public ReadOnly Property TrackDescription() As String
            Get
                Return cTransaction.TrackTypeDescription(m_eTrackType, m_lTrackOffset)
            End Get
        End Property

    End Class

    ''' <summary>What a cancel did: the order's sale (read from its file) for the caller to void, or the error.</summary>
    Public Class cSetOrderStatusResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objTransaction As cTransaction
        ''' <summary>The order's status after the cancel (numbered as the kiosk orders' statuses).</summary>
        Public m_eStatus As cKioskOrders.cKioskOrdersRec.eStatusCode

    End Class

    ''' <summary>The order (a training one when bTraining), Nothing when there is none.</summary>
    Public Function GetOrder(ByVal szOrderId As String, ByVal bTraining As Boolean) As cInStoreOrdersRec
        Dim objRec As cInStoreOrdersRec = Nothing
        If Query("SELECT * FROM " & TableName & " WHERE OrderId = @p0 AND Training = @p1", True, szOrderId, bTraining) AndAlso Not EOF Then
            objRec = New cInStoreOrdersRec
            objRec.InitFromDataBase(Me)
        End If
        Close()
        Return objRec
    End Function

    ''' <summary>
    ''' Cancels the order (by its OrderId or its TrackGUID) unless it is already collected, dispensed or cancelled,
    ''' and returns its sale read from the order's file for the caller to void.
    ''' </summary>
    Public Function CancelOrder(ByVal szAppPath As String, ByVal szOrderIdOrGUID As String) As cSetOrderStatusResult
        Dim objResult As New cSetOrderStatusResult
        If Not (Query("SELECT * FROM " & TableName & " WHERE OrderId = @p0 OR TrackGUID = @p0", False, szOrderIdOrGUID) AndAlso Not EOF) Then
            Close()
            objResult.m_bError = True
            objResult.m_szError = "Order " & szOrderIdOrGUID & " Not Found"
            Return objResult
        End If
        Dim objRec As New cInStoreOrdersRec
        objRec.InitFromDataBase(Me)
        objResult.m_eStatus = CType(objRec.m_eStatusCode, cKioskOrders.cKioskOrdersRec.eStatusCode)
        Select Case objRec.m_eStatusCode
            Case cInStoreOrdersRec.eStatusCode.OrderCollected, cInStoreOrdersRec.eStatusCode.OrderDispensed, cInStoreOrdersRec.eStatusCode.OrderCancelled
                objResult.m_bError = True
                objResult.m_szError = "Order Status " & objRec.StatusString
            Case Else
                SetFields("StatusCode", cInStoreOrdersRec.eStatusCode.OrderCancelled)
                If Update() Then
                    objResult.m_eStatus = cKioskOrders.cKioskOrdersRec.eStatusCode.eCancelled
                Else
                    objResult.m_bError = True
                    objResult.m_szError = GetLastError().Description
                End If
        End Select
        Close()
        Dim szError As String = String.Empty
        objResult.m_objTransaction = cTransaction.Deserialize(GetFileName(szAppPath, objRec.m_szTrackGUID), False, szError)
        If objResult.m_objTransaction Is Nothing AndAlso Not objResult.m_bError Then
            objResult.m_bError = True
            objResult.m_szError = szError
        End If
        Return objResult
    End Function

    ''' <summary>Sends the order to the kitchen at m_dtKPPrintTime: the time is written and the order waits to print.</summary>
    Public Function SetKVSendTime(ByVal szAppPath As String, ByVal objRec As cInStoreOrdersRec) As Boolean
        If objRec Is Nothing Then Return False
        If Not (Query("SELECT * FROM " & TableName & " WHERE ID = @p0", False, objRec.m_lID) AndAlso Not EOF) Then
            Close()
            cLog.Log(szAppPath, cLog.eLogType.eKioskOrder, "In-store order " & objRec.OrderId & " not found for its send time")
            Return False
        End If
        objRec.m_eKPStatus = cInStoreOrdersRec.eKPSendStatus.SendTimeSet
        SetFields("KPPrintTime", objRec.m_dtKPPrintTime)
        SetFields("KPStatus", objRec.m_eKPStatus)
        Dim bResult As Boolean = Update()
        Close()
        Return bResult
    End Function

    ''' <summary>At the end of the business day: removes the finished orders (collected, dispensed or cancelled) of that day and before, with their files.</summary>
    Public Sub EndOfDay(ByVal szAppPath As String, ByVal dtBusinessDate As Date)
        Dim arrFinished As New List(Of cInStoreOrdersRec)
        If Query("SELECT * FROM " & TableName & " WHERE BusinessDate < @p0 AND StatusCode IN (@p1, @p2, @p3)", True, dtBusinessDate.Date.AddDays(1),
                 CInt(cInStoreOrdersRec.eStatusCode.OrderCollected), CInt(cInStoreOrdersRec.eStatusCode.OrderDispensed), CInt(cInStoreOrdersRec.eStatusCode.OrderCancelled)) Then
            Do While Not EOF
                Dim objRec As New cInStoreOrdersRec
                objRec.InitFromDataBase(Me)
                arrFinished.Add(objRec)
                MoveNext()
            Loop
        End If
        Close()
        For Each objRec As cInStoreOrdersRec In arrFinished
            Query("DELETE FROM " & TableName & " WHERE ID = @p0", False, objRec.m_lID)
            Try
                If IO.File.Exists(GetFileName(szAppPath, objRec.m_szTrackGUID)) Then IO.File.Delete(GetFileName(szAppPath, objRec.m_szTrackGUID))
            Catch ex As Exception
                cLog.Log(szAppPath, cLog.eLogType.eKioskOrder, "In-store order file not deleted: " & ex.Message)
            End Try
        Next
        Close()
    End Sub

End Class
