''' <summary>
''' The line to an external device as its record sets it up: a TCP connection where the record
''' holds an IP address, else the serial port COMn with the record's speed, parity, bits and
''' handshake lines. Shared by the display and camera devices, which only write to it.
''' </summary>
Friend Class cDeviceLink

    Private ReadOnly m_szOwner As String
    Private ReadOnly m_szAppPath As String
    Private m_objClient As Net.Sockets.TcpClient

    Public Sub New(ByVal szOwner As String, ByVal szAppPath As String)
        m_szOwner = szOwner
        m_szAppPath = szAppPath
    End Sub

    ''' <summary>The open serial port, or Nothing on a TCP link.</summary>
    Public ReadOnly Property SerialPort As cSerialPortEx

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return (SerialPort IsNot Nothing AndAlso SerialPort.IsOpen) OrElse (m_objClient IsNot Nothing AndAlso m_objClient.Connected)
        End Get
    End Property

    ''' <summary>Opens the line; returns the error text, empty when it opened.</summary>
    Public Function Open(ByVal objRec As cExternalDevicesRec) As String
        Close()
        Try
            If objRec.m_szIPAddress.Length > 0 Then
                m_objClient = New Net.Sockets.TcpClient
                If Not m_objClient.ConnectAsync(objRec.m_szIPAddress, objRec.m_iIPPort).Wait(5000) Then
                    Close()
                    Return "Failed To Connect To " & objRec.m_szIPAddress & ":" & objRec.m_iIPPort
                End If
            Else
                _SerialPort = New cSerialPortEx(m_szOwner, m_szAppPath)
                With _SerialPort
                    .PortName = "COM" & objRec.m_iComPort
                    If objRec.m_iBaudRate > 0 Then .BaudRate = objRec.m_iBaudRate
                    If objRec.m_iDataBits > 0 Then .DataBits = objRec.m_iDataBits
                    .Parity = objRec.m_eParity
                    .StopBits = objRec.m_eStopBits
                    .DtrEnable = objRec.m_bDTREnable
                    .RtsEnable = objRec.m_bRTSEnable
                    .WriteTimeout = 2000
                    .Open()
                End With
            End If
        Catch ex As Exception
            Close()
            Return ex.Message
        End Try
        Return String.Empty
    End Function

    ''' <summary>Writes arrData; False when the line is closed or the write failed.</summary>
    Public Function Write(ByVal arrData() As Byte) As Boolean
        Try
            If SerialPort IsNot Nothing AndAlso SerialPort.IsOpen Then
                SerialPort.Write(arrData, 0, arrData.Length)
                Return True
            ElseIf m_objClient IsNot Nothing AndAlso m_objClient.Connected Then
                m_objClient.GetStream.Write(arrData, 0, arrData.Length)
                Return True
            End If
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, m_szOwner & " Write Failed: " & ex.Message, cLog.SeverityLevel.Error)
        End Try
        Return False
    End Function

    Public Sub Close()
        If SerialPort IsNot Nothing Then
            Try
                SerialPort.Close()
                SerialPort.Dispose()
            Catch ex As Exception
            End Try
            _SerialPort = Nothing
        End If
        If m_objClient IsNot Nothing Then
            m_objClient.Close()
            m_objClient = Nothing
        End If
    End Sub

End Class
