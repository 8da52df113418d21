' Wraps the web-orders SOAP service for one terminal. Every service call goes through CallService,
' which first runs SetupService to build or reuse the single proxy, point it at the configured
' URL, apply the auth header, timeout, proxy and keep-alive settings, and fetch a token with
' GetToken. It then runs the given lambda with that token. Orders that are polled or fetched are
' written to the local WebOrdersHeader and WebOrdersPayments tables by SaveOrder, and InitRec
' reads them back. Shared helpers build display text for order types and statuses, decide whether
' an order is paid, and work out when cooking must start. The nested sender classes each make a
' short-lived client per send, run it on a background thread or inline, and dispose it afterwards.
Imports EposDatabase
Imports SoapApis.WebOrdersReference

''' <summary>
''' The web-orders service as the engine polls it and sends stock and PLU allocations to it.
''' </summary>
Public Class cWebOrdersAPI
    Inherits cSoapServiceBase
    Implements IDisposable

    ''' <summary>
    ''' Result of CalcCookingMins: the order's delivery date moved back by the longest cooking time
    ''' among its PLUs.
    ''' </summary>
    Public Class cCalcCookingMinsResult
        ''' <summary>When the kitchen has to start the order for it to be ready on time.</summary>
        Public m_dtTime As Date
    End Class

    ''' <summary>
    ''' Created by the first SetupService that finds it Nothing and reused by every later call.
    ''' AbortConnections and Dispose act on it, and Dispose sets it back to Nothing.
    ''' </summary>
    Private m_objService As cWebOrdersAPISoapRequests = Nothing
    Private m_objThisEcr As cECRRec
    ''' <summary>
    ''' Sent as the last argument of each PollWebOrders call.
    ''' </summary>
    Private m_szPosGUID As String = String.Empty
    Private m_szCaller As String = String.Empty
    ''' <summary>
    ''' Keeps Dispose from disposing the service a second time.
    ''' </summary>
    Private disposedValue As Boolean = False

    ''' <summary>True until the first poll of this client has been made.</summary>
    Public Property FirstPoll As Boolean = True

    ''' <summary>
    ''' Copies the credentials into the base-class properties that CheckVars, CredString and the
    ''' service calls read.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String,
                   ByVal szPassword As String, ByVal szPosGUID As String, ByVal szCaller As String, ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)
        m_objThisEcr = objThisEcr
        m_szPosGUID = szPosGUID
        m_szCaller = szCaller
        AppPath = szAppPath
        CompanyCode = szCompanyCode
        LocationCode = szLocation
        UserName = szUserName
        Password = szPassword
        Proxy = objProxy
        ' SetupService hands m_objProxy, not Proxy, to the SOAP proxy, so both are set from the
        ' same value.
        m_objProxy = objProxy
        TerminalNo = objThisEcr.EcrNo
        m_eLogId = cLog.eLogType.eWebOrders
        ' Keep-alive stays on when no proxy result is given, or when the given one does not set
        ' m_bDisableKeepAliveOnWebServices.
        KeepAliveService = objProxy Is Nothing OrElse Not objProxy.m_bDisableKeepAliveOnWebServices
    End Sub

    ''' <summary>The credentials this client was made with, company:location:terminal:user:password as the engine builds them; another value needs a new client.</summary>
    Public ReadOnly Property CredString As String
        Get
            ' For example, company C1, location L1, terminal 3, user u and password p give
            ' "C1:L1:3:u:p".
            Return CompanyCode & ":" & LocationCode & ":" & TerminalNo & ":" & UserName & ":" & Password
        End Get
    End Property

#Region "Service"
    ''' <summary>
    ''' Returns m_bResult False with a user-facing m_szError when the URL is unusable or the proxy
    ''' cannot be configured; a token is only requested after setup succeeded.
    ''' </summary>
    Private Function SetupService(Optional ByVal szURL As String = "") As cSetupServiceResult
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_iTimeOutSeconds = cGlobalOptions.GetOption.WebOrdersAPIWebServiceTimeout
        ClearExceptions()
        ' An explicit szURL, as TestWebService passes, overrides the configured one; otherwise the
        ' global option is used.
        If szURL.Length = 0 Then szURL = cGlobalOptions.GetOption.WebOrdersServiceURL
        If szURL.Length > 5 Then
            ' Adds a trailing slash so that "WebOrdersAPI.asmx" is appended as a page under the
            ' base rather than glued onto its last segment.
            If Not szURL.EndsWith("/") Then szURL &= "/"
            objResult.m_szBaseURL = szURL
            Try
                If m_objService Is Nothing Then m_objService = New cWebOrdersAPISoapRequests
                m_objService.Url = szURL & "WebOrdersAPI.asmx"
                m_objService.UserAgent = "PosLink"
                m_objService.AuthHeader = MakeAuthHeader()
                m_objService.Timeout = objResult.m_iTimeOutSeconds * 1000
                m_objService.Proxy = m_objProxy
                m_objService.KeepAliveService = KeepAliveService
                m_objService.SendChunked = SendChunked
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        Else
            LastException = "Invalid WebService URL Setup"
            objResult.m_bResult = False
        End If
        If objResult.m_bResult Then
            ' GetToken runs only after setup succeeded; CallService later reads the token it
            ' leaves in m_objToken.
            GetToken(objResult)
        Else
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        End If
        Return objResult
    End Function

    ''' <summary>Runs one call of the web-orders SOAP service with the service token; Nothing when it can't be made.</summary>
    Private Function CallService(Of T)(ByVal objCall As Func(Of cWebOrdersAPISoapRequests, String, T), ByVal iLineNo As Integer, Optional ByVal szURL As String = "") As T
        ' Returns Nothing when setup fails, when CheckVars rejects the company or location, or
        ' when the call throws. iLineNo (201 to 211 across this class) is passed to
        ' HandleException to tell the call sites apart.
        If SetupService(szURL).m_bResult AndAlso CheckVars(CompanyCode, LocationCode) Then
            Try
                Dim objResult As T = objCall(m_objService, m_objToken.m_szToken)
                ' Reached only after the lambda returned without throwing.
                InternetBackOnLine()
                Return objResult
            Catch ex As Exception
                HandleException(ex, iLineNo)
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Stops the proxy's current request and kills its connections, but leaves m_objService set, so
    ''' the next SetupService reuses the same proxy.
    ''' </summary>
    Public Sub AbortConnections()
        If m_objService IsNot Nothing Then
            m_objService.Abort()
            m_objService.KillConnections()
        End If
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue AndAlso m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
        ' Set even when there was no service, so any later Dispose does nothing.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function TestWebService(ByVal szURL As String) As cServiceTestResult
        ' Uses the given URL instead of the configured one, so an address can be tested before it
        ' is saved.
        Return CallService(Function(s, t) s.ServiceTest(t, LocationCode, TerminalNo), 201, szURL)
    End Function
#End Region

#Region "Orders"
    ''' <summary>Tells the service whether this terminal is polling (long polls held open) or not.</summary>
    Public Function SetPollMode(ByVal bStart As Boolean) As WebOrdersAPI.cPollResult
        Return CallService(Function(s, t) s.SetPollMode(t, LocationCode, TerminalNo, bStart), 202)
    End Function

    ''' <summary>
    ''' Polls the service for today's new orders (holding the call up to iWaitSeconds when
    ''' bLongPoll), keeps each in WebOrdersHeader with its payments in WebOrdersPayments, and
    ''' tells the service which orders were taken. szLastPosError goes with the poll and is
    ''' cleared once sent.
    ''' </summary>
    Public Function AddWebOrdersToDatabase(ByVal dtNow As Date, ByVal iWaitSeconds As Integer, ByRef szLastPosError As String, ByVal bLongPoll As Boolean) As cPollWebOrdersResult
        ' Copied to a local because VB does not allow a ByRef parameter to be used inside a
        ' lambda.
        Dim szError As String = szLastPosError
        ' The wait is sent as 0 when bLongPoll is False, so the service answers at once instead of
        ' holding the call.
        Dim objResult As cPollWebOrdersResult = CallService(Function(s, t) s.PollWebOrders(t, LocationCode, TerminalNo, dtNow.Day, dtNow.Month, dtNow.Year, 0, eOrderType.eBoth,
                                                                                           eOrderStatus.New_Order, If(bLongPoll, iWaitSeconds, 0), szError, m_szPosGUID), 203)
        ' The call failed, so szLastPosError is left as it was and goes with the next poll.
        If objResult Is Nothing Then Return Nothing
        szLastPosError = String.Empty
        If objResult.m_arrRecs Is Nothing OrElse objResult.m_arrRecs.Length = 0 Then Return objResult

        Dim arrIDs As New List(Of String)
        For Each objRec As cWebOrderRec In objResult.m_arrRecs
            ' Only orders whose header row was saved are reported back; for example, if 101 and
            ' 105 save and 103 fails, "101,105" is sent.
            If objRec IsNot Nothing AndAlso SaveOrder(objRec) Then arrIDs.Add(CStr(objRec.m_lOrderNo))
        Next
        If arrIDs.Count > 0 Then
            CallService(Function(s, t) s.SetOrdersPolled(t, LocationCode, TerminalNo, String.Join(",", arrIDs)), 204)
        End If
        Return objResult
    End Function

    ''' <summary>Adds or updates an order's WebOrdersHeader row and puts its payments in WebOrdersPayments.</summary>
    Private Function SaveOrder(ByVal objRec As cWebOrderRec) As Boolean
        ' Rows are keyed on OrderNo together with Customer. bOK stays False when the select cannot
        ' be opened, so no payments are written.
        Dim objHead As New cWebOrdersHead
        Dim bOK As Boolean
        If objHead.Open("Select * From WebOrdersHeader Where OrderNo=@p0 And Customer=@p1", False, objRec.m_lOrderNo, objRec.m_lCustomerID) Then
            ' A missing row gets its key fields set once on insert; an existing row keeps its keys
            ' and only has the status fields and delivery date overwritten.
            If objHead.EOF Then
                objHead.AddNew()
                objHead.SetFields("OrderNo", objRec.m_lOrderNo)
                objHead.SetFields("Customer", objRec.m_lCustomerID)
            Else
                objHead.Edit()
            End If
            objHead.SetFields("OrderStatus", CInt(objRec.m_eNumOrderStatus))
            objHead.SetFields("OrderType", CInt(objRec.m_eNumOrderType))
            objHead.SetFields("AcceptStatus", CInt(objRec.m_eAcceptStatus))
            objHead.SetFields("CanceledStatus", CInt(objRec.m_eCanceledStatus))
            objHead.SetFields("PrintOrderStatus", CInt(objRec.m_eReceiptPrintedStatus))
            objHead.SetFields("DeliveryDate", objRec.m_dtDeliveryDate)
            bOK = objHead.Update()
        End If
        objHead.Close()

        ' Payments are replaced as a whole, and only after the header saved. An empty array clears
        ' all rows for the order, while Nothing leaves existing rows untouched.
        If bOK AndAlso objRec.m_arrPayments IsNot Nothing Then
            Dim objPayments As New cRecordset
            objPayments.Open("Delete From WebOrdersPayments Where OrderNo=@p0 And Customer=@p1", False, objRec.m_lOrderNo, objRec.m_lCustomerID)
            ' A "1=0" query opens an empty recordset that is used only to add new rows.
            If objPayments.Open("Select * From WebOrdersPayments Where 1=0", False) Then
                For Each objPayment As cWebOrderPaymentsRec In objRec.m_arrPayments
                    objPayments.AddNew()
                    objPayments.SetFields("OrderNo", objRec.m_lOrderNo)
                    objPayments.SetFields("Customer", objRec.m_lCustomerID)
                    objPayments.SetFields("MediaNo", objPayment.m_lMediaNo)
                    objPayments.SetFields("Takings", objPayment.m_dTakings)
                    objPayments.Update()
                Next
            End If
            objPayments.Close()
        End If
        ' Reflects the header update only; the payment updates do not affect it.
        Return bOK
    End Function

    ''' <summary>An order from the current row of WebOrdersHeader, with its payments.</summary>
    Public Shared Sub InitRec(ByRef objRec As cWebOrderRec, ByVal objHead As cRecordset)
        ' Reads the same columns SaveOrder writes, casting the stored integers back to their
        ' enums.
        objRec.m_lOrderNo = objHead.LongValue("OrderNo")
        objRec.m_lCustomerID = objHead.LongValue("Customer")
        objRec.m_eNumOrderStatus = CType(objHead.IntValue("OrderStatus"), eOrderStatus)
        objRec.m_eNumOrderType = CType(objHead.IntValue("OrderType"), eOrderType)
        objRec.m_eAcceptStatus = CType(objHead.IntValue("AcceptStatus"), eNumAcceptStatus)
        objRec.m_eCanceledStatus = CType(objHead.IntValue("CanceledStatus"), eNumCanceledStatus)
        objRec.m_eReceiptPrintedStatus = CType(objHead.IntValue("PrintOrderStatus"), ePrintOrderStatus)
        objRec.m_dtDeliveryDate = objHead.DateValue("DeliveryDate")

        Dim arrPayments As New List(Of cWebOrderPaymentsRec)
        Dim objPayments As New cRecordset
        If objPayments.Open("Select * From WebOrdersPayments Where OrderNo=@p0 And Customer=@p1", True, objRec.m_lOrderNo, objRec.m_lCustomerID) Then
            Do While Not objPayments.EOF
                arrPayments.Add(New cWebOrderPaymentsRec With {.m_lMediaNo = objPayments.LongValue("MediaNo"), .m_dTakings = objPayments.DoubleValue("Takings")})
                objPayments.MoveNext()
            Loop
        End If
        objPayments.Close()
        ' Always an array, even an empty one when there are no payment rows or the select fails.
        objRec.m_arrPayments = arrPayments.ToArray()
    End Sub

    ''' <summary>
    ''' The time the kitchen starts the order: its delivery time less the longest cooking time of
    ''' its PLUs.
    ''' </summary>
    Public Shared Function CalcCookingMins(ByVal objRec As cWebOrderRec) As cCalcCookingMinsResult
        ' For example, delivery at 18:30 with PLUs cooking 12 and 20 minutes gives 18:10. PLUs not
        ' found in the cache are skipped, and an order without details returns its delivery time
        ' unchanged.
        Dim dMaxMins As Double = 0
        If objRec.m_arrDetails IsNot Nothing Then
            Dim objPlu As New cPlu
            For Each objDetail As cWebOrderDetailRec In objRec.m_arrDetails
                Dim objPluRec As cPluRec = objPlu.FindCache(objDetail.m_lPluNo)
                If objPluRec IsNot Nothing Then dMaxMins = Math.Max(dMaxMins, objPluRec.m_dCookingTimeMins)
            Next
        End If
        Return New cCalcCookingMinsResult With {.m_dtTime = objRec.m_dtDeliveryDate.AddMinutes(-dMaxMins)}
    End Function

    ''' <summary>The order's payments cover its total less its discount.</summary>
    Public Shared Function OrderIsPaid(ByVal objRec As cWebOrderRec) As Boolean
        Dim dPaid As Double = 0
        If objRec.m_arrPayments IsNot Nothing Then
            For Each objPayment As cWebOrderPaymentsRec In objRec.m_arrPayments
                dPaid += objPayment.m_dTakings
            Next
        End If
        ' Both sides are rounded to pennies so a floating-point sum such as 19.999999 still counts
        ' as 20.00. For example, a total of 25.00 less a 5.00 discount is covered by payments of
        ' 12.50 and 7.50.
        Return Math.Round(dPaid, 2) >= Math.Round(objRec.m_dTotalGross - objRec.m_dTotalDisc, 2)
    End Function

    ''' <summary>
    ''' Several enum members share one label; any other type falls back to its enum name.
    ''' </summary>
    Public Shared Function FormatType(ByVal eType As eOrderType) As String
        Select Case eType
            Case eOrderType.eDelivery, eOrderType.Delivery
                Return cUsrTxt.Txt("Delivery")
            Case eOrderType.eCollect, eOrderType.eCollection, eOrderType.Collection, eOrderType.ePickUp
                Return cUsrTxt.Txt("Collection")
            Case eOrderType.eAtTable, eOrderType.eEatAtTable, eOrderType.PayAtTable
                Return cUsrTxt.Txt("At Table")
            Case eOrderType.eEatIn, eOrderType.InStore
                Return cUsrTxt.Txt("Eat In")
            Case eOrderType.Kiosk
                Return cUsrTxt.Txt("Kiosk")
            Case Else
                Return eType.ToString
        End Select
    End Function

    ''' <summary>The order's status as the till shows it; "ready" reads as ready for delivery or collection by its type.</summary>
    Public Shared Function FormatStatus(ByVal eStatus As eOrderStatus, ByVal eType As eOrderType) As String
        Select Case eStatus
            Case eOrderStatus.New_Order : Return cUsrTxt.Txt("New")
            Case eOrderStatus.Picked_On_Till, eOrderStatus.eReceivedByClerk : Return cUsrTxt.Txt("Received")
            Case eOrderStatus.ePaid : Return cUsrTxt.Txt("Paid")
            Case eOrderStatus.eReadyToSendToKP : Return cUsrTxt.Txt("Ready To Send To Kitchen")
            Case eOrderStatus.eSentToKP : Return cUsrTxt.Txt("Sent To Kitchen")
            Case eOrderStatus.eReturnedFromKP : Return cUsrTxt.Txt("Returned From Kitchen")
            Case eOrderStatus.eCancelled, eOrderStatus.eCancelledAtKP : Return cUsrTxt.Txt("Cancelled")
            Case eOrderStatus.eDelivered, eOrderStatus.eDeliveryCollected : Return cUsrTxt.Txt("Completed")
            Case eOrderStatus.eReady, eOrderStatus.eReadyForCollection, eOrderStatus.eReadyFordelivery
                ' The type supplies the ending, so eReady on a delivery order reads as "Ready For"
                ' followed by the Delivery text.
                Return cUsrTxt.Txt("Ready For") & " " & FormatType(eType)
            Case Else
                Return eStatus.ToString
        End Select
    End Function

    ''' <summary>Orders of a day (and the iDaysSpan after it) of a type and status, or order lOrderNo (-1 any).</summary>
    Public Function GetWebOrders(ByVal dtDate As Date, ByVal iDaysSpan As Integer, ByVal eType As eOrderType, ByVal eStatus As eOrderStatus, ByVal lOrderNo As Long,
                                 ByVal bIgnoreOrderStatus As Boolean, ByVal bKeepInDatabase As Boolean) As cGetWebOrdersResult
        ' When bKeepInDatabase is True, each returned order is saved locally through SaveOrder,
        ' just as polled orders are.
        Dim objResult As cGetWebOrdersResult = CallService(Function(s, t) s.GetWebOrders(t, LocationCode, TerminalNo, dtDate.Day, dtDate.Month, dtDate.Year, iDaysSpan,
                                                                                         eType, eStatus, lOrderNo, bIgnoreOrderStatus), 205)
        If bKeepInDatabase AndAlso objResult IsNot Nothing AndAlso objResult.m_arrRecs IsNot Nothing Then
            For Each objRec As cWebOrderRec In objResult.m_arrRecs
                If objRec IsNot Nothing Then SaveOrder(objRec)
            Next
        End If
        Return objResult
    End Function

    Public Function UpdateWebOrdersStatus(ByVal lOrderNo As Long, ByVal eNewOrderStatus As eOrderStatus, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer,
                                          ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal bOffline As Boolean) As cUpdateTotalsResult
        Return CallService(Function(s, t) s.UpdateWebOrdersStatus(t, LocationCode, TerminalNo, lOrderNo, eNewOrderStatus, iDay, iMonth, iYear, iHour, iMin, iSec, bOffline), 206)
    End Function

    Public Function UpdateReceiptPrintedStatus(ByVal lOrderNo As Long, ByVal eNewPrintedStatus As ePrintOrderStatus) As cUpdateTotalsResult
        Return CallService(Function(s, t) s.UpdateReceiptPrintedStatus(t, LocationCode, TerminalNo, lOrderNo, eNewPrintedStatus), 207)
    End Function

    ''' <summary>Accepts or rejects an order at the store.</summary>
    Public Function UpdateWebOrdersAcceptStatus(ByVal lCustomerID As Long, ByVal lOrderNo As Long, ByVal eStatus As eAtStoreStatus, ByVal dPayTotal As Double) As cUpdateAtStoreStatusResult
        Return CallService(Function(s, t) s.UpdateAtStoreStatus(t, LocationCode, TerminalNo, lOrderNo, Nothing, eStatus, dPayTotal), 208)
    End Function

    Public Function AddPayment(ByVal lCustomerID As Long, ByVal lOrderNo As Long, ByVal lMediaNo As Long, ByVal dValue As Double) As cAddPaymentResult
        Return CallService(Function(s, t) s.AddPayment(t, LocationCode, TerminalNo, lCustomerID, lOrderNo, lMediaNo, dValue), 209)
    End Function
#End Region

#Region "Senders on a thread"
    ''' <summary>Sends a keyboard key's PLU allocation to the service on a thread.</summary>
    Public Class cSendAllocatePLU
        ''' <summary>
        ''' Each send makes its own client with no proxy and disposes it in Using once the call
        ''' ends. The background thread does not keep the process alive. A nested class may call the
        ''' private CallService.
        ''' </summary>
        Public Sub SendAllocatePLU(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String,
                                   ByVal szPassword As String, ByVal lKeyboardNo As Long, ByVal iPageNo As Integer, ByVal iRow As Integer, ByVal iCol As Integer, ByVal szKeyText As String,
                                   ByVal lPluNo As Long, ByVal lOldPluNo As Long, ByVal dtBusDate As Date, ByVal szPosGUID As String)
            Dim objThread As New Threading.Thread(
                Sub()
                    Using objAPI As New cWebOrdersAPI(objThisEcr, szAppPath, szCompanyCode, szLocation, szUserName, szPassword, szPosGUID, "SendAllocatePLU", Nothing)
                        ' Sends szLocation and objThisEcr.EcrNo directly rather than the client's
                        ' LocationCode and TerminalNo properties.
                        objAPI.CallService(Function(s, t) s.UpdatePluKeyboardAllocation(t, szLocation, objThisEcr.EcrNo, lKeyboardNo, iPageNo, iRow, iCol, szKeyText, lPluNo,
                                                                                         dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, lOldPluNo), 210)
                    End Using
                End Sub)
            objThread.IsBackground = True
            objThread.Start()
        End Sub
    End Class

    ''' <summary>Sends PLUs' enabled or disabled state (a comma list) to the service on a thread.</summary>
    Public Class cSendPluStock
        Public Sub SendMultiEnabledDisabled(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String,
                                            ByVal szPassword As String, ByVal arrPlus As ArrayList, ByVal eInUse As eInuse, ByVal szPosGUID As String, ByVal bOnThread As Boolean,
                                            ByVal bFromEOD As Boolean, ByVal lStockQty As Long)
            ' The list is joined on the caller's thread before any thread starts; for example,
            ' items 12 and 40 become "12,40".
            Dim szPlus As String = String.Join(",", arrPlus.ToArray().Select(Function(o) CStr(o)))
            Dim objSend As Action =
                Sub()
                    Using objAPI As New cWebOrdersAPI(objThisEcr, szAppPath, szCompanyCode, szLocation, szUserName, szPassword, szPosGUID, "SendMultiEnabledDisabled", Nothing)
                        objAPI.CallService(Function(s, t) s.UpdateMultiPluStockLevel(t, szLocation, objThisEcr.EcrNo, szPlus, eInUse, bFromEOD), 211)
                    End Using
                End Sub
            ' When bOnThread is False the call runs inline and the caller waits for the service to
            ' answer or fail.
            If bOnThread Then
                Dim objThread As New Threading.Thread(Sub() objSend())
                objThread.IsBackground = True
                objThread.Start()
            Else
                objSend()
            End If
        End Sub
    End Class
#End Region

End Class
