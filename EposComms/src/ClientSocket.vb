''' <summary>
''' A TCP connection that this terminal opens back to a payment device or manager: text is sent
''' with SendTCPData and replies are read up to an end marker.
''' </summary>
Public Class ClientSocket

    ''' <summary>
    ''' This stays Nothing until Connect succeeds and again after Disconnect. Available, SendTCPData
    ''' and ReadReply all check it before touching the stream.
    ''' </summary>
    Private m_objClient As TcpClient = Nothing
    Private m_iPortNo As Integer
    Private m_szIPAddr As String

    Public Class TcpReply
        ''' <summary>
        ''' The status starts as timeout, so a read loop that ends without enough markers reports a
        ''' timeout without setting anything.
        ''' </summary>
        Public m_eStatus As ClientSocket.TcpReply.StatusTypes = StatusTypes.eData_TIMEOUT
        ''' <summary>
        ''' This adds up the bytes of every read within one ReadReply call.
        ''' </summary>
        Public m_lBytesRecieved As Long
        Public ReplyString As String = String.Empty

        ''' <summary>
        ''' eData_OK, NoError and OK are all 0, so a status compares equal to any of the three.
        ''' </summary>
        Public Enum StatusTypes
            eData_OK = 0
            NoError = 0
            OK = 0
            eData_TIMEOUT = 1
            eData_NOTCONNECTED = 2
        End Enum
    End Class

    Public Sub New(ByVal iPortNo As Integer, ByVal szIPAddr As String)
        m_iPortNo = iPortNo
        m_szIPAddr = szIPAddr
    End Sub

    Public ReadOnly Property IPAddr() As String
        Get
            Return m_szIPAddr
        End Get
    End Property

    Public ReadOnly Property PortNo() As Integer
        Get
            Return m_iPortNo
        End Get
    End Property

    ''' <summary>
    ''' This gives 0 rather than throwing when there is no connection, so WaitForData's loop can
    ''' test it freely.
    ''' </summary>
    Public ReadOnly Property Available() As Integer
        Get
            If m_objClient Is Nothing OrElse Not m_objClient.Connected Then Return 0
            Return m_objClient.Available
        End Get
    End Property

    ''' <summary>Connects within iTimeOutSeconds; False when that fails.</summary>
    Public Function Connect(ByVal iTimeOutSeconds As Integer) As Boolean
        ' Any earlier connection is closed first, so a repeated Connect does not leave the old
        ' client open.
        Disconnect()
        Dim objSocket As Socket = Nothing
        Dim objConnect As New cTCPTimeoutConnect(objSocket, iTimeOutSeconds, m_szIPAddr, m_iPortNo)
        ' On failure no TcpClient is made and m_objClient stays Nothing, because Disconnect has
        ' just cleared it.
        If Not objConnect.Connect() Then Return False
        m_objClient = New TcpClient()
        ' The connected socket becomes the TcpClient's Client, so GetStream and Available work
        ' through it.
        m_objClient.Client = objSocket
        Return True
    End Function

    Public Sub Disconnect()
        If m_objClient IsNot Nothing Then
            Try
                ' Errors from Close are ignored, and the field is cleared either way.
                m_objClient.Close()
            Catch ex As Exception
            End Try
            m_objClient = Nothing
        End If
    End Sub

    Public Function SendTCPData(ByVal szData As String) As Boolean
        ' This returns False without a connection, and also when the write throws, so callers
        ' never see an exception from sending.
        If m_objClient Is Nothing OrElse Not m_objClient.Connected Then Return False
        Try
            Dim arrBytes() As Byte = cTCPServer2.ConvertStringToByteArray(szData)
            m_objClient.GetStream().Write(arrBytes, 0, arrBytes.Length)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Waits up to dSeconds for data to arrive; the bytes waiting (0 when none came).</summary>
    Public Function WaitForData(ByVal dSeconds As Double) As Integer
        Dim objWatch As Stopwatch = Stopwatch.StartNew()
        ' The loop polls every 10 ms and stops on data, on dSeconds passing, or when the client is
        ' cleared. For example, 0.5 seconds allows about 50 sleeps.
        Do While Available = 0 AndAlso objWatch.Elapsed.TotalSeconds < dSeconds AndAlso m_objClient IsNot Nothing
            Thread.Sleep(10)
        Loop
        Return Available
    End Function

    ''' <summary>Reads until szEndMarker has arrived, or iTimeOutSec has passed.</summary>
    Public Function GetReply(ByVal szEndMarker As String, ByVal iTimeOutSec As Integer) As TcpReply
        Return ReadReply(szEndMarker, 1, iTimeOutSec, 10)
    End Function

    ''' <summary>Reads until szEndMarker has arrived iMarkers times, or iTimeOutSec has passed.</summary>
    Public Function GetReply2(ByVal szEndMarker As String, ByVal iMarkers As Integer, ByVal iTimeOutSec As Integer) As TcpReply
        Return ReadReply(szEndMarker, iMarkers, iTimeOutSec, 10)
    End Function

    ''' <summary>
    ''' As GetReply2 without pausing between reads; with iMarkers 0 whatever has arrived is taken
    ''' as soon as anything comes.
    ''' </summary>
    Public Function GetReplyNoDelay(ByVal szEndMarker As String, ByVal iMarkers As Integer, ByVal iTimeOutSec As Integer) As TcpReply
        ' A pause of 0 makes ReadReply call Thread.Sleep(0), which only yields the thread rather
        ' than waiting 10 ms.
        Return ReadReply(szEndMarker, iMarkers, iTimeOutSec, 0)
    End Function

    Private Function ReadReply(ByVal szEndMarker As String, ByVal iMarkers As Integer, ByVal iTimeOutSec As Integer, ByVal iPauseMs As Integer) As TcpReply
        Dim objReply As New TcpReply
        If m_objClient Is Nothing OrElse Not m_objClient.Connected Then
            objReply.m_eStatus = TcpReply.StatusTypes.eData_NOTCONNECTED
            Return objReply
        End If

        Dim objText As New Text.StringBuilder
        Dim objWatch As Stopwatch = Stopwatch.StartNew()
        Try
            Do
                If m_objClient.Available > 0 Then
                    ' The buffer is sized to exactly the bytes waiting, so one Read takes them all
                    ' without blocking for more.
                    Dim arrBuffer(m_objClient.Available - 1) As Byte
                    Dim iRead As Integer = m_objClient.GetStream().Read(arrBuffer, 0, arrBuffer.Length)
                    objReply.m_lBytesRecieved += iRead
                    ' Code page 28591 (ISO-8859-1) maps each byte to one character, so text joined
                    ' across reads matches what was sent.
                    objText.Append(Text.Encoding.GetEncoding(28591).GetString(arrBuffer, 0, iRead))
                    Dim szText As String = objText.ToString()
                    ' The whole text so far is searched on each read, so a marker split across two
                    ' reads is still counted. With marker "#" and iMarkers 2, "A#B" gives 1 and
                    ' the loop goes on; a further "C#" makes "A#BC#", giving 2 and OK. With
                    ' iMarkers 0, the first read that brings anything ends the loop.
                    If iMarkers = 0 OrElse CountOf(szText, szEndMarker) >= iMarkers Then
                        objReply.m_eStatus = TcpReply.StatusTypes.eData_OK
                        Exit Do
                    End If
                ElseIf objWatch.Elapsed.TotalSeconds >= iTimeOutSec Then
                    Exit Do
                ElseIf iPauseMs > 0 Then
                    Thread.Sleep(iPauseMs)
                Else
                    Thread.Sleep(0)
                End If
            Loop
        Catch ex As Exception
            ' A failed read reports not connected, but the text gathered before it is still
            ' returned below.
            objReply.m_eStatus = TcpReply.StatusTypes.eData_NOTCONNECTED
        End Try
        ' ReplyString is filled on every path, so a timeout still hands back whatever part
        ' arrived.
        objReply.ReplyString = objText.ToString()
        Return objReply
    End Function

    Private Shared Function CountOf(ByVal szText As String, ByVal szMarker As String) As Integer
        ' An empty marker counts 0, so with iMarkers of 1 or more it never completes and the read
        ' runs until the timeout.
        If String.IsNullOrEmpty(szMarker) Then Return 0
        Dim iCount As Integer = 0
        Dim iPos As Integer = szText.IndexOf(szMarker, StringComparison.Ordinal)
        Do While iPos >= 0
            iCount += 1
            ' The search resumes after the whole marker, so matches do not overlap: "aaa" holds
            ' "aa" once.
            iPos = szText.IndexOf(szMarker, iPos + szMarker.Length, StringComparison.Ordinal)
        Loop
        Return iCount
    End Function

End Class
