''' <summary>
''' The customer-facing pole display (two lines of 20 characters), on a serial port or TCP as its
''' device record sets it up. Each update clears it and writes both lines, which wrap from the
''' first to the second. The port is closed when its owning form closes.
''' </summary>
Public Class cRearDisplay

    Public Class cOpenPortResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Private Const DISPLAY_WIDTH As Integer = 20
    Private Const ESC As Byte = 27
    Private Const CLEAR_SCREEN As Byte = 12

    Private ReadOnly m_szAppPath As String
    Private ReadOnly m_objRec As New cExternalDevicesRec
    Private m_objLink As cDeviceLink

    Public Sub New(ByVal szAppPath As String, ByVal objOwner As Form)
        m_szAppPath = szAppPath
        If objOwner IsNot Nothing Then AddHandler objOwner.FormClosed, Sub() ClosePort()
    End Sub

    ''' <summary>
    ''' Opens the display with objRec's settings and resets it; an open display with the same
    ''' settings is kept unless bReopen. A port that is missing fails with the "does not
    ''' exist" text.
    ''' </summary>
    Public Function Init(ByVal szAppPath As String, ByVal objRec As cExternalDevicesRec, ByVal bReopen As Boolean) As cOpenPortResult
        Dim objRet As New cOpenPortResult
        If objRec Is Nothing Then
            objRet.m_bError = True
            objRet.m_szError = "No Rear Display"
            Return objRet
        End If
        If Not bReopen AndAlso m_objLink IsNot Nothing AndAlso m_objLink.IsOpen AndAlso Not m_objRec.IsDifferent(objRec) Then Return objRet
        ClosePort()
        m_objRec.CopyFromRec(objRec)
        m_objLink = New cDeviceLink("cRearDisplay", szAppPath)
        objRet.m_szError = m_objLink.Open(objRec)
        ' A missing port says so in the words the start looks for, whatever the platform's wording.
        If cUtilities.PortDoesNotExists(objRet.m_szError) Then objRet.m_szError = "The port 'COM" & objRec.m_iComPort & "' does not exist."
        objRet.m_bError = objRet.m_szError.Length > 0
        If objRet.m_bError Then
            cLog.Log(szAppPath, cLog.eLogType.PortOpenClose, "Rear Display: " & objRet.m_szError, cLog.SeverityLevel.Error)
            ClosePort()
        Else
            m_objLink.Write(New Byte() {ESC, AscW("@"c), CLEAR_SCREEN})
        End If
        Return objRet
    End Function

    Public Sub AddDisplayLines(ByVal objLines As cRearDisplayLines)
        If objLines Is Nothing Then Return
        Show(objLines.Line1(DISPLAY_WIDTH), objLines.Line2(DISPLAY_WIDTH))
    End Sub

    ''' <summary>Shows a test message and the port, for the user to check by eye.</summary>
    Public Sub Test()
        Show("Rear Display Test", m_objRec.PortKey)
    End Sub

    Private Sub Show(ByVal szLine1 As String, ByVal szLine2 As String)
        If m_objLink Is Nothing Then Return
        Dim szText As String = szLine1.PadRight(DISPLAY_WIDTH).Substring(0, DISPLAY_WIDTH) & szLine2.PadRight(DISPLAY_WIDTH).Substring(0, DISPLAY_WIDTH)
        Dim arrData As New List(Of Byte) From {CLEAR_SCREEN}
        arrData.AddRange(Text.Encoding.GetEncoding(437).GetBytes(szText))
        m_objLink.Write(arrData.ToArray)
    End Sub

    Public Sub ClosePort()
        If m_objLink IsNot Nothing Then
            m_objLink.Close()
            m_objLink = Nothing
        End If
    End Sub

    ''' <summary>The display's serial port name (COMn), empty when it isn't open on a serial port.</summary>
    Public ReadOnly Property SerialPortName As String
        Get
            If SerialPortObject Is Nothing Then Return String.Empty
            Return SerialPortObject.PortName
        End Get
    End Property

    ''' <summary>The display's open serial port, for a cash drawer that shares it; Nothing otherwise.</summary>
    Public ReadOnly Property SerialPortObject As cSerialPortEx
        Get
            If m_objLink Is Nothing Then Return Nothing
            Return m_objLink.SerialPort
        End Get
    End Property

End Class
