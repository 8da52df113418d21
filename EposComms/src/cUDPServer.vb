''' <summary>
''' Listens for the other terminals' packets on the IRC port. A presence broadcast is answered at
''' once with this terminal's details (a VLan scan with its VLan); packets of this VLan (or of VLan
''' 0) are queued for the engine, which takes them with GetNextPumpQueItem, or, when the server was
''' started without the queue, handed on at once by DataRecieved.
''' </summary>
Public Class cUDPServer

    Public Event DataRecieved(ByVal sender As Object, ByVal e As cUDPSender.UDPSenderEventArgs)

    Private m_objBase As Object
    Private m_szAppPath As String = String.Empty
    Private m_objSocket As UdpClient = Nothing
    Private m_objThread As Thread = Nothing
    Private m_objQueue As New Queue
    Private m_bUsePumpQue As Boolean

    ''' <summary>This terminal: its VLan filters the packets and its details answer broadcasts.</summary>
    Public ThisEcr As cECRRec

    Public Class cPumpQueItem
        Public m_objUDPSession As cUDPSession
        Public m_objEndPoint As IPEndPoint
    End Class

    ''' <summary>objBase is the till's base form that owns the server.</summary>
    Public Sub New(ByVal objBase As Object)
        m_objBase = objBase
    End Sub

    Public ReadOnly Property UsePumpQue() As Boolean
        Get
            Return m_bUsePumpQue
        End Get
    End Property

    Public ReadOnly Property PumpQueLength() As Integer
        Get
            SyncLock m_objQueue
                Return m_objQueue.Count
            End SyncLock
        End Get
    End Property

    Public Function GetNextPumpQueItem() As cPumpQueItem
        SyncLock m_objQueue
            If m_objQueue.Count = 0 Then Return Nothing
            Return CType(m_objQueue.Dequeue(), cPumpQueItem)
        End SyncLock
    End Function

    ''' <summary>
    ''' Starts listening on iPort (a running server is stopped first). False when the port can't
    ''' be opened.
    ''' </summary>
    Public Function StartServer(ByVal szAppPath As String, ByVal iPort As Integer, ByVal objThisEcr As cECRRec, ByVal bUsePumpQue As Boolean) As Boolean
        StopServer()
        m_szAppPath = szAppPath
        ThisEcr = objThisEcr
        m_bUsePumpQue = bUsePumpQue
        Try
            m_objSocket = New UdpClient()
            m_objSocket.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            m_objSocket.Client.Bind(New IPEndPoint(IPAddress.Any, iPort))
            m_objSocket.EnableBroadcast = True
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.eIRCMessages, "UDP Server Port " & iPort & " EX: " & ex.Message)
            StopServer()
            Return False
        End Try
        m_objThread = New Thread(AddressOf Listen)
        m_objThread.IsBackground = True
        m_objThread.Name = "cUDPServer " & iPort
        m_objThread.Start()
        Return True
    End Function

    Public Sub StopServer()
        Dim objSocket As UdpClient = m_objSocket
        m_objSocket = Nothing
        If objSocket IsNot Nothing Then
            Try
                objSocket.Close()
            Catch ex As Exception
            End Try
        End If
        If m_objThread IsNot Nothing Then
            m_objThread.Join(1000)
            m_objThread = Nothing
        End If
    End Sub

    Private Sub Listen()
        Do
            Dim objSocket As UdpClient = m_objSocket
            If objSocket Is Nothing Then Exit Do
            Dim objRemote As New IPEndPoint(IPAddress.Any, 0)
            Dim arrBytes() As Byte
            Try
                arrBytes = objSocket.Receive(objRemote)
            Catch ex As Exception
                Exit Do
            End Try
            Dim objPacket As New cUDPDataBuffer2
            If objPacket.AddData(arrBytes) Then HandlePacket(objPacket, objRemote)
        Loop
    End Sub

    Private Sub HandlePacket(ByVal objPacket As cUDPDataBuffer2, ByVal objRemote As IPEndPoint)
        Dim objSession As New cUDPSession(m_szAppPath, objRemote, ThisEcr)
        objSession.m_DataRecieved = objPacket

        If objPacket.JobCode = cUDPSender.eIRCJobTypes.IR_ScanForVLans Then
            If ThisEcr IsNot Nothing Then objSession.SendReply(cUDPSender.eIRCJobTypes.IR_ScanForVLans, CStr(ThisEcr.VLan))
            objSession.Close()
            Return
        End If

        If ThisEcr IsNot Nothing AndAlso objPacket.VLan <> 0 AndAlso objPacket.VLan <> ThisEcr.VLan Then
            objSession.Close()
            Return
        End If

        Select Case objPacket.JobCode
            Case cUDPSender.eIRCJobTypes.BroadCast, cUDPSender.eIRCJobTypes.BroadcastIPAddress, cUDPSender.eIRCJobTypes.eSetECRConfig
                If ThisEcr IsNot Nothing Then objSession.SendReply(objPacket.JobCode, ThisEcr.TCPSendString)
        End Select

        If m_bUsePumpQue Then
            Dim objItem As New cPumpQueItem
            objItem.m_objUDPSession = objSession
            objItem.m_objEndPoint = objRemote
            SyncLock m_objQueue
                m_objQueue.Enqueue(objItem)
            End SyncLock
        Else
            RaiseEvent DataRecieved(Me, New cUDPSender.UDPSenderEventArgs(objPacket, objRemote))
            objSession.Close()
        End If
    End Sub

End Class
