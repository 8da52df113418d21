''' <summary>
''' Proximity card readers the till's keyboard input listens to; OnCardRead carries the card text.
''' </summary>
Public Class cProximityReaders

    Public Class cConnectResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Event OnCardRead(ByVal sender As Object, ByVal szCardData As String)

    Private m_objPort As cSerialPortEx
    Private m_szBuffer As String = String.Empty

    ''' <summary>Opens the serial port the reader's device record gives; each card then arrives as a line of text.</summary>
    Public Function OpenReader(ByVal szAppPath As String, ByVal objExternalDeviceRec As cExternalDevicesRec) As cConnectResult
        Dim objResult As New cConnectResult
        If cKeyboardInput.InitPortFromRec(m_objPort, objExternalDeviceRec, objResult.m_szError) Then
            AddHandler m_objPort.DataReceived, AddressOf Port_DataReceived
        Else
            objResult.m_bError = True
            cLog.Log(szAppPath, cLog.eLogType.Hardware, "Proximity Reader Open Failed: " & objResult.m_szError)
        End If
        Return objResult
    End Function

    Private Sub Port_DataReceived(ByVal sender As Object, ByVal e As IO.Ports.SerialDataReceivedEventArgs)
        For Each szLine As String In cZonalMagReader.ReadLines(m_objPort, m_szBuffer)
            RaiseEvent OnCardRead(Me, szLine)
        Next
    End Sub

    Public Sub CloseReader()
        cZonalMagReader.ClosePort(m_objPort)
    End Sub

End Class

''' <summary>
''' The magnetic-stripe reader of a Zonal terminal.
''' </summary>
Public Class cZonalMagReader

    ''' <summary>One read: tracks 1 to 3 (index 0 to 2), empty where the card had none.</summary>
    Public Class cTrackResult
        Public m_arrTrackData() As String = {String.Empty, String.Empty, String.Empty}

        Public ReadOnly Property HasData As Boolean
            Get
                Return m_arrTrackData.Any(Function(t) Not String.IsNullOrEmpty(t))
            End Get
        End Property
    End Class

    Private ReadOnly m_szAppPath As String
    Private m_objPort As cSerialPortEx
    Private m_szBuffer As String = String.Empty

    Public Sub New(ByVal szAppPath As String)
        m_szAppPath = szAppPath
    End Sub

    ''' <summary>Opens the serial port of the till's mag swipe device record.</summary>
    Public Function OpenReader(ByRef szError As String) As Boolean
        Dim objRec As cExternalDevicesRec = New cExternalDevices().GetDeviceRec(cExternalDevicesRec.eDeviceType.MagSwipe)
        If cKeyboardInput.InitPortFromRec(m_objPort, objRec, szError) Then Return True
        cLog.Log(m_szAppPath, cLog.eLogType.MSRLog, "Zonal MSR Open Failed: " & szError)
        Return False
    End Function

    ''' <summary>The tracks of the swipe waiting on the port; none while no whole swipe has come.</summary>
    Public Function ReadTracks() As cTrackResult
        Dim objResult As New cTrackResult
        For Each szLine As String In ReadLines(m_objPort, m_szBuffer)
            objResult.m_arrTrackData = SplitTracks(szLine)
        Next
        Return objResult
    End Function

    Public Sub Close()
        ClosePort(m_objPort)
    End Sub

    ''' <summary>
    ''' The whole lines (ended by CR or LF) read from the port, the rest kept in szBuffer for the
    ''' next read. A closed port gives none.
    ''' </summary>
    Friend Shared Function ReadLines(ByVal objPort As IO.Ports.SerialPort, ByRef szBuffer As String) As String()
        If objPort Is Nothing OrElse Not objPort.IsOpen Then Return New String() {}
        szBuffer &= objPort.ReadExisting()
        Dim iEnd As Integer = szBuffer.LastIndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf})
        If iEnd < 0 Then Return New String() {}
        Dim arrLines() As String = szBuffer.Substring(0, iEnd).Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        szBuffer = szBuffer.Substring(iEnd + 1)
        Return arrLines
    End Function

    ''' <summary>
    ''' Tracks 1 to 3 of a swipe by their start sentinels (% track 1, ; track 2, + or a second ;
    ''' track 3), each ended by ?.
    ''' </summary>
    Friend Shared Function SplitTracks(ByVal szSwipe As String) As String()
        Dim arrTracks() As String = {String.Empty, String.Empty, String.Empty}
        For Each objTrack As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(szSwipe, "([%;+])([^?]*)\?")
            Dim iTrack As Integer = "%;+".IndexOf(objTrack.Groups(1).Value)
            If iTrack = 1 AndAlso arrTracks(1).Length > 0 Then iTrack = 2
            arrTracks(iTrack) = objTrack.Groups(2).Value
        Next
        Return arrTracks
    End Function

    Friend Shared Sub ClosePort(ByRef objPort As cSerialPortEx)
        If objPort Is Nothing Then Exit Sub
        Try
            objPort.Close()
            objPort.Dispose()
        Catch ex As Exception
        End Try
        objPort = Nothing
    End Sub

End Class

''' <summary>
''' The magnetic-stripe reader of a Sharp UP-X500 terminal.
''' </summary>
Public Class cSharpX500MagReader

    ''' <summary>One read: tracks 1 to 3 (index 0 to 2), each with its data.</summary>
    Public Class cTrackResult
        Public Class cTrackData
            Public m_szData As String = String.Empty
        End Class

        Public m_bHasData As Boolean
        Public m_arrTrackData() As cTrackData = {New cTrackData, New cTrackData, New cTrackData}
    End Class

    Private m_objPort As cSerialPortEx
    Private m_szBuffer As String = String.Empty

    ''' <summary>Opens the terminal's reader on COM port iComPort, with the mag swipe device record's line settings.</summary>
    Public Function OpenReader(ByVal iComPort As Integer, ByRef szError As String) As Boolean
        Dim objRec As cExternalDevicesRec = New cExternalDevices().GetDeviceRec(cExternalDevicesRec.eDeviceType.MagSwipe)
        objRec.m_iComPort = iComPort
        Return cKeyboardInput.InitPortFromRec(m_objPort, objRec, szError)
    End Function

    ''' <summary>The tracks of the swipe waiting on the port; m_bHasData is False while no whole swipe has come.</summary>
    Public Function ReadTracks() As cTrackResult
        Dim objResult As New cTrackResult
        For Each szLine As String In cZonalMagReader.ReadLines(m_objPort, m_szBuffer)
            Dim arrTracks() As String = cZonalMagReader.SplitTracks(szLine)
            For i As Integer = 0 To 2
                objResult.m_arrTrackData(i).m_szData = arrTracks(i)
                If arrTracks(i).Length > 0 Then objResult.m_bHasData = True
            Next
        Next
        Return objResult
    End Function

    Public Sub Close()
        cZonalMagReader.ClosePort(m_objPort)
    End Sub

End Class

''' <summary>
''' The reader port of a Timex terminal.
''' </summary>
Public Class cTimex

    Public Class cOpenPortResult
        Public m_bError As Boolean
        Public m_iPortNum As Integer
        Public m_iPortType As Integer
        Public m_szError As String = String.Empty
        Public m_szSerialNo As String = String.Empty
    End Class

    Public Class cReadPortResult
        Public m_bDallasKeyOff As Boolean
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szReturn As String = String.Empty
    End Class

    Private m_objPort As cSerialPortEx
    Private m_szBuffer As String = String.Empty
    Private m_objLastRead As New cReadPortResult With {.m_bDallasKeyOff = True}

    ''' <summary>Opens the serial port of the till's Dallas key device record.</summary>
    Public Function OpenPort() As cOpenPortResult
        Dim objResult As New cOpenPortResult
        Dim objRec As cExternalDevicesRec = New cExternalDevices().GetDeviceRec(cExternalDevicesRec.eDeviceType.Dallas)
        objResult.m_iPortNum = objRec.m_iComPort
        objResult.m_bError = Not cKeyboardInput.InitPortFromRec(m_objPort, objRec, objResult.m_szError)
        Return objResult
    End Function

    ''' <summary>
    ''' The key on the reader: the reader sends a line with the key's number when a key is put on,
    ''' and a line of zeros when it is taken off (the format is this project's own). With nothing
    ''' new on the port the last state stands.
    ''' </summary>
    Public Function ReadPort() As cReadPortResult
        If m_objPort Is Nothing OrElse Not m_objPort.IsOpen Then
            Return New cReadPortResult With {.m_bError = True, .m_szError = "Port Not Open"}
        End If
        Try
            For Each szLine As String In cZonalMagReader.ReadLines(m_objPort, m_szBuffer)
                Dim szKey As String = szLine.Trim
                Dim bOff As Boolean = szKey.Trim("0"c).Length = 0
                m_objLastRead = New cReadPortResult With {.m_bDallasKeyOff = bOff, .m_szReturn = If(bOff, String.Empty, szKey)}
            Next
        Catch ex As Exception
            Return New cReadPortResult With {.m_bError = True, .m_szError = ex.Message}
        End Try
        Return m_objLastRead
    End Function

    Public Sub ClosePort()
        cZonalMagReader.ClosePort(m_objPort)
    End Sub

End Class
