''' <summary>
''' A TCP connection to a device or a helper program that talks in lines: Send writes text, Read
''' takes the answer and splits it into fields at a separator; WriteBytes and ReadBytes pass raw
''' bytes to and from a device that talks byte by byte.
''' </summary>
Public Class cSocket

    Private m_objClient As TcpClient = Nothing
    Private m_szLastError As String = String.Empty

    ''' <summary>How long Connect waits.</summary>
    Public TimeOutSeconds As Integer = 10

    Public Class cReadResult
        Public m_eErrorCode As cSocket.eErrorCodes = eErrorCodes.eTimeout
        Public m_szData As String = String.Empty
        Public m_szSeparator As String = String.Empty
        Public ErrorString As String = String.Empty

        Public ReadOnly Property DataString() As String
            Get
                Return m_szData
            End Get
        End Property

        ''' <summary>Field iIndex (from 0) of the answer, or an empty string past its end.</summary>
        Public Function StringValue(ByVal iIndex As Integer) As String
            Dim arrFields() As String = If(m_szSeparator.Length = 0, New String() {m_szData}, m_szData.Split(New String() {m_szSeparator}, StringSplitOptions.None))
            If iIndex < 0 OrElse iIndex >= arrFields.Length Then Return String.Empty
            Return arrFields(iIndex)
        End Function

        Public Function IntValue(ByVal iIndex As Integer) As Integer
            Return cUtilities.StringToInt(StringValue(iIndex))
        End Function

        Public Function LongValue(ByVal iIndex As Integer) As Long
            Return cUtilities.StringToLong(StringValue(iIndex))
        End Function

        Public Function DoubleValue(ByVal iIndex As Integer) As Double
            Return cUtilities.StringToDouble(StringValue(iIndex))
        End Function

        Public Function BoolValue(ByVal iIndex As Integer) As Boolean
            Return cUtilities.StringToBool(StringValue(iIndex))
        End Function
    End Class

    Public Enum eErrorCodes
        eNone = 0
        eOK = 0
        eSuccess = 0
        Success = 0
        eTimeout = 1
        eNotConnected = 2
        eSocketError = 3
    End Enum

    Public Function GetLastError() As String
        Return m_szLastError
    End Function

    Public Function Connect(ByVal szIP As String, ByVal iPort As Integer) As Boolean
        Close()
        Dim objSocket As Socket = Nothing
        Dim objConnect As New cTCPTimeoutConnect(objSocket, TimeOutSeconds, szIP, iPort)
        If Not objConnect.Connect() Then
            m_szLastError = "Cannot Connect To " & szIP & ":" & iPort
            Return False
        End If
        m_objClient = New TcpClient()
        m_objClient.Client = objSocket
        Return True
    End Function

    Public ReadOnly Property Connected() As Boolean
        Get
            Return m_objClient IsNot Nothing AndAlso m_objClient.Connected
        End Get
    End Property

    Public Function Send(ByVal szData As String) As Boolean
        Return WriteBytes(Text.Encoding.UTF8.GetBytes(szData))
    End Function

    Public Function WriteBytes(ByVal arrBytes() As Byte) As Boolean
        If Not Connected Then
            m_szLastError = "Not Connected"
            Return False
        End If
        Try
            m_objClient.GetStream().Write(arrBytes, 0, arrBytes.Length)
            Return True
        Catch ex As Exception
            m_szLastError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads what has arrived, up to the buffer's length, without waiting: the count read, 0 when
    ''' nothing is waiting, -1 when not connected or the other end has closed (the connection is
    ''' then closed here too, so Connected turns False).
    ''' </summary>
    Public Function ReadBytes(ByVal arrBuffer() As Byte) As Integer
        If Not Connected Then Return -1
        Try
            If m_objClient.Available > 0 Then Return m_objClient.GetStream().Read(arrBuffer, 0, Math.Min(arrBuffer.Length, m_objClient.Available))
            ' Readable with nothing to read: the other end has closed.
            If Not m_objClient.Client.Poll(0, SelectMode.SelectRead) Then Return 0
            m_szLastError = "Connection Closed"
        Catch ex As Exception
            m_szLastError = ex.Message
        End Try
        Close()
        Return -1
    End Function

    ''' <summary>
    ''' Waits up to iTimeOutSeconds for an answer, looking every iPollMs milliseconds. The answer is
    ''' complete at a line feed, or once it has stopped coming for ten looks; its trailing line end
    ''' is dropped and szSeparator splits it into fields.
    ''' </summary>
    Public Function Read(ByVal iTimeOutSeconds As Integer, ByVal iPollMs As Integer, ByVal szSeparator As String) As cReadResult
        Dim objResult As New cReadResult
        objResult.m_szSeparator = If(szSeparator, String.Empty)
        If Not Connected Then
            objResult.m_eErrorCode = eErrorCodes.eNotConnected
            objResult.ErrorString = "Not Connected"
            m_szLastError = objResult.ErrorString
            Return objResult
        End If

        Dim objData As New IO.MemoryStream
        Dim iQuiet As Integer = 0
        Dim objWatch As Stopwatch = Stopwatch.StartNew()
        Try
            Do
                If m_objClient.Available > 0 Then
                    Dim arrBuffer(m_objClient.Available - 1) As Byte
                    Dim iRead As Integer = m_objClient.GetStream().Read(arrBuffer, 0, arrBuffer.Length)
                    objData.Write(arrBuffer, 0, iRead)
                    iQuiet = 0
                    If Array.IndexOf(arrBuffer, CByte(10), 0, iRead) >= 0 Then Exit Do
                ElseIf objData.Length > 0 AndAlso iQuiet >= 10 Then
                    Exit Do
                ElseIf objWatch.Elapsed.TotalSeconds >= iTimeOutSeconds Then
                    Exit Do
                Else
                    iQuiet += 1
                    Thread.Sleep(Math.Max(iPollMs, 1))
                End If
            Loop
        Catch ex As Exception
            objResult.m_eErrorCode = eErrorCodes.eSocketError
            objResult.ErrorString = ex.Message
            m_szLastError = ex.Message
            Return objResult
        End Try

        If objData.Length = 0 Then
            objResult.ErrorString = "Timed Out"
            m_szLastError = objResult.ErrorString
        Else
            objResult.m_szData = Text.Encoding.UTF8.GetString(objData.ToArray()).TrimEnd(ControlChars.Cr, ControlChars.Lf)
            objResult.m_eErrorCode = eErrorCodes.eSuccess
        End If
        Return objResult
    End Function

    Public Sub Close()
        If m_objClient IsNot Nothing Then
            Try
                m_objClient.Close()
            Catch ex As Exception
            End Try
            m_objClient = Nothing
        End If
    End Sub

End Class
