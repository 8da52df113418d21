''' <summary>
''' Sends one job to the other terminals and gathers their replies. RunJob sends to one terminal,
''' or to every terminal on the network as a broadcast; RunJobForTerminals sends it by UDP to each
''' terminal of the IRC table (or as one broadcast), RunJobTCP over TCP to each terminal's
''' listener. The packet goes out from, and the replies come back to, the reply port.
''' </summary>
Public Class cUDPSender

    Public Event DataRecieved(ByVal sender As Object, ByVal e As UDPSenderEventArgs)
    Public Event RunJobComplete(ByVal sender As Object, ByVal e As RunJobEventArgs)

    Private Const REPLY_WAIT_MS As Integer = 2000
    Private Const TCP_CONNECT_SECONDS As Integer = 3

    Private m_szAppPath As String
    Private m_eJobCode As eIRCJobTypes
    Private m_szData As String
    Private m_objThisEcr As cECRRec
    Private m_bDontBroadcast As Boolean
    Private m_iPort As Integer
    Private m_iReplyPort As Integer
    Private m_objSocket As UdpClient = Nothing
    Private m_arrReplies As New ArrayList

    ''' <summary>Replies are taken from every VLan, and the job goes out as VLan 0.</summary>
    Public IgnoreVlan As Boolean
    ''' <summary>RunJobForTerminals and RunJobTCP send to this terminal as well.</summary>
    Public SendToAllTerminals As Boolean
    ''' <summary>The first reply of the last run, Nothing when none came.</summary>
    Public JobResponse As cUDPDataBuffer2 = Nothing

    Public Class RunJobEventArgs
        Inherits EventArgs

        Public m_bOK As Boolean
        Public m_iSent As Integer

        Public Sub New(ByVal bOK As Boolean, ByVal iSent As Integer)
            m_bOK = bOK
            m_iSent = iSent
        End Sub
    End Class

    Public Class UDPSenderEventArgs
        Inherits EventArgs

        Public Packet As cUDPDataBuffer2
        Public RemoteEndPoint As IPEndPoint

        Public Sub New(ByVal objPacket As cUDPDataBuffer2, ByVal objRemoteEndPoint As IPEndPoint)
            Packet = objPacket
            RemoteEndPoint = objRemoteEndPoint
        End Sub
    End Class

    Public Enum eIRCJobTypes
        BroadCast
        BroadcastIPAddress
        ClerkLogoff
        DisableEnableItem
        eGetStockLinkUpdatesNow
        eHelpCall
        eHelpCallAnswered
        eHelpCallCancel
        eMediaExchRate
        ePluDisabled
        eRunEOD
        eSetClerkSettings
        eSetCountDownStockQty
        eSetECRConfig
        eTableWaitTime
        eToggleTimedEvent
        ExternalStockURL
        IR_ScanForVLans
        OLIR
        PassClerkDevice
        PluStockUpdate
        SendKioskRedirect
        SetClerkPin
        SetDisabledResult
        SetPluStockQty
    End Enum

    Public Sub New(ByVal szAppPath As String, ByVal eJobCode As eIRCJobTypes, ByVal szData As String, ByVal objThisEcr As cECRRec, ByVal bDontBroadcast As Boolean, ByVal iPort As Integer, ByVal iReplyPort As Integer)
        m_szAppPath = szAppPath
        m_eJobCode = eJobCode
        m_szData = If(szData, String.Empty)
        m_objThisEcr = objThisEcr
        m_bDontBroadcast = bDontBroadcast
        m_iPort = iPort
        m_iReplyPort = iReplyPort
    End Sub

    ''' <summary>Every reply of the last run (cUDPDataBuffer2), in the order they came.</summary>
    Public ReadOnly Property ReplyData() As ArrayList
        Get
            Return m_arrReplies
        End Get
    End Property

    ''' <summary>Replies from another address that carry this terminal's number.</summary>
    Public ReadOnly Property SameTerminalOnNetwork() As Integer
        Get
            Return CountReplies(Function(p) p.FromEcr = m_objThisEcr.EcrNo)
        End Get
    End Property

    ''' <summary>Replies from another address that carry this terminal's licence number.</summary>
    Public ReadOnly Property SameLicenceOnNetwork() As Integer
        Get
            Return CountReplies(Function(p) m_objThisEcr.LicenceNo > 0 AndAlso p.LicenceNo = m_objThisEcr.LicenceNo)
        End Get
    End Property

    ''' <summary>
    ''' Sends the job to objEcr, or as a broadcast when objEcr is Nothing, and waits for the
    ''' replies (a reply from objEcr ends the wait). True when at least one reply came.
    ''' </summary>
    Public Function RunJob(ByVal objEcr As cECRRec) As Boolean
        m_arrReplies.Clear()
        JobResponse = Nothing
        If Not OpenSocket() Then Return False

        Dim objTarget As IPEndPoint = Nothing
        If objEcr Is Nothing Then
            objTarget = New IPEndPoint(IPAddress.Broadcast, m_iPort)
        Else
            Dim objAddress As IPAddress = Nothing
            If Not IPAddress.TryParse(objEcr.IPAddress, objAddress) Then Return False
            objTarget = New IPEndPoint(objAddress, m_iPort)
        End If
        If Not SendTo(objTarget) Then Return False

        GatherReplies(If(objEcr Is Nothing, Nothing, objTarget.Address))
        Return m_arrReplies.Count > 0
    End Function

    ''' <summary>
    ''' Sends the job by UDP to the terminals of the IRC table (only those of this terminal's
    ''' location with bLocationOnly), or as one broadcast unless the sender was told not to
    ''' broadcast; replies are gathered for a moment, then RunJobComplete is raised. With bOnThread
    ''' the work runs on a background thread.
    ''' </summary>
    Public Sub RunJobForTerminals(ByVal bOnThread As Boolean, ByVal eLog As cLog.eLogType, ByVal bLocationOnly As Boolean)
        RunOn(bOnThread, Sub()
                             Dim iSent As Integer = 0
                             m_arrReplies.Clear()
                             JobResponse = Nothing
                             If OpenSocket() Then
                                 If m_bDontBroadcast Then
                                     For Each objEcr As cECRRec In Terminals(bLocationOnly, True)
                                         Dim objAddress As IPAddress = Nothing
                                         If IPAddress.TryParse(objEcr.IPAddress, objAddress) AndAlso SendTo(New IPEndPoint(objAddress, m_iPort)) Then iSent += 1
                                     Next
                                 ElseIf SendTo(New IPEndPoint(IPAddress.Broadcast, m_iPort)) Then
                                     iSent = 1
                                 End If
                                 If iSent > 0 Then GatherReplies(Nothing)
                             End If
                             cLog.Log(m_szAppPath, eLog, "IRC Job " & m_eJobCode.ToString & " Sent " & iSent & " Replies " & m_arrReplies.Count)
                             RaiseEvent RunJobComplete(Me, New RunJobEventArgs(iSent > 0, iSent))
                         End Sub)
    End Sub

    ''' <summary>
    ''' Sends the job over TCP to the listener of each terminal of the IRC table (only those of
    ''' this terminal's location with bLocationOnly; those marked off line too with
    ''' bIncludeOffLine), then raises RunJobComplete.
    ''' </summary>
    Public Sub RunJobTCP(ByVal bOnThread As Boolean, ByVal eLog As cLog.eLogType, ByVal bLocationOnly As Boolean, ByVal bIncludeOffLine As Boolean)
        RunOn(bOnThread, Sub()
                             Dim iSent As Integer = 0
                             Dim arrPacket() As Byte = MakePacket().ToBytes()
                             For Each objEcr As cECRRec In Terminals(bLocationOnly, Not bIncludeOffLine)
                                 Dim objSocket As Socket = Nothing
                                 Dim objConnect As New cTCPTimeoutConnect(objSocket, TCP_CONNECT_SECONDS, objEcr.IPAddress, m_iPort)
                                 If objConnect.Connect() Then
                                     Try
                                         objSocket.Send(arrPacket)
                                         objSocket.Send(New Byte() {cSimpleTCPServer.IRC_PACKET_END})
                                         iSent += 1
                                     Catch ex As Exception
                                         cLog.Log(m_szAppPath, eLog, "IRC TCP Job " & m_eJobCode.ToString & " To " & objEcr.IPAddress & " EX: " & ex.Message)
                                     End Try
                                     objConnect.CloseSocket(objSocket)
                                 Else
                                     cLog.Log(m_szAppPath, eLog, "IRC TCP Job " & m_eJobCode.ToString & " No Connection To " & objEcr.IPAddress)
                                 End If
                             Next
                             RaiseEvent RunJobComplete(Me, New RunJobEventArgs(iSent > 0, iSent))
                         End Sub)
    End Sub

    Public Sub CloseSocket()
        Dim objSocket As UdpClient = m_objSocket
        m_objSocket = Nothing
        If objSocket IsNot Nothing Then
            Try
                objSocket.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Data of a SetClerkPin or PassClerkDevice job: the fields in argument order, one a line.
    ''' </summary>
    Public Shared Function FormatIRCSetClerkDeviceData(ByVal lClerkID As Long, ByVal eDeviceMethod As Integer, ByVal szValue As String, ByVal iOnlyAllowedOnEcr As Integer, ByVal iOnlyAllowedOnPosLocation As Integer, ByVal iPaymentOnlyOnEcr As Integer) As String
        Return JoinFields(lClerkID, eDeviceMethod, szValue, iOnlyAllowedOnEcr, iOnlyAllowedOnPosLocation, iPaymentOnlyOnEcr)
    End Function

    ''' <summary>
    ''' Data of an eSetClerkSettings job: the fields in argument order, one a line.
    ''' </summary>
    Public Shared Function FormatSetClerkSettings(ByVal lClerkID As Long, ByVal iOnlyAllowedOnEcr As Integer, ByVal iCashDrawer As Integer, ByVal iOnlyAllowedOnPosLocation As Integer, ByVal iPaymentOnlyOnEcr As Integer) As String
        Return JoinFields(lClerkID, iOnlyAllowedOnEcr, iCashDrawer, iOnlyAllowedOnPosLocation, iPaymentOnlyOnEcr)
    End Function

    ''' <summary>
    ''' Data of a SetPluStockQty or PluStockUpdate job: the fields in argument order, one a line
    ''' (flags as 1 or 0, the date as its parts).
    ''' </summary>
    Public Shared Function FormatSetPLUStockData(ByVal eMode As Integer, ByVal lOffset As Long, ByVal dQtyToDeduct As Double, ByVal bEnableCountdown As Boolean, ByVal bProhibitSaleBelowZero As Boolean, ByVal dCountDownQty As Double, ByVal eType As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal bFlag1 As Boolean, Optional ByVal bAdvancedSystem As Boolean = False, Optional ByVal bFlag3 As Boolean = False, Optional ByVal bFlag4 As Boolean = False, Optional ByVal dValue As Double = 0, Optional ByVal eNotifyApiState As Integer = 0, Optional ByVal eKeyboardChange As Integer = 0) As String
        Return JoinFields(eMode, lOffset, dQtyToDeduct, bEnableCountdown, bProhibitSaleBelowZero, dCountDownQty, eType, iDay, iMonth, iYear, iHour, iMin, iSec, bFlag1, bAdvancedSystem, bFlag3, bFlag4, dValue, eNotifyApiState, eKeyboardChange)
    End Function

    Private Shared Function JoinFields(ByVal ParamArray arrValues() As Object) As String
        Dim arrText(arrValues.Length - 1) As String
        For i As Integer = 0 To arrValues.Length - 1
            If TypeOf arrValues(i) Is Boolean Then
                arrText(i) = If(CBool(arrValues(i)), "1", "0")
            ElseIf TypeOf arrValues(i) Is Double Then
                arrText(i) = CDbl(arrValues(i)).ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                arrText(i) = If(arrValues(i) Is Nothing, String.Empty, CStr(arrValues(i)))
            End If
        Next
        Return String.Join(vbLf, arrText)
    End Function

    ''' <summary>The job's packet; a presence or configuration broadcast sent without data carries this terminal's record, which the receivers store.</summary>
    Private Function MakePacket() As cUDPDataBuffer2
        Dim szData As String = m_szData
        If szData.Length = 0 AndAlso m_objThisEcr IsNot Nothing AndAlso (m_eJobCode = eIRCJobTypes.BroadCast OrElse m_eJobCode = eIRCJobTypes.BroadcastIPAddress OrElse m_eJobCode = eIRCJobTypes.eSetECRConfig) Then szData = m_objThisEcr.TCPSendString
        Dim objPacket As New cUDPDataBuffer2(m_eJobCode, szData, m_objThisEcr)
        If IgnoreVlan Then objPacket.VLan = 0
        Return objPacket
    End Function

    Private Function OpenSocket() As Boolean
        If m_objSocket IsNot Nothing Then Return True
        Try
            m_objSocket = New UdpClient()
            m_objSocket.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            m_objSocket.Client.Bind(New IPEndPoint(IPAddress.Any, m_iReplyPort))
            m_objSocket.EnableBroadcast = True
            Return True
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.eIRCMessages, "IRC Reply Port " & m_iReplyPort & " EX: " & ex.Message)
            CloseSocket()
            Return False
        End Try
    End Function

    Private Function SendTo(ByVal objTarget As IPEndPoint) As Boolean
        Try
            Dim arrPacket() As Byte = MakePacket().ToBytes()
            m_objSocket.Send(arrPacket, arrPacket.Length, objTarget)
            Return True
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.eIRCMessages, "IRC Job " & m_eJobCode.ToString & " To " & objTarget.ToString & " EX: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads replies for a moment, raising DataRecieved for each one of this VLan (any VLan with
    ''' IgnoreVlan). A reply from objFrom ends the wait at once.
    ''' </summary>
    Private Sub GatherReplies(ByVal objFrom As IPAddress)
        Dim objWatch As Stopwatch = Stopwatch.StartNew()
        Do While m_objSocket IsNot Nothing AndAlso objWatch.ElapsedMilliseconds < REPLY_WAIT_MS
            Dim objSocket As UdpClient = m_objSocket
            Try
                If objSocket.Available = 0 Then
                    Thread.Sleep(20)
                    Continue Do
                End If
                Dim objRemote As New IPEndPoint(IPAddress.Any, 0)
                Dim arrBytes() As Byte = objSocket.Receive(objRemote)
                Dim objPacket As New cUDPDataBuffer2
                If objPacket.AddData(arrBytes) Then
                    If IgnoreVlan OrElse objPacket.VLan = 0 OrElse m_objThisEcr Is Nothing OrElse objPacket.VLan = m_objThisEcr.VLan Then
                        m_arrReplies.Add(objPacket)
                        If JobResponse Is Nothing Then JobResponse = objPacket
                        RaiseEvent DataRecieved(Me, New UDPSenderEventArgs(objPacket, objRemote))
                        If objFrom IsNot Nothing AndAlso objRemote.Address.Equals(objFrom) Then Exit Do
                    End If
                End If
            Catch ex As Exception
                Exit Do
            End Try
        Loop
    End Sub

    Private Function CountReplies(ByVal fnMatch As Func(Of cUDPDataBuffer2, Boolean)) As Integer
        Dim iCount As Integer = 0
        If m_objThisEcr Is Nothing Then Return 0
        For Each objPacket As cUDPDataBuffer2 In m_arrReplies
            If objPacket.IPAddress <> m_objThisEcr.IPAddress AndAlso fnMatch(objPacket) Then iCount += 1
        Next
        Return iCount
    End Function

    ''' <summary>
    ''' The terminals of the IRC table with an address, other than this one unless
    ''' SendToAllTerminals.
    ''' </summary>
    Private Function Terminals(ByVal bLocationOnly As Boolean, ByVal bOnLineOnly As Boolean) As ArrayList
        Dim arrTerminals As New ArrayList
        Dim objIRC As New cIRCFile
        If objIRC.Open("SELECT * FROM IRC", True) Then
            Do While Not objIRC.EOF
                Dim objEcr As New cECRRec
                objEcr.InitFromIRCDatabase(objIRC)
                Dim bThis As Boolean = m_objThisEcr IsNot Nothing AndAlso objEcr.EcrNo = m_objThisEcr.EcrNo
                If objEcr.IPAddress.Length > 0 AndAlso (SendToAllTerminals OrElse Not bThis) _
                    AndAlso (Not bLocationOnly OrElse m_objThisEcr Is Nothing OrElse objEcr.EcrLocation = m_objThisEcr.EcrLocation) _
                    AndAlso (Not bOnLineOnly OrElse objEcr.OnLine OrElse bThis) Then
                    arrTerminals.Add(objEcr)
                End If
                objIRC.MoveNext()
            Loop
        End If
        objIRC.Close()
        Return arrTerminals
    End Function

    Private Shared Sub RunOn(ByVal bOnThread As Boolean, ByVal objWork As Action)
        If bOnThread Then
            Dim objThread As New Thread(Sub() objWork())
            objThread.IsBackground = True
            objThread.Start()
        Else
            objWork()
        End If
    End Sub

End Class
