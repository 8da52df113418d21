Imports EposDatabase
Public Class frmSerialCommMonitor
    Inherits frmPopupBase

    ''' <summary>
    ''' The port picked in comSerialPort; it opens first, and each byte read from it is copied to
    ''' the out port, while bytes read from the out port are copied back to it, so the form relays
    ''' traffic between two devices and shows every byte.
    ''' </summary>
    Private m_objSerialPortIn As cSerialPortEx = Nothing
    Private m_objSerialPortOut As cSerialPortEx = Nothing
    ''' <summary>
    ''' These flags are the loop conditions of the two reader threads. ClosePorts clears them and
    ''' then waits, so a thread only stops at its next loop check, after its current read returns or
    ''' times out.
    ''' </summary>
    Private m_bOpenIn As Boolean = False
    Private m_bOpenOut As Boolean = False
    ''' <summary>
    ''' Row number shown in the first list column. It restarts at 1 whenever a new burst of
    ''' characters clears the list.
    ''' </summary>
    Private m_lPos As Integer
    ''' <summary>
    ''' Arrival time of the previous character, used to compute the gap column.
    ''' </summary>
    Private m_dtLastTime As DateTime
    ''' <summary>
    ''' Deadline for the current burst, set 100 ms after each character. It starts as the default
    ''' DateTime, so the first character always begins a new burst.
    ''' </summary>
    Private m_Due As DateTime

    Private m_objReadThread_In As System.Threading.Thread = Nothing
    Private m_objReadThread_Out As System.Threading.Thread = Nothing

    ''' <summary>
    ''' Lets the reader threads hand a character to AddListBoxItem on the UI thread.
    ''' </summary>
    Private Delegate Sub DelegateAddListBoxItem(ByVal ch As Char)
    ''' <summary>
    ''' The flags are cleared first so both reader loops can exit. The waits pump messages with
    ''' DoEvents because the readers call SetLED and AddListBoxItem through Me.Invoke, which blocks
    ''' until the UI thread runs it. Ports are closed and disposed only after the threads have
    ''' finished, so no thread is still reading them.
    ''' </summary>
    Private Sub ClosePorts()
        m_bOpenIn = False
        m_bOpenOut = False

        If m_objReadThread_In IsNot Nothing Then
            While m_objReadThread_In.IsAlive
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
        End If
        ' A finished Thread cannot be started again, so the field is cleared and btnOpenPort_Click
        ' creates a new one.
        m_objReadThread_In = Nothing
        If m_objReadThread_Out IsNot Nothing Then
            While m_objReadThread_Out.IsAlive
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
        End If
        m_objReadThread_Out = Nothing
        SetLED(LedDSR, False)
        SetLED(LedCTS, False)
        SetLED(Ledopen, False)
        SetLED(LedCDHolding, False)

        SetLED(LedDSROut, False)
        SetLED(LedCTSOut, False)
        SetLED(LedOpenOut, False)
        SetLED(LedCDHoldingout, False)

        If m_objSerialPortIn IsNot Nothing Then
            If m_objSerialPortIn.IsOpen = True Then
                m_objSerialPortIn.Close()
            End If
            m_objSerialPortIn.Dispose()
            m_objSerialPortIn = Nothing
        End If
        If m_objSerialPortOut IsNot Nothing Then
            If m_objSerialPortOut.IsOpen = True Then
                m_objSerialPortOut.Close()
            End If
            m_objSerialPortOut.Dispose()
            m_objSerialPortOut = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Each setting sits in its own Try, so a rejected value only shows a message; the remaining
    ''' settings are still applied and Open is still attempted. Failures are never returned to the
    ''' caller, which checks IsOpen afterwards instead.
    ''' </summary>
    Private Sub OpenPort(ByRef objPort As cSerialPortEx, iComPort As Integer)
        If iComPort > 0 Then
            ' A 100 ms read timeout makes Read return control about ten times a second. The reader
            ' loop can then refresh its LEDs and see a cleared flag.
            objPort.ReadTimeout = 100
            objPort.WriteTimeout = 100
            Try
                ' The number becomes the port name, for example 3 gives "COM3".
                objPort.PortName = "COM" & iComPort
            Catch ex As Exception
                MsgBox("Error Setting PortName Ex = " & ex.Message)
            End Try
            Try
                objPort.BaudRate = comBaudRate.SelectedItemData
            Catch ex As Exception
                MsgBox("Error Setting BaudRate Ex = " & ex.Message)
            End Try
            Try
                objPort.Parity = comParity.SelectedItemData
            Catch ex As Exception
                MsgBox("Error Setting Parity Ex = " & ex.Message)
            End Try
            Try
                objPort.StopBits = comStopBits.SelectedItemData
            Catch ex As Exception
                MsgBox("Error Setting StopBits Ex = " & ex.Message)
            End Try
            Try
                objPort.RtsEnable = chkRTSEnable.Checked
            Catch ex As Exception
                MsgBox("Error Setting RtsEnable Ex = " & ex.Message)
            End Try
            Try
                objPort.DtrEnable = chkDtrEnable.Checked
            Catch ex As Exception
                MsgBox("Error Setting DtrEnable Ex = " & ex.Message)
            End Try
            Try
                objPort.Handshake = comHandShake.SelectedItemData
            Catch ex As Exception
                MsgBox("Error Setting Handshake Ex = " & ex.Message)
            End Try
            Try
                objPort.DataBits = comDataBits.SelectedItemData
            Catch ex As Exception
                MsgBox("Error Setting DataBits Ex = " & ex.Message)
            End Try
            Try
                objPort.Open()
            Catch ex As Exception
                MsgBox("Error Opening Port Ex = " & ex.Message)
            End Try
        Else
            MsgBox("No Port Selected")
        End If
    End Sub

    ''' <summary>
    ''' Any open ports and threads are torn down first, so each press starts fresh ports with the
    ''' current settings. The out port is tried only when the in port opened and an out number above
    ''' 0 is chosen. A reader thread is started only for a port that reports IsOpen.
    ''' </summary>
    Private Sub btnOpenPort_Click(sender As System.Object, e As System.EventArgs) Handles btnOpenPort.Click
        SetLED(LedDSR, False)
        SetLED(LedCTS, False)
        SetLED(Ledopen, False)
        SetLED(LedCDHolding, False)

        SetLED(LedDSROut, False)
        SetLED(LedCTSOut, False)
        SetLED(LedOpenOut, False)
        SetLED(LedCDHoldingout, False)
        ClosePorts()

        ' The out selection is read once here and reused below.
        Dim iComOut As Integer = comSerialPortOut.SelectedItemData
        If comSerialPort.SelectedItemData > 0 Then
            If m_objSerialPortIn Is Nothing Then
                m_objSerialPortIn = New cSerialPortEx("frmSerialCommMonitor.btnOpenProt", gblOptions.szAppPath)
            End If
            OpenPort(m_objSerialPortIn, comSerialPort.SelectedItemData)
            m_bOpenIn = m_objSerialPortIn.IsOpen

            If m_bOpenIn Then
                If iComOut > 0 Then
                    If m_objSerialPortOut Is Nothing Then
                        m_objSerialPortOut = New cSerialPortEx("frmSerialCommMonitor.btnOpenProt", gblOptions.szAppPath)
                    End If
                    OpenPort(m_objSerialPortOut, iComOut)
                    m_bOpenOut = m_objSerialPortOut.IsOpen

                End If
                If m_bOpenIn = True Then
                    ' After ClosePorts the thread field is always Nothing, so each open creates
                    ' and names a new thread.
                    If m_objReadThread_In Is Nothing Then
                        m_objReadThread_In = New System.Threading.Thread(AddressOf ReadProc_in)
                        m_objReadThread_In.Name = "Serial.ReadProc_in"
                    End If
                    Try
                        m_objReadThread_In.Start()
                    Catch ex As Exception
                        MsgBox("ReadThread Start Fail: " & ex.Message)
                    End Try
                End If
                If m_bOpenOut = True Then
                    If m_objReadThread_Out Is Nothing Then
                        m_objReadThread_Out = New System.Threading.Thread(AddressOf ReadProc_Out)
                        m_objReadThread_Out.Name = "Serial.ReadProc_Out"
                    End If
                    Try
                        m_objReadThread_Out.Start()
                    Catch ex As Exception
                        MsgBox("ReadThread Start Fail: " & ex.Message)
                    End Try

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up red/green LED colours, fills the setting combos and picks defaults of 9600 baud and
    ''' 8 data bits. The out port's item data is set to 0, so only the in port opens until another
    ''' out port is chosen.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        LedDSR.ColorOn = Color.Green
        LedDSR.ColorOff = Color.Red
        LedCTS.ColorOn = Color.Green
        LedCTS.ColorOff = Color.Red
        Ledopen.ColorOn = Color.Green
        Ledopen.ColorOff = Color.Red
        LedCDHolding.ColorOn = Color.Green
        LedCDHolding.ColorOff = Color.Red

        LedDSROut.ColorOn = Color.Green
        LedDSROut.ColorOff = Color.Red
        LedCTSOut.ColorOn = Color.Green
        LedCTSOut.ColorOff = Color.Red
        LedOpenOut.ColorOn = Color.Green
        LedOpenOut.ColorOff = Color.Red
        LedCDHoldingout.ColorOn = Color.Green
        LedCDHoldingout.ColorOff = Color.Red

        SetLED(LedDSR, False)
        SetLED(LedCTS, False)
        SetLED(Ledopen, False)
        SetLED(LedCDHolding, False)

        SetLED(LedDSROut, False)
        SetLED(LedCTSOut, False)
        SetLED(LedOpenOut, False)
        SetLED(LedCDHoldingout, False)

        comSerialPort.InitComPorts("NONE")
        comSerialPortOut.InitComPorts("NONE")
        comBaudRate.InitBaudRates()
        comDataBits.InitDataBits()
        comParity.InitParity()
        comStopBits.InitStopBits()
        comHandShake.InitHandshake()

        ' Both port combos are filled with a "NONE" entry. The item data chosen here decides
        ' whether OpenPort receives a number above 0.
        comSerialPort.SelectedItemData = 1
        comSerialPortOut.SelectedItemData = 0

        comBaudRate.SelectedItemData = 9600
        comDataBits.SelectedItemData = 8
        comParity.SelectedItemData = 0
        comStopBits.SelectedItemData = 1
        comHandShake.SelectedItemData = 0

        chkDtrEnable.Checked = True
        chkRTSEnable.Checked = True

    End Sub

    Private Sub btnClosePort_Click(sender As System.Object, e As System.EventArgs) Handles btnClosePort.Click
        ClosePorts()
        If m_objSerialPortIn IsNot Nothing Then
            If m_objSerialPortIn.IsOpen = True Then
                MsgBox("Failed To Close Port")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called from both reader threads, so characters from both directions share one numbered list
    ''' and one burst timer. A character arriving at or after m_Due clears the list and restarts
    ''' numbering. Example: characters at 0, 30 and 250 ms give rows 1 and 2 with gaps 0 and 30, and
    ''' m_Due becomes 130 ms. The third character is past that, so the list clears and it shows as
    ''' row 1, gap 0.
    ''' </summary>
    Public Sub AddListBoxItem(ByVal ch As Char)
        If Me.InvokeRequired = True Then
            Dim del As DelegateAddListBoxItem = New DelegateAddListBoxItem(AddressOf AddListBoxItem)
            Try
                'Use Invoke cause caller does not need callee's return value.
                Me.Invoke(del, New Object() {ch})
            Catch ex As Exception
            End Try

        Else
            Try
                Dim dtStart As DateTime = DateTime.Now

                If Now >= m_Due Then
                    ListView1.Items.Clear()
                    m_lPos = 1
                    ' Resetting the last time to now makes the first character of a burst show a
                    ' gap of 0.
                    m_dtLastTime = dtStart
                End If
                Dim ts As TimeSpan = dtStart - m_dtLastTime
                m_dtLastTime = dtStart
                Dim lvItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
                lvItem.Text = m_lPos
                lvItem.SubItems.Add(ch)
                ' The columns are sequence number, the character, its numeric code from Asc and
                ' the milliseconds since the previous character.
                lvItem.SubItems.Add(Asc(ch))
                lvItem.SubItems.Add(ts.TotalMilliseconds.ToString)
                ListView1.Items.Add(lvItem)
                m_lPos = m_lPos + 1
                m_Due = Now.AddMilliseconds(100)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Delegate Sub DelegateSetLED(ByVal objControl As CustomControl.Led, ByVal bVal As Boolean)

    ''' <summary>
    ''' Uses the same marshaling as AddListBoxItem. It checks the LED control's InvokeRequired and
    ''' invokes on the form, so reader threads can update LEDs directly.
    ''' </summary>
    Public Sub SetLED(ByVal objControl As CustomControl.Led, ByVal bVal As Boolean)
        '   do we need to access this control from a different thread
        If objControl.InvokeRequired = True Then
            Dim del As DelegateSetLED = New DelegateSetLED(AddressOf SetLED)
            Try
                'Use Invoke cause caller does not need callee's return value.
                Me.Invoke(del, New Object() {objControl, bVal})
            Catch ex As Exception
            End Try
        Else
            objControl.Active = bVal
        End If
    End Sub

    ''' <summary>
    ''' Runs on its own thread until m_bOpenIn is cleared. Each pass shows the in port's DSR, CTS,
    ''' open and CD states on the LEDs, then reads one byte. A timeout or read error counts as 0
    ''' bytes and the loop simply runs again. The outer Try ends the thread quietly on any
    ''' unexpected error.
    ''' </summary>
    Public Sub ReadProc_in()
        Try
            ' A one-byte buffer gives every character its own row, log line and timing.
            Dim ar(0) As Byte
            Dim sz As Char
            Dim iByteCount As Integer
            While m_bOpenIn = True
                If m_objSerialPortIn IsNot Nothing Then
                    Try
                        SetLED(LedDSR, m_objSerialPortIn.DsrHolding)
                        SetLED(LedCTS, m_objSerialPortIn.CtsHolding)
                        SetLED(Ledopen, m_objSerialPortIn.IsOpen)
                        SetLED(LedCDHolding, m_objSerialPortIn.CDHolding)
                    Catch ex As Exception
                    End Try
                    Try
                        iByteCount = m_objSerialPortIn.Read(ar, 0, 1)
                    Catch ex As Exception
                        iByteCount = 0
                    End Try
                    If iByteCount > 0 Then
                        sz = Chr(ar(0))
                        AddListBoxItem(sz)
                        ' Each received byte is shown, logged as "IN" and then copied to the out
                        ' port if that port is open. A failed write is ignored so monitoring
                        ' continues.
                        LogChar(m_objSerialPortIn.PortName, "IN", sz)
                        '   Echo
                        If m_objSerialPortOut IsNot Nothing Then
                            If m_objSerialPortOut.IsOpen = True Then
                                Try
                                    m_objSerialPortOut.Write(ar, 0, 1)
                                Catch ex As Exception
                                End Try
                            End If

                        End If
                    End If
                End If
            End While
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes one log line per character. For example, "A" on COM3 inbound gives "COM3 IN Char A
    ''' ASCII 65".
    ''' </summary>
    Private Sub LogChar(szPort As String, szType As String, ch As Char)
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.SerialChar, szPort & " " & szType & " Char " & ch & " ASCII " & Asc(ch))
    End Sub

    ''' <summary>
    ''' Mirrors ReadProc_in for the out port. It updates the second LED set, logs bytes as "OUT" and
    ''' copies them to the in port. It uses its own flag, so it runs only when the out port opened.
    ''' </summary>
    Public Sub ReadProc_Out()
        Try
            Dim ar(0) As Byte
            Dim sz As Char
            Dim iByteCount As Integer
            While m_bOpenOut = True
                If m_objSerialPortOut IsNot Nothing Then
                    Try
                        SetLED(LedDSROut, m_objSerialPortOut.DsrHolding)
                        SetLED(LedCTSOut, m_objSerialPortOut.CtsHolding)
                        SetLED(LedOpenOut, m_objSerialPortOut.IsOpen)
                        SetLED(LedCDHoldingout, m_objSerialPortOut.CDHolding)
                    Catch ex As Exception
                    End Try
                    Try
                        iByteCount = m_objSerialPortOut.Read(ar, 0, 1)
                    Catch ex As Exception
                        iByteCount = 0
                    End Try
                    If iByteCount > 0 Then
                        sz = Chr(ar(0))
                        AddListBoxItem(sz)
                        LogChar(m_objSerialPortOut.PortName, "OUT", sz)
                        '   'Out' data goes in Onto in comport
                        If m_objSerialPortIn IsNot Nothing Then
                            If m_objSerialPortIn.IsOpen = True Then
                                Try
                                    m_objSerialPortIn.Write(ar, 0, 1)
                                Catch ex As Exception
                                End Try
                            End If

                        End If
                    End If
                End If
            End While
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Ports and reader threads are shut down before the form closes, because the readers invoke
    ''' onto this form's controls.
    ''' </summary>
    Private Sub frmSerialCommMonitor_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ClosePorts()
        CloseForm(System.Windows.Forms.DialogResult.OK)

    End Sub

    ''' <summary>
    ''' txtBytes holds hex values separated by "/", for example "02/41/0D" sends 0x02, 0x41 and 0x0D
    ''' to the in port, one write per byte. Empty pieces, as from "//", are skipped. Nothing is sent
    ''' unless the in port is open.
    ''' </summary>
    Private Sub btnSendBytes_Click(sender As System.Object, e As System.EventArgs) Handles btnSendBytes.Click
        If m_objSerialPortIn IsNot Nothing Then
            If m_objSerialPortIn.IsOpen = True Then
                Dim sBytes As String = txtBytes.Text
                If sBytes.Length > 0 Then
                    Dim array() As String = sBytes.Split("/")

                    Dim bytes(0) As Byte
                    Dim iVal As Integer
                    Dim s As String = String.Empty
                    For Each s In array
                        If s IsNot Nothing AndAlso s.Length > 0 Then
                            Try
                                ' The "&H" prefix makes CInt read the piece as hex. A piece that
                                ' is not hex, or a value above FF that cannot fit the Byte, throws
                                ' inside the Try. That piece is skipped and the rest are still
                                ' sent.
                                iVal = CInt("&H" & s)
                                bytes(0) = iVal
                                m_objSerialPortIn.Write(bytes, 0, bytes.Length)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sends the whole text of txtSendString to the in port in a single write. The text is
    ''' converted by cUtilities.ConvertStringToByteArray using its ASCII format. Nothing is sent
    ''' when the box is empty or the port is not open, and write errors are ignored.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        If m_objSerialPortIn IsNot Nothing Then
            If m_objSerialPortIn.IsOpen = True Then
                Dim s As String = txtSendString.Text
                If s.Length > 0 Then
                    Dim bytes() As Byte = cUtilities.ConvertStringToByteArray(s, cUtilities.EncodingFormat.ASCII)
                    Try
                        m_objSerialPortIn.Write(bytes, 0, bytes.Length)
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If
    End Sub

    Private Sub Label3_Click(sender As System.Object, e As System.EventArgs) Handles Label3.Click

    End Sub

    Private Sub frmSerialCommMonitor_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs)

    End Sub

End Class
