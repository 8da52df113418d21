' Stand-in for the outside single-instance library (SingleInstancing.SingleInstancing) that the
' till's Sub Main uses to keep one copy of the program running. Written from its callers: the first
' instance holds a listening socket on the loopback address, on a port worked out from the name it is
' given; a later instance cannot take that port, so it knows it is not the first, and its message is
' sent over that socket to the first instance's enforcer.

Namespace SingleInstancing

    ''' <summary>
    ''' The object of the first instance (the till's main form) that is told about later instances.
    ''' </summary>
    Public Interface ISingleInstanceEnforcer
        Sub OnMessageReceived(ByVal e As MessageEventArgs)
        Sub OnNewInstanceCreated(ByVal e As EventArgs)
    End Interface

    ''' <summary>
    ''' Carries the message that a later instance sent to the first one.
    ''' </summary>
    Public Class MessageEventArgs
        Inherits EventArgs

        Private m_objMessage As Object

        Public Sub New(ByVal objMessage As Object)
            m_objMessage = objMessage
        End Sub

        Public ReadOnly Property Message() As Object
            Get
                Return m_objMessage
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Builds the enforcer; the tracker calls it only in the first instance.
    ''' </summary>
    Public Delegate Function SingleInstanceEnforcerRetriever() As ISingleInstanceEnforcer

    Public Class SingleInstancingException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal szMessage As String)
            MyBase.New(szMessage)
        End Sub

        Public Sub New(ByVal szMessage As String, ByVal objInner As Exception)
            MyBase.New(szMessage, objInner)
        End Sub
    End Class

    ''' <summary>
    ''' Tells whether this is the first instance under a name. The first instance keeps its enforcer
    ''' and passes it each message that a later instance sends, until the tracker is disposed.
    ''' </summary>
    Public Class SingleInstanceTracker
        Implements IDisposable

        Private Const FIRST_PORT As Integer = 49152
        Private Const PORT_RANGE As Integer = 16384
        Private Const SEND_TIMEOUT_MS As Integer = 5000

        Private m_szName As String
        Private m_iPort As Integer
        Private m_objListener As TcpListener = Nothing
        Private m_objListenThread As Thread = Nothing
        Private m_objEnforcer As ISingleInstanceEnforcer = Nothing
        Private m_bFirstInstance As Boolean = False
        Private m_bDisposed As Boolean = False

        Public Sub New(ByVal szName As String, ByVal objEnforcerRetriever As SingleInstanceEnforcerRetriever)
            If String.IsNullOrEmpty(szName) Then
                Throw New ArgumentNullException("szName")
            End If

            m_szName = szName
            m_iPort = PortForName(szName)

            Try
                m_objListener = New TcpListener(IPAddress.Loopback, m_iPort)
                m_objListener.ExclusiveAddressUse = True
                m_objListener.Start()
                m_bFirstInstance = True
            Catch ex As SocketException
                m_objListener = Nothing
                m_bFirstInstance = False
            End Try

            If m_bFirstInstance Then
                Try
                    If objEnforcerRetriever IsNot Nothing Then
                        m_objEnforcer = objEnforcerRetriever()
                    End If
                Catch ex As Exception
                    StopListening()
                    Throw New SingleInstancingException("The enforcer could not be created", ex)
                End Try

                m_objListenThread = New Thread(AddressOf ListenLoop)
                m_objListenThread.IsBackground = True
                m_objListenThread.Name = "SingleInstanceTracker " & m_szName
                m_objListenThread.Start()
            End If
        End Sub

        Public ReadOnly Property IsFirstInstance() As Boolean
            Get
                Return m_bFirstInstance
            End Get
        End Property

        ''' <summary>
        ''' The enforcer made by the retriever; Nothing in a later instance.
        ''' </summary>
        Public ReadOnly Property Enforcer() As ISingleInstanceEnforcer
            Get
                Return m_objEnforcer
            End Get
        End Property

        ''' <summary>
        ''' Sends the text of the message to the first instance. Fails with SingleInstancingException
        ''' when this is the first instance or the first instance cannot be reached.
        ''' </summary>
        Public Sub SendMessageToFirstInstance(ByVal objMessage As Object)
            If m_bDisposed Then
                Throw New ObjectDisposedException("SingleInstanceTracker")
            End If
            If m_bFirstInstance Then
                Throw New SingleInstancingException("This is the first instance")
            End If

            Dim szText As String = If(objMessage Is Nothing, String.Empty, objMessage.ToString())
            Dim arrData() As Byte = Encoding.UTF8.GetBytes(szText)

            Try
                Using objClient As New TcpClient()
                    objClient.SendTimeout = SEND_TIMEOUT_MS
                    objClient.Connect(IPAddress.Loopback, m_iPort)
                    Using objStream As NetworkStream = objClient.GetStream()
                        objStream.Write(arrData, 0, arrData.Length)
                        objStream.Flush()
                    End Using
                End Using
            Catch ex As Exception
                Throw New SingleInstancingException("The first instance could not be reached", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Each connection is one later instance: the enforcer hears that it was created, then gets
        ''' the message it sent.
        ''' </summary>
        Private Sub ListenLoop()
            Do
                Dim objClient As TcpClient = Nothing
                Try
                    objClient = m_objListener.AcceptTcpClient()
                Catch ex As Exception
                    Exit Do
                End Try

                Dim szText As String = String.Empty
                Try
                    Using objStream As NetworkStream = objClient.GetStream()
                        Using objReader As New StreamReader(objStream, Encoding.UTF8)
                            szText = objReader.ReadToEnd()
                        End Using
                    End Using
                Catch ex As Exception
                Finally
                    objClient.Close()
                End Try

                Dim objEnforcer As ISingleInstanceEnforcer = m_objEnforcer
                If objEnforcer IsNot Nothing Then
                    Try
                        objEnforcer.OnNewInstanceCreated(EventArgs.Empty)
                        objEnforcer.OnMessageReceived(New MessageEventArgs(szText))
                    Catch ex As Exception
                    End Try
                End If
            Loop
        End Sub

        ''' <summary>
        ''' The same name always gives the same port, from the dynamic range.
        ''' </summary>
        Private Shared Function PortForName(ByVal szName As String) As Integer
            Dim lHash As Long = 2166136261L
            For Each c As Char In szName.ToUpperInvariant()
                lHash = ((lHash Xor AscW(c)) * 16777619L) And &HFFFFFFFFL
            Next
            Return FIRST_PORT + CInt(lHash Mod PORT_RANGE)
        End Function

        Private Sub StopListening()
            If m_objListener IsNot Nothing Then
                Try
                    m_objListener.Stop()
                Catch ex As Exception
                End Try
                m_objListener = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_bDisposed Then Exit Sub
            m_bDisposed = True
            StopListening()
            If m_objListenThread IsNot Nothing Then
                m_objListenThread.Join(1000)
                m_objListenThread = Nothing
            End If
        End Sub

    End Class

End Namespace
