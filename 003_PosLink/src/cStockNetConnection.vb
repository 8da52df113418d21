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

    ''' <summary>Separates the fields of a request and of a reply.</summary>
    Public Const FIELD_SEPARATOR As Char = ChrW(30)
    ''' <summary>Ends each request and each reply.</summary>
    Public Const PACKET_END As Integer = 10

    Private m_eVersion As eVersion
    Private WithEvents m_objServer As EposComms.cSimpleTCPServer
    Private m_szAppPath As String = String.Empty
    Private ReadOnly m_objHeldOrders As New Dictionary(Of String, cHeldOrder)

    Public Sub New(ByVal eVersionNo As eVersion)
        m_eVersion = eVersionNo
    End Sub

    Public ReadOnly Property VersionNo As eVersion
        Get
            Return m_eVersion
        End Get
    End Property

    ''' <summary>
    ''' Starts listening for requests. The port is the one set on the table reservation (ResLink)
    ''' interface, which shares this connection: version 1 listens on it, version 2 on the next
    ''' port up. Nothing listens while no port is set.
    ''' </summary>
    Public Sub Init(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec)
        Close()
        m_szAppPath = szAppPath
        Dim objResInterface As EposDatabase.cInterfaces.cTableResInterface = DirectCast(New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eResLink, szAppPath), EposDatabase.cInterfaces.cTableResInterface)
        If objResInterface Is Nothing OrElse objResInterface.Port <= 0 Then Exit Sub
        Dim iPort As Integer = objResInterface.Port + If(m_eVersion = eVersion.eV2, 1, 0)
        m_objServer = New EposComms.cSimpleTCPServer
        If m_objServer.StartServer(iPort, szAppPath, True, PACKET_END, 0, EposComms.cSimpleTCPServer.eEncodingMethod.eClearText) Then
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.ePosLinkLog, "StockNet " & m_eVersion.ToString & " Listening On Port " & iPort & " Terminal " & objThisEcr.EcrNo)
        Else
            m_objServer = Nothing
        End If
    End Sub

    ''' <summary>Stops listening and lets go of any orders still held.</summary>
    Public Sub Close()
        If m_objServer IsNot Nothing Then
            m_objServer.StopServer()
            m_objServer = Nothing
        End If
        SyncLock m_objHeldOrders
            m_objHeldOrders.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Each request is one line of fields (0: the sender's tag, 1: the job, 2: the request id,
    ''' then the job's data). The reply goes back as the tag, the reply job, the request id and the
    ''' handler's reply fields.
    ''' </summary>
    Private Sub m_objServer_OnPacketsRecieved(ByVal sender As Object, ByVal e As EposComms.cSimpleTCPServer.TCPServerEventArgs) Handles m_objServer.OnPacketsRecieved
        Dim objReadRes As New EposComms.cSocket.cReadResult
        objReadRes.m_szData = e.Message.TrimEnd(ControlChars.Cr)
        objReadRes.m_szSeparator = FIELD_SEPARATOR
        objReadRes.m_eErrorCode = EposComms.cSocket.eErrorCodes.Success
        Dim eReplyJob As eJobCode = CType(objReadRes.IntValue(1), eJobCode)
        Dim szReplyData As String = String.Empty
        Dim szRequestID As String = objReadRes.StringValue(2)
        Try
            RaiseEvent OnDataRecieved(Me, objReadRes, eReplyJob, szReplyData, szRequestID)
        Catch ex As Exception
            EposDatabase.cUtilities.DoAssert(ex, EposDatabase.cLog.eLogType.ePosLinkLog, m_szAppPath, "StockNet OnDataRecieved")
            szReplyData = "1" & FIELD_SEPARATOR & ex.Message
        End Try
        e.ReplyData = String.Join(FIELD_SEPARATOR, New String() {objReadRes.StringValue(0), CInt(eReplyJob).ToString, szRequestID, szReplyData}) & ChrW(PACKET_END)
    End Sub

    ''' <summary>
    ''' Keeps an order under iHeldOrderID, with its transaction, until ActionHeldOrder releases it.
    ''' </summary>
    Public Function AddHeldOrder(ByVal iHeldOrderID As Integer, ByVal objOrder As cPepperRequests.cPosLinkOrder, ByVal objPepperOrder As EposDatabase.cTransaction.cGetPepperOrderJsonResult, ByVal objTrans As EposDatabase.cTransaction, ByVal objClerk As EposDatabase.cClerkRec, ByVal objEcr As EposDatabase.cECRRec, ByVal eReplyJob As eJobCode) As cAddHeldOrderResult
        Dim objResult As New cAddHeldOrderResult
        Dim objHeld As New cHeldOrder
        objHeld.m_objOrder = objOrder
        objHeld.m_objPepperRes = objPepperOrder
        objHeld.m_objTrans = objTrans
        SyncLock m_objHeldOrders
            If m_objHeldOrders.ContainsKey(iHeldOrderID.ToString) Then
                objResult.m_bError = True
                objResult.m_szError = "Held Order " & iHeldOrderID & " Already Exists"
                Return objResult
            End If
            m_objHeldOrders.Add(iHeldOrderID.ToString, objHeld)
        End SyncLock
        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ePosLinkLog, "Held Order " & iHeldOrderID & " (" & eReplyJob.ToString & ") Clerk " & objClerk.ClerkID & " Terminal " & objEcr.EcrNo)
        Return objResult
    End Function

    ''' <summary>
    ''' Releases a held order: it leaves the held list and is returned, to be added to the till
    ''' (bAddToPOS) or stored as it was.
    ''' </summary>
    Public Function ActionHeldOrder(ByVal szOrderID As String, ByVal bAddToPOS As Boolean) As cActionHeldOrderResult
        Dim objResult As New cActionHeldOrderResult
        SyncLock m_objHeldOrders
            If m_objHeldOrders.TryGetValue(szOrderID, objResult.m_objOrder) Then
                m_objHeldOrders.Remove(szOrderID)
            End If
        End SyncLock
        If objResult.m_objOrder Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = "Held Order " & szOrderID & " Not Found"
        Else
            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ePosLinkLog, "Released Held Order " & szOrderID & If(bAddToPOS, " To POS", " Unchanged"))
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' The reply to one request, built field by field.
    ''' </summary>
    Public Class cResponse
        Private ReadOnly m_arrFields As New List(Of String)

        ''' <summary>Sets field iField (from 1) of the reply; fields left unset go back empty.</summary>
        Public Sub AddResponseData(ByVal iField As Integer, ByVal objValue As Object)
            Do While m_arrFields.Count < iField
                m_arrFields.Add(String.Empty)
            Loop
            m_arrFields(iField - 1) = If(objValue Is Nothing, String.Empty, Convert.ToString(If(TypeOf objValue Is [Enum], CInt(objValue), objValue), Globalization.CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>The reply's fields, joined by the field separator.</summary>
        Public ReadOnly Property ReplyData As String
            Get
                Return String.Join(FIELD_SEPARATOR, m_arrFields)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A held order as the connection keeps it.
    ''' </summary>
    Public Class cHeldOrder
        Public m_objPepperRes As EposDatabase.cTransaction.cGetPepperOrderJsonResult
        Public m_objOrder As cPepperRequests.cPosLinkOrder
        Public m_objTrans As EposDatabase.cTransaction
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
