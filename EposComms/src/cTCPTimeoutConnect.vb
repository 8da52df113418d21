''' <summary>
''' Opens a TCP connection that gives up after a set number of seconds. The constructor hands the
''' caller a new socket through objSocket; Connect connects that socket and CloseSocket shuts it.
''' </summary>
Public Class cTCPTimeoutConnect

    Private m_objSocket As Socket
    Private m_iTimeOutSeconds As Integer
    Private m_szIP As String
    Private m_iPort As Integer

    Public Sub New(ByRef objSocket As Socket, ByVal iTimeOutSeconds As Integer, ByVal szIP As String, ByVal iPort As Integer)
        m_objSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        objSocket = m_objSocket
        m_iTimeOutSeconds = iTimeOutSeconds
        m_szIP = szIP
        m_iPort = iPort
    End Sub

    ''' <summary>
    ''' True once connected. A connection not made within the timeout, or refused, closes the
    ''' socket and gives False.
    ''' </summary>
    Public Function Connect() As Boolean
        Dim bConnected As Boolean = False

        Try
            Dim objWait As IAsyncResult = m_objSocket.BeginConnect(m_szIP, m_iPort, Nothing, Nothing)

            If objWait.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(Math.Max(m_iTimeOutSeconds, 0)), False) Then
                m_objSocket.EndConnect(objWait)
                bConnected = m_objSocket.Connected
            End If
        Catch ex As Exception
            bConnected = False
        End Try

        If Not bConnected Then
            Try
                m_objSocket.Close()
            Catch ex As Exception
            End Try
        End If

        Return bConnected
    End Function

    ''' <summary>
    ''' Ends a connect still in progress, from another thread: the socket is closed, so Connect
    ''' gives False straight away.
    ''' </summary>
    Public Sub AbortConnection()
        Try
            m_objSocket.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub CloseSocket(ByRef objSocket As Socket)
        If objSocket Is Nothing Then Exit Sub

        Try
            If objSocket.Connected Then objSocket.Shutdown(SocketShutdown.Both)
        Catch ex As Exception
        End Try

        Try
            objSocket.Close()
        Catch ex As Exception
        End Try

        objSocket = Nothing
    End Sub

End Class
