' Opens a printer connection over one of four transports (serial COM port, LPT, raw TCP socket or
' USB device) and reports the outcome as a cOpenPortResult holding a status, an error text and,
' when requested, a paper status. Each opener clamps or uses a retry count and updates the status
' label on every attempt. Where the printer record names DSR or CTS handshaking, each opener
' checks that line and turns an open port into eBusy if it is not held. Serial opens are
' serialized per port name through lock objects kept in m_CollSerialLocks, which m_objTempLock
' guards. IsLocal decides separately whether an ECR record refers to this terminal.
Imports EposDatabase
Imports EposDatabase.cPrinters
Imports EposComms

Partial Public Class cPrintDocument

#Region "Open Serial Port"
    ''' <summary>
    ''' Returns ePortOpen with an empty error when the port is open and any required handshake line
    ''' is held. It returns eBusy when the port opened but the line stayed low through every try,
    ''' and eNoSuchPort as soon as the open error is classed as a missing port. Other failures
    ''' return eError. A port already open on entry is reported open at once, without reconfiguring
    ''' it, querying paper status or checking handshake.
    ''' </summary>
    Private Function OpenSerialPort(ByRef lblStatus As System.Windows.Forms.Label, ByVal objConfig As cPrinterConfig, _
                                    ByRef objPort As System.IO.Ports.SerialPort, ByVal objPrinterRec As EposDatabase.cPrintersRec, _
                                    ByVal iMaxTrys As Integer, ByVal iWriteBufferSize As Integer, ByVal bGetPrinterStatus As Boolean) As EposComms.cTCPClient2.cOpenPortResult
        Dim bPortOpen As Boolean
        Dim objOpenResult As EposComms.cTCPClient2.cOpenPortResult
        Dim objFullPortAddress As String
        Dim iTrysNeeded As Integer
        Dim objLock As Object
        Dim bGotStatusAlready As Boolean

        ' The result starts as eError, so any path that never reaches a success assignment reports
        ' failure.
        objOpenResult = New EposComms.cTCPClient2.cOpenPortResult
        objOpenResult.m_szError = String.Empty
        objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError

        ' The port name comes from the record's port number; for example, m_iCommPort 3 gives
        ' "COM3". It stays unset without a record, but that case is rejected below before the name
        ' is used.
        If objPrinterRec Is Nothing = False Then objFullPortAddress = "COM" & objPrinterRec.m_iCommPort

        ' Zero or negative try counts are raised to 1, so at least one open attempt is always
        ' made.
        If iMaxTrys < 1 Then iMaxTrys = 1

        If objPort Is Nothing = False Then
            If objPrinterRec Is Nothing = False Then
                ' This lock only covers the lookup and insert in m_CollSerialLocks, so two callers
                ' asking for the same new port name cannot both add a key for it.
                SyncLock m_objTempLock
                    cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort Checking Lock: " & objFullPortAddress)
                    If m_CollSerialLocks.ContainsKey(objFullPortAddress) = True Then
                        objLock = m_CollSerialLocks(objFullPortAddress)
                    Else
                        objLock = New Object
                        m_CollSerialLocks.Add(objFullPortAddress, objLock)
                    End If
                End SyncLock

                ' All opens of one port name run one at a time through that name's lock object,
                ' while different ports can open in parallel. The lock is held across the whole
                ' retry loop and its sleeps, so a second caller waits for the first caller's full
                ' sequence.
                SyncLock objLock
                    bGotStatusAlready = False
                    bPortOpen = False

                    ' An IsOpen exception is treated as a closed port, so configuration and
                    ' opening are still attempted.
                    Try
                        bPortOpen = objPort.IsOpen
                    Catch ex As Exception
                        bPortOpen = False
                    End Try
                    cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort PortOpen: " & bPortOpen & " MaxTrys: " & iMaxTrys)
                    ' Settings are applied only to a closed port. Each setting sits in its own
                    ' Try, so one failing setting is logged while the others are still applied and
                    ' the open is still tried.
                    If bPortOpen = False Then
                        If True Then
                            Try
                                ' Baud rate and port name are only assigned when they differ from
                                ' the current values.
                                If objPort.BaudRate <> objPrinterRec.m_iBaudRate Then
                                    objPort.BaudRate = objPrinterRec.m_iBaudRate
                                End If
                            Catch ex As Exception
                                cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort BaudRate: " & objPrinterRec.m_iBaudRate & " EX: " & ex.Message, cLog.SeverityLevel.eError)
                            End Try

                            Try
                                If objPort.PortName <> objFullPortAddress Then
                                    objPort.PortName = objFullPortAddress
                                End If
                            Catch ex As Exception
                                cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort PortName: " & objFullPortAddress & " EX: " & ex.Message, cLog.SeverityLevel.eError)
                            End Try

                            Try
                                ' Write timeout is 5000 ms and read timeout is 3000 ms, both in
                                ' effect for later printing on this port.
                                objPort.WriteTimeout = 5000
                            Catch ex As Exception
                                cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort WriteTimeout: 5000" & " EX: " & ex.Message, cLog.SeverityLevel.eError)
                            End Try

                            Try
                                objPort.ReadTimeout = 3000
                            Catch ex As Exception
                                cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort ReadTimeout: 3000" & " EX: " & ex.Message, cLog.SeverityLevel.eError)
                            End Try

                            Try
                                objPort.Handshake = objPrinterRec.PortHandShake
                            Catch ex As Exception
                                cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort Handshake: " & CInt(objPrinterRec.PortHandShake) & " EX: " & ex.Message, cLog.SeverityLevel.eError)
                            End Try

                            ' Each pass rechecks the open state, opens the port if needed,
                            ' evaluates the handshake line, and then either leaves the loop or
                            ' sleeps.
                            For iTrysNeeded = 1 To iMaxTrys
                                SetLabelText(lblStatus, "Connecting Attempt: " & iTrysNeeded)

                                cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort Connecting Attempt: " & iTrysNeeded & " Port: " & objFullPortAddress)

                                Dim iSleep As Integer
                                ' This is rechecked on every pass because an earlier pass may have
                                ' opened the port but failed the handshake test. In that case the
                                ' open is not repeated and only the handshake line is read again.
                                Try
                                    bPortOpen = objPort.IsOpen
                                Catch ex As Exception
                                    bPortOpen = False
                                    cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort IsOpen EX: " & ex.Message, cLog.SeverityLevel.eError)
                                End Try

                                If bPortOpen = False Then
                                    Try
                                        objPort.Open()
                                        bPortOpen = objPort.IsOpen
                                    Catch ex As Exception
                                        cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort Open EX: " & ex.Message, cLog.SeverityLevel.eError)
                                        objOpenResult.m_szError = ex.Message

                                        ' The open exception's message decides the status. A
                                        ' missing port becomes eNoSuchPort, which ends the loop at
                                        ' the Select below; anything else stays eError and is
                                        ' retried.
                                        If EposDatabase.cUtilities.PortDoesNotExists(objOpenResult.m_szError) = True Then
                                            objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eNoSuchPort
                                        Else
                                            objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError
                                        End If
                                    End Try
                                End If


                                ' The delay before the next pass is 200 ms after the port is open
                                ' (waiting for a busy handshake line) and 600 ms after a failed
                                ' open.
                                iSleep = 0
                                If bPortOpen = True Then
                                    iSleep = 200
                                    cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort Port Open: " & objFullPortAddress & " GetStatus: " & bGetPrinterStatus & " HandShake: " & objPrinterRec.m_eHandShakeMethod)
                                    objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen

                                    ' bGotStatusAlready limits the paper status query to the first
                                    ' pass on which the port is open, even when later passes retry
                                    ' a busy handshake.
                                    If bGetPrinterStatus = True Then
                                        If bGotStatusAlready = False Then
                                            objOpenResult.m_ePaperStatus = GetPaperStatusComms(objPrinterRec, objConfig, objPort)

                                            bGotStatusAlready = True
                                        End If
                                    End If

                                    ' A low DSR or CTS line downgrades ePortOpen to eBusy with a
                                    ' message. Any other handshake method leaves ePortOpen in
                                    ' place.
                                    Select Case objPrinterRec.m_eHandShakeMethod
                                        Case cPrinters.eHandShake.DSR
                                            If DSRHolding(objPort) = True Then
                                            Else
                                                objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eBusy
                                                objOpenResult.m_szError = "Serial Printer Not Ready (DSR)"
                                                cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort DSRHolding Fail: " & objOpenResult.m_szError)
                                            End If
                                        Case cPrinters.eHandShake.CTS
                                            If CTSHolding(objPort) = True Then
                                            Else
                                                objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eBusy
                                                objOpenResult.m_szError = "Serial Printer Not Ready (CTS)"
                                                cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "In OpenSerialPort CTSHolding Fail: " & objOpenResult.m_szError)
                                            End If
                                        Case Else

                                    End Select
                                Else
                                    iSleep = 600
                                End If

                                ' Example with iMaxTrys 3 and DSR never held: every pass yields
                                ' eBusy, which falls to Case Else. The loop sleeps 200 ms after
                                ' passes 1 and 2 and returns eBusy with "Serial Printer Not Ready
                                ' (DSR)".
                                Select Case objOpenResult.m_eResult
                                    Case EposComms.cTCPClient2.eComPortStatus.eNoSuchPort
                                        Exit For
                                    Case EposComms.cTCPClient2.eComPortStatus.ePortOpen
                                        ' Success clears any error text left by an earlier failed
                                        ' pass. The one-second pause happens only when a label was
                                        ' supplied, keeping the connected message on screen.
                                        objOpenResult.m_szError = String.Empty
                                        If lblStatus Is Nothing = False Then
                                            SetLabelText(lblStatus, "Connected To Printer")
                                            System.Threading.Thread.Sleep(1000)
                                        End If
                                        Exit For
                                    Case Else
                                        'Other Errors

                                End Select

                                ' No sleep follows the final attempt, so the result returns
                                ' without delay.
                                If iTrysNeeded <> iMaxTrys Then
                                    System.Threading.Thread.Sleep(iSleep)
                                End If
                            Next iTrysNeeded
                        End If
                    Else
                        ' An already-open port counts as success with no handshake check, because
                        ' the retry loop is skipped entirely.
                        objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen
                        objOpenResult.m_szError = String.Empty
                    End If
                End SyncLock
            Else
                ' Without a printer record there is no port name to open.
                objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError
                objOpenResult.m_szError = "No Printer Record"
            End If
        Else
            objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError
            objOpenResult.m_szError = "No Port"
        End If

        ' The error text is only logged for non-open results.
        If objOpenResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen Then
            cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "Out OpenSerialPort Result: " & objOpenResult.m_eResult)
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, "Out OpenSerialPort Result: " & objOpenResult.m_eResult & " Error: " & objOpenResult.m_szError)

        End If

        OpenSerialPort = objOpenResult
    End Function

#End Region

#Region "Open LPT Port"
    ''' <summary>
    ''' The device name is "LPT" plus the record's port number plus a colon; for example, 1 gives
    ''' "LPT1:". Handshake failures write LastError and the label rather than m_szError, so an eBusy
    ''' result carries an empty error text. A port that never opens leaves the result at eError.
    ''' Retries are spaced 300 ms apart.
    ''' </summary>
    Private Function OpenLPTPort(ByRef lblStatus As System.Windows.Forms.Label, ByRef objPort As EposDatabase.cLPT, _
                                 ByVal objPrinterRec As EposDatabase.cPrintersRec, _
                                    ByVal iMaxTrys As Integer, ByVal iWriteBufferSize As Integer, ByVal bGetPrinterStatus As Boolean) As EposComms.cTCPClient2.cOpenPortResult
        Dim objResult As EposComms.cTCPClient2.cOpenPortResult
        Dim szLPTAddress As String
        Dim iTrysNeeded As Integer

        objResult = New EposComms.cTCPClient2.cOpenPortResult
        objResult.m_szError = String.Empty
        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError

        If objPrinterRec Is Nothing = False Then szLPTAddress = "LPT" & objPrinterRec.m_iCommPort & ":"

        If iMaxTrys < 1 Then iMaxTrys = 1

        If objPort Is Nothing = False AndAlso objPrinterRec Is Nothing = False Then
            For iTrysNeeded = 1 To iMaxTrys
                SetLabelText(lblStatus, "Connecting Attempt: " & iTrysNeeded)

                ' On a retry after a busy handshake, the port is still open, so the status is
                ' reset to ePortOpen here and the handshake lines are tested again below.
                If objPort.IsOpen Then
                    objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen
                Else
                    objPort.OpenPort(szLPTAddress)

                    If objPort.IsOpen = True Then
                        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen
                    End If
                End If


                If objPort.IsOpen = True Then
                    ' The DSR and CTS tests each downgrade only when the record names that method,
                    ' so at most one of them applies.
                    If objPrinterRec.m_eHandShakeMethod = cPrinters.eHandShake.DSR AndAlso objPort.DsrHolding = False Then
                        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eBusy
                        LastError = "LPT Printer Not Ready (DSR)"
                        SetLabelText(lblStatus, LastError & " Retry " & iTrysNeeded)

                    End If

                    If objPrinterRec.m_eHandShakeMethod = cPrinters.eHandShake.CTS AndAlso objPort.CTSHolding = False Then
                        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eBusy
                        LastError = "LPT Printer Not Ready (CTS)"
                        SetLabelText(lblStatus, LastError & " Retry " & iTrysNeeded)
                    End If
                End If

                ' Success leaves the loop here, before the Select below.
                If objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen Then
                    Exit For
                End If

                Select Case objResult.m_eResult
                    Case EposComms.cTCPClient2.eComPortStatus.eNoSuchPort
                        Exit For
                    Case EposComms.cTCPClient2.eComPortStatus.ePortOpen
                        objResult.m_szError = String.Empty
                        If lblStatus Is Nothing = False Then
                            SetLabelText(lblStatus, "Connected To Printer")
                            System.Threading.Thread.Sleep(1000)
                        End If
                        Exit For
                    Case Else
                        'Other Errors

                End Select

                ' The 300 ms pause is skipped after the last attempt.
                If iTrysNeeded <> iMaxTrys Then
                    System.Threading.Thread.Sleep(300)
                End If

            Next iTrysNeeded
        End If

        OpenLPTPort = objResult
    End Function
#End Region

#Region "Open TCP Port"
    ''' <summary>
    ''' Connects to the record's IP address on TCP port 9100, making up to iTrys attempts. The count
    ''' is not clamped: zero or less runs no attempt, closes the socket and returns eError with an
    ''' empty message. objPort is passed ByRef, so a socket created here replaces the caller's
    ''' reference. Paper status is queried once, after a successful connect.
    ''' </summary>
    Private Function OpenTCPPort(ByRef lblStatus As System.Windows.Forms.Label, ByVal objConfig As cPrinterConfig, ByRef objPort As System.Net.Sockets.Socket, ByVal objPrinterRec As EposDatabase.cPrintersRec, _
                                 ByVal iWriteBufferSize As Integer, ByVal iTrys As Integer, ByVal bGetPrinterStatus As Boolean) As EposComms.cTCPClient2.cOpenPortResult
        Dim iTry As Integer
        Dim objCloseResult As cCloseSocketResult
        Dim objResult As EposComms.cTCPClient2.cOpenPortResult
        Dim szIP As String
        Dim bConnected As Boolean

        objResult = New EposComms.cTCPClient2.cOpenPortResult
        objResult.m_szError = String.Empty
        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError

        If objPrinterRec Is Nothing = False Then szIP = objPrinterRec.IPAddress

        bConnected = False

        If objPrinterRec Is Nothing = False Then
            For iTry = 1 To iTrys
                ' A new IPv4 TCP stream socket is created whenever objPort is Nothing. If creation
                ' fails, its message is kept and the pass counts as not connected.
                If objPort Is Nothing = True Then
                    'the port is closed  so reopen
                    Try
                        objPort = New System.Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
                    Catch ex As Exception
                        objResult.m_szError = ex.Message
                        objPort = Nothing
                    End Try
                End If

                If objPort Is Nothing = False Then
                    ' Clearing the error here lets only this pass's timeout failures decide
                    ' whether a connect is attempted.
                    objResult.m_szError = String.Empty
                    Try
                        objPort.SendTimeout = 3000
                    Catch ex As Exception
                        objResult.m_szError = ex.Message
                    End Try
                    Try
                        objPort.ReceiveTimeout = 3000
                    Catch ex As Exception
                        objResult.m_szError = ex.Message
                    End Try

                    ' Any failure setting a timeout skips the connect for this pass, which then
                    ' closes the socket below.
                    If objResult.m_szError.Length > 0 Then
                        bConnected = False
                    Else
                        cLog.Log(m_szAppPath, cLog.eLogType.SocketTrace, "In cPrintDoc.OpenTCPPort Try: " & iTry & " IP: " & szIP)

                        SetLabelText(lblStatus, "Connecting Attempt " & iTry)

                        Dim objTimeOutConnect As cTCPTimeoutConnect

                        ' The connect attempt is bounded by TimeOutSeconds. Success is judged
                        ' afterwards by SocketConnected on the socket, not by the Connect call
                        ' itself.
                        objTimeOutConnect = New cTCPTimeoutConnect(objPort, TimeOutSeconds, szIP, 9100)

                        objTimeOutConnect.Connect()

                        bConnected = SocketConnected(objPort)
                        cLog.Log(m_szAppPath, cLog.eLogType.SocketTrace, "In cPrintDoc.OpenTCPPort Connected: " & bConnected)

                    End If
                End If

                ' A failed pass closes the socket before the next attempt, so each retry starts
                ' from CloseSocket's state.
                If bConnected = True Then
                    Exit For
                Else
                    CloseSocket(objPort)
                End If
            Next iTry

            If bConnected = True Then
                If objPort Is Nothing = False Then
                    Try
                        ' Both timeouts are set again after connecting, at 3000 ms. Errors here
                        ' are ignored, and the connection is still treated as open.
                        objPort.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.ReceiveTimeout, 3000)
                        objPort.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.SendTimeout, 3000)
                    Catch ex As Exception

                    End Try

                End If

                ' The paper status query uses the connected socket and does not change the
                ' ePortOpen result set below.
                If bGetPrinterStatus = True Then
                    objResult.m_ePaperStatus = GetPaperStatusComms(objPrinterRec, objConfig, objPort)
                End If



                objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen

            Else
                ' After all tries fail, the socket is closed again. The error text then holds the
                ' last creation or timeout message, or is empty if only the connect failed.
                CloseSocket(objPort)
            End If
        Else
            objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError
            objResult.m_szError = "No Printer Record"
        End If

        OpenTCPPort = objResult
    End Function
#End Region

#Region "Open USB Port"
    ''' <summary>
    ''' Maps the record's USBPortNo to a device string through cUSBPortMappings and lists matching
    ''' devices once, before retrying. Each pass tries the devices in order until one opens. Unlike
    ''' the serial path, paper status is queried on every pass where the port is open. Retries are
    ''' spaced 300 ms apart and stop early on ePortOpen.
    ''' </summary>
    Private Function OpenUSBPort(ByRef lblStatus As System.Windows.Forms.Label, ByVal objConfig As cPrinterConfig, ByRef objPort As EposDatabase.cUSB, ByVal objPrinterRec As EposDatabase.cPrintersRec, _
                                 ByVal iMaxTrys As Integer, ByVal iWriteBufferSize As Integer, ByVal bGetPrinterStatus As Boolean) As EposComms.cTCPClient2.cOpenPortResult
        Dim objPI As New EposDatabase.cUSBPortMappings
        Dim objResult As EposComms.cTCPClient2.cOpenPortResult
        Dim iTrysNeeded As Integer
        Dim szDeviceName As String
        Dim objFoundDevices As Collection


        objResult = New EposComms.cTCPClient2.cOpenPortResult
        objResult.m_szError = String.Empty
        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError

        If objPrinterRec Is Nothing = False Then szDeviceName = objPI.GetDeviceString(objPrinterRec.USBPortNo)

        If iMaxTrys < 1 Then iMaxTrys = 1

        If objPort Is Nothing = False AndAlso objPrinterRec Is Nothing = False Then
            ' The device list is built once, so a device attached during the retries is not found
            ' by this call.
            objFoundDevices = objPort.GetDevicesList(szDeviceName, 0, cUSB.cDeviceInfo.eNumDeviceType.eByString)

            For iTrysNeeded = 1 To iMaxTrys
                SetLabelText(lblStatus, "Connecting Attempt: " & iTrysNeeded)

                If objPort.IsOpen = True Then
                    objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen
                    objResult.m_szError = String.Empty
                Else
                    ' Both an empty list and no list give eError with "No USB Mapping", and the
                    ' loop keeps retrying against the same list.
                    If objFoundDevices Is Nothing = False Then
                        If objFoundDevices.Count > 0 Then
                            ' The first device that opens stops the search. Failures leave the
                            ' last failed device's error message in the result.
                            For Each objItem As cUSB.cDeviceInfo In objFoundDevices
                                If objPort.Open(objItem) = True Then
                                    Exit For
                                Else
                                    objResult.m_szError = objPort.LastErrorMessage
                                    objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError
                                End If
                            Next objItem
                        Else
                            objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError
                            objResult.m_szError = "No USB Mapping"
                        End If
                    Else
                        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eError
                        objResult.m_szError = "No USB Mapping"
                    End If


                    ' The port's open state overrides any per-device error recorded while
                    ' searching.
                    If objPort.IsOpen Then
                        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.ePortOpen
                        objResult.m_szError = String.Empty
                    End If
                End If

                If objPort.IsOpen = True Then
                    ' Because this runs on every open pass, a handshake that stays busy causes a
                    ' paper status query on each retry.
                    If bGetPrinterStatus = True Then
                        objResult.m_ePaperStatus = GetPaperStatusComms(objPrinterRec, objConfig, objPort)
                    End If

                    If objPrinterRec.m_eHandShakeMethod = cPrinters.eHandShake.DSR AndAlso objPort.DsrHolding = False Then
                        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eBusy
                        objResult.m_szError = "USB Printer Not Ready (DSR)"
                    End If

                    If objPrinterRec.m_eHandShakeMethod = cPrinters.eHandShake.CTS AndAlso objPort.CTSHolding = False Then
                        objResult.m_eResult = EposComms.cTCPClient2.eComPortStatus.eBusy
                        objResult.m_szError = "USB Printer Not Ready (CTS)"
                    End If
                End If

                ' Only ePortOpen and eNoSuchPort end the loop. eBusy and eError fall through to
                ' the sleep and retry.
                Select Case objResult.m_eResult
                    Case EposComms.cTCPClient2.eComPortStatus.eNoSuchPort
                        Exit For
                    Case EposComms.cTCPClient2.eComPortStatus.ePortOpen
                        objResult.m_szError = String.Empty
                        If lblStatus Is Nothing = False Then
                            SetLabelText(lblStatus, "Connected To Printer")
                            System.Threading.Thread.Sleep(1000)
                        End If
                        Exit For
                    Case Else
                        'Other Errors

                End Select

                If iTrysNeeded <> iMaxTrys Then
                    System.Threading.Thread.Sleep(300)
                End If

            Next iTrysNeeded
        End If

        OpenUSBPort = objResult
    End Function
#End Region


    ''' <summary>
    ''' Returns True when this terminal's EcrNo equals iOnEcr, or when the remote record has the
    ''' same IPAddress as this terminal. For example, this ECR 2 with iOnEcr 5 is still local if
    ''' both records share an IP address. A missing objThisEcr always gives False.
    ''' </summary>
    Private Function IsLocal(ByVal objThisEcr As EposDatabase.cECRRec, ByVal objRemoteEcr As EposDatabase.cECRRec, ByVal iOnEcr As Integer) As Boolean
        Dim bLocal As Boolean

        bLocal = False

        If objThisEcr Is Nothing = False Then
            If objThisEcr.EcrNo = iOnEcr Then
                bLocal = True
            Else
                If objRemoteEcr Is Nothing = False Then
                    If objThisEcr.IPAddress = objRemoteEcr.IPAddress Then
                        bLocal = True
                    End If
                End If
            End If
        End If

        IsLocal = bLocal
    End Function


End Class
