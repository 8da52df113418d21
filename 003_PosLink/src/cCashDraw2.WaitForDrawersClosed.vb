' Waits for every fired cash drawer to report closed, polling each kind of device in turn and then
' raising a closed or alarm-timeout event. WaitForDrawersClosed stores the alarm time and timeout,
' clears the cancel flag, then calls each per-type wait routine whose fired count is above zero,
' one after another on the calling thread. The serial, printer and USB routines each walk their
' own collection of fired drawers and set a deadline of alarm time plus timeout seconds from their
' own start. They reset TimeoutEventRaised and stop early on m_bCancelWait, and the serial and USB
' pollers also feed CheckAlarm on each pass. Each of the three ends by raising OnCashDrawClosed or
' OnCashDrawAlarmTimeOut and clearing its collection, so a call can raise several such events.
Imports System.Threading
Imports EposDatabase

Partial Public Class cCashDraw2

    ''' <summary>
    ''' Polls each fired serial drawer by writing the configured status request, waiting 200 ms and
    ''' reading one reply byte. On an NP3000 whose rear display shares the drawer's COM port, the
    ''' display's already open port object is reused; otherwise a port is opened here and closed
    ''' again afterwards. The result is reported as closed unless some drawer passed the deadline.
    ''' </summary>
    Public Sub WaitForSerialDrawerClosed(ByVal objRearDisplay As cRearDisplay)
        Dim oDrawerExternalDevice As cExternalDevicesRec = Nothing
        Dim bReadFrame As Byte = 0
        Dim bCloseOK As Boolean = True
        Dim bCloseAlarm As Boolean = False
        Dim iStep As Integer

        ' One deadline serves every drawer in the loop, so later drawers only get what time is
        ' left. With DrawerAlarmTime 30 and DrawerAlarmTimeOut 10 the deadline is 40 seconds from
        ' now.
        iStep = DrawerAlarmTime + DrawerAlarmTimeOut
        Dim dtTimeOutTime As DateTime = DateTime.Now.AddSeconds(iStep)

        Dim bValue1 As Boolean = True
        Dim bValue2 As Boolean = True
        Dim bValue3 As Boolean = True

        ' Cleared per call so that OnTimeout is raised at most once per wait.
        TimeoutEventRaised = False

        For Each de As System.Collections.DictionaryEntry In m_collSerialDrawersFired
            oDrawerExternalDevice = CType(de.Value, cExternalDevicesRec)
            Dim szComPort As String = "COM" & oDrawerExternalDevice.m_iComPort
            Dim szRearDisplayComPort As String = String.Empty

            ' szRearDisplayComPort stays empty on other models or with no display. Because
            ' szComPort always starts with "COM", the comparison further down then never matches,
            ' and objRearDisplay is only dereferenced when it was non-null here.
            If m_eTillModel = cECRRec.eTillModels.NP3000 Then
                If objRearDisplay IsNot Nothing Then
                    szRearDisplayComPort = objRearDisplay.SerialPortName
                End If
            End If

            Dim baDrawerCloseCommand As Byte() = Nothing

            ' The command is a slash-separated list of decimal byte values, so "16/4/1" becomes
            ' {16, 4, 1}. Empty parts from "//" are skipped. Parts that fail to convert, such as
            ' non-numbers or values above 255, throw and are silently dropped.
            If SerialDrawClosedCommandPort1.Length > 0 Then
                Dim aComponents() As String
                aComponents = SerialDrawClosedCommandPort1.Split(CType("/", Char))
                Dim szErrorMessage As String = String.Empty
                If aComponents IsNot Nothing Then
                    If aComponents.Length > 0 Then
                        For Each szComponent As String In aComponents
                            If szComponent IsNot Nothing AndAlso szComponent.Length > 0 Then
                                szErrorMessage = String.Empty
                                Try
                                    bReadFrame = CType(CType(szComponent, Integer), Byte)
                                Catch excem As Exception
                                    szErrorMessage = excem.Message
                                End Try
                                If szErrorMessage.Length = 0 Then
                                    Dim iCurrentLen As Integer
                                    If baDrawerCloseCommand IsNot Nothing Then
                                        iCurrentLen = baDrawerCloseCommand.Length
                                    Else
                                        iCurrentLen = 0
                                    End If
                                    ' Grows the array by one slot; iCurrentLen is both the old
                                    ' length and the index of the new last byte.
                                    ReDim Preserve baDrawerCloseCommand(iCurrentLen)
                                    baDrawerCloseCommand(iCurrentLen) = bReadFrame
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            Dim cCashDrawerComPort As cSerialPortEx = Nothing
            Dim bMustClose As Boolean = False

            ' A shared port belongs to the rear display, so bMustClose stays False and the port is
            ' left open after polling.
            If szRearDisplayComPort = szComPort Then
                cCashDrawerComPort = objRearDisplay.SerialPortObject
            Else
                cCashDrawerComPort = New cSerialPortEx("cCashdrawer2.WaitForSerialDrawerClosed", m_szAppPath)
                bMustClose = True
                With cCashDrawerComPort
                    .PortName = "COM" & oDrawerExternalDevice.m_iComPort
                    .BaudRate = oDrawerExternalDevice.m_iBaudRate
                    .Parity = oDrawerExternalDevice.m_eParity
                    .StopBits = oDrawerExternalDevice.m_eStopBits
                    .DataBits = oDrawerExternalDevice.m_iDataBits
                    ' With a 2000 ms read timeout, a silent device makes Read throw after about 2
                    ' s, which sets iCount to -1 and ends polling for this drawer.
                    .WriteTimeout = 2000
                    .ReadTimeout = 2000
                    ' Failures setting DTR/RTS or opening are swallowed here; an unopened port is
                    ' caught by the IsOpen test below and the drawer is skipped.
                    Try
                        .DtrEnable = oDrawerExternalDevice.m_bDTREnable
                    Catch ex As Exception
                    End Try
                    Try
                        .RtsEnable = oDrawerExternalDevice.m_bRTSEnable
                    Catch ex As Exception
                    End Try
                    Try
                        .Open()
                    Catch ex As Exception
                    End Try
                End With
            End If

            If cCashDrawerComPort IsNot Nothing Then
                Dim bIsOpen As Boolean = False
                Try
                    bIsOpen = cCashDrawerComPort.IsOpen
                Catch ex As Exception
                    bIsOpen = False
                End Try
                If bIsOpen = True Then
                    Dim bOK As Boolean = False
                    Dim bTakingTooLong As Boolean = True
                    Dim iTimeInterval As Integer = 0
                    Dim bDataFound As Boolean = False
                    ' Polling continues only while the device replies 84 or 44. A write failure, a
                    ' read error or no data, any other reply byte, the deadline, or a cancel each
                    ' leave the loop.
                    Do While bTakingTooLong = True
                        ' With no command configured nothing is written, and the loop just reads
                        ' whatever the device sends.
                        If baDrawerCloseCommand IsNot Nothing Then
                            If baDrawerCloseCommand.Length > 0 Then
                                If AppPath.Length > 0 Then
                                    Try
                                        cLog.Log(AppPath, cLog.eLogType.SerialDeviceDebugging, "Write Bytes Length = " & baDrawerCloseCommand.Length)
                                    Catch ex As Exception
                                    End Try
                                End If
                                Try
                                    cCashDrawerComPort.Write(baDrawerCloseCommand, 0, baDrawerCloseCommand.Length)
                                    bOK = True
                                Catch excep As Exception
                                    bOK = False
                                End Try
                            Else
                                bOK = True
                            End If
                        Else
                            bOK = True
                        End If
                        ' Leaving on a failed write does not touch bCloseOK, so this drawer counts
                        ' as closed.
                        If bOK = False Then
                            Exit Do
                        End If
                        Dim byData(0) As Byte
                        Dim iCount As Integer
                        Dim bDTRCleared As Boolean = False
                        Thread.Sleep(200)
                        If AppPath.Length > 0 Then
                            Try
                                cLog.Log(AppPath, cLog.eLogType.SerialDeviceDebugging, "RTS = " & cCashDrawerComPort.RtsEnable & " DSR = " & cCashDrawerComPort.DsrHolding & _
                                    " CTS = " & cCashDrawerComPort.CtsHolding & " CD = " & cCashDrawerComPort.CDHolding)
                            Catch ex As Exception

                            End Try
                        End If
                        Try
                            iCount = cCashDrawerComPort.Read(byData, 0, 1)
                        Catch excep As Exception
                            iCount = -1
                            If AppPath.Length > 0 Then
                                cLog.Log(AppPath, cLog.eLogType.SerialDeviceDebugging, "Read Exception: " & excep.Message, cLog.SeverityLevel.SeriousError)
                            End If
                        End Try
                        ' A read error or zero bytes also ends the wait for this drawer without
                        ' marking a timeout.
                        If iCount <= 0 Then
                            Exit Do
                        Else
                            If AppPath.Length > 0 Then
                                Try
                                    cLog.Log(AppPath, cLog.eLogType.SerialDeviceDebugging, "Read Got Data " & byData(0) & " Bytes Read = " & iCount)
                                Catch ex As Exception

                                End Try
                            End If
                            ' Case values are decimal and the comments show them in hex. Replies
                            ' 20 and 12 and any unlisted byte end this drawer's wait at once; only
                            ' 84 and 44 set bDTRCleared and keep polling.
                            Select Case byData(0)
                                Case 20          ' 14 = Drawer open alarm.
                                    bValue1 = True
                                    Exit Do
                                Case 12     ' 0C = Drawer open .
                                    bValue2 = True
                                    Exit Do
                                Case 84  'Printer Cover Open
                                    bValue1 = True
                                    bDTRCleared = True
                                Case 44 '2C='cover closed Printer
                                    bValue1 = True
                                    bDTRCleared = True
                                Case Else
                                    bValue1 = True
                                    Exit Do
                            End Select
                            If bDTRCleared Then
                                ' Wraps the pass counter before it can overflow; the count is
                                ' handed to CheckAlarm on each pass.
                                If iTimeInterval = Integer.MaxValue Then
                                    iTimeInterval = 0
                                End If
                                iTimeInterval += 1
                                ' Without IgnoreTimeout, passing the deadline sets bCloseOK False
                                ' for good, so the final event becomes the alarm timeout. With
                                ' IgnoreTimeout, OnTimeout fires once and polling goes on. A
                                ' DrawerAlarmTimeOut of zero or less disables both.
                                If IgnoreTimeout = False Then
                                    If DrawerAlarmTimeOut > 0 Then
                                        If DateTime.Now > dtTimeOutTime Then
                                            bCloseOK = False
                                            bTakingTooLong = False
                                            Exit Do
                                        End If
                                    End If
                                Else
                                    If (Not TimeoutEventRaised) AndAlso DateTime.Now > dtTimeOutTime AndAlso (DrawerAlarmTimeOut > 0) Then
                                        RaiseEvent OnTimeout(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bValue1, bValue2, bValue3))
                                        TimeoutEventRaised = True
                                    End If
                                End If
                            Else
                                Exit Do
                            End If

                            CheckAlarm(iTimeInterval, bDataFound, bCloseAlarm)
                            ' A cancel ends only this drawer's loop. The For Each still moves on
                            ' to the next serial drawer, which is polled at least once before the
                            ' flag is checked again.
                            If m_bCancelWait Then
                                Exit Do
                            End If
                        End If
                    Loop
                    ' Only a port opened by this routine is flushed, closed and disposed. Each
                    ' step is guarded so that one failure does not skip the rest.
                    If bMustClose Then
                        Try
                            cCashDrawerComPort.DiscardInBuffer()
                        Catch ex As Exception
                        End Try
                        Try
                            cCashDrawerComPort.DiscardOutBuffer()
                        Catch ex As Exception
                        End Try
                        Try
                            cCashDrawerComPort.Close()
                        Catch ex As Exception
                        End Try
                        Try
                            cCashDrawerComPort.Dispose()
                        Catch ex As Exception
                        End Try
                        cCashDrawerComPort = Nothing
                    End If
                End If
            End If
        Next

        ' bCloseOK is never set back to True, so one timed-out drawer makes the single event for
        ' all serial drawers the alarm timeout.
        If bCloseOK Then
            RaiseEvent OnCashDrawClosed(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bValue1, bValue2, bValue3))
        Else
            RaiseEvent OnCashDrawAlarmTimeOut(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bValue1, bValue2, bValue3))
        End If

        ' Emptied so that the next wait starts only with newly fired drawers.
        m_collSerialDrawersFired.Clear()

    End Sub

    ''' <summary>
    ''' Hands each fired printer drawer to WaitForPrinterDrawerClosedProc. bCloseOK keeps only the
    ''' last printer's result, and it stays False when the collection is empty or holds only
    ''' Nothing, which raises the alarm-timeout event.
    ''' </summary>
    Public Sub WaitForPrinterDrawerClosed()

        Dim oPrinterRec As cPrintersRec
        Dim oDE As DictionaryEntry
        Dim bCloseOK As Boolean
        Dim iStep As Integer

        iStep = DrawerAlarmTime + DrawerAlarmTimeOut
        Dim ds As DateTime = DateTime.Now.AddSeconds(iStep)

        Dim bValue1 As Boolean = True
        Dim bValue2 As Boolean = True
        Dim bValue3 As Boolean = True

        ' Cleared per call so that OnTimeout is raised at most once per wait.
        TimeoutEventRaised = False

        For Each oDE In m_collPrinterDrawersFired
            oPrinterRec = CType(oDE.Value, cPrintersRec)
            If oPrinterRec IsNot Nothing Then
                bCloseOK = WaitForPrinterDrawerClosedProc(gblOptions.szAppPath, gblOptions.cThisECR, oPrinterRec, bValue1, bValue2, bValue3)
            End If
            ' A cancel stops the remaining printers from being waited on.
            If m_bCancelWait Then
                Exit For
            End If
        Next
        If bCloseOK Then
            RaiseEvent OnCashDrawClosed(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bValue1, bValue2, bValue3))
        Else
            RaiseEvent OnCashDrawAlarmTimeOut(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bValue1, bValue2, bValue3))
        End If
        m_collPrinterDrawersFired.Clear()
    End Sub

    ''' <summary>
    ''' Retries the open only while the failure is because the port is already open, sleeping 400 ms
    ''' between tries. Any other failure returns False at once. With iTrys 6 there are at most six
    ''' attempts and about 2.4 s of sleeping. A count below 1 is treated as 1, and a Nothing
    ''' argument goes straight to the failure log.
    ''' </summary>
    Private Function OpenUSBPort(ByRef objUSBPort As cUSB, ByVal oDevice As cUSB.cDeviceInfo, ByVal iTrys As Integer) As Boolean
        If objUSBPort IsNot Nothing AndAlso oDevice IsNot Nothing Then
            If iTrys < 1 Then
                iTrys = 1
            End If
            For i As Integer = 1 To iTrys
                cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "OpenUSBPort DevType:" & CType(oDevice.DeviceType, Integer) & " TRY " & i)
                If objUSBPort.Open(oDevice) Then
                    cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "OpenUSBPort Is Open DevType:" & CType(oDevice.DeviceType, Integer) & " TRY " & i)
                    Return True
                Else
                    If Not objUSBPort.PortAlreadyOpen Then 'we couldn't open it and it isn't because the port is already open so fail it
                        cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "OpenUSBPort Error DevType:" & CType(oDevice.DeviceType, Integer) & " TRY " & i)
                        Return False
                    Else
                        'Else we are here cos its already open so wait and try again
                        Thread.Sleep(400)
                        cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "OpenUSBPort Port Already Open Retry DevType:" & CType(oDevice.DeviceType, Integer) & " TRY " & i)
                    End If
                End If
            Next
        End If
        cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Out OpenUSBPort Port Fail")
        Return False
    End Function

    ''' <summary>
    ''' For each fired USB drawer, maps its port number through cUSBPortMappings, lists the devices
    ''' on that port and polls the first one that opens until it reports closed. bTakingTooLong and
    ''' bCloseOK are shared across drawers, so after one timeout later drawers are opened and closed
    ''' without any polling. The bValue flags start False here, unlike the serial routine.
    ''' </summary>
    Public Sub WaitForUSBDrawerClosed()
        Dim bCloseAlarm As Boolean
        Dim bCloseOK As Boolean = False
        Dim bTakingTooLong As Boolean = True
        Dim iTimeInterval As Integer = 0

        Dim bDataFound As Boolean = False
        Dim iStep As Integer

        iStep = DrawerAlarmTime + DrawerAlarmTimeOut
        Dim dtTimeOutTime As DateTime = DateTime.Now.AddSeconds(iStep)

        Dim bValue1 As Boolean = False
        Dim bValue2 As Boolean = False
        Dim bValue3 As Boolean = False

        TimeoutEventRaised = False

        For Each de As DictionaryEntry In m_collUSBDrawersFired
            Dim oDrawerExternalDevice As cExternalDevicesRec = CType(de.Value, cExternalDevicesRec)
            Dim oPortMapping As cUSBPortMappingsRec = cUSBPortMappings.GetPort(oDrawerExternalDevice.m_iUSBPort)
            If oPortMapping IsNot Nothing AndAlso oPortMapping.USBPort.Length > 0 Then
                Dim objUSBPort As New cUSB(m_szAppPath)
                Dim bGotData As Boolean = False
                Dim oDevices As Collection = objUSBPort.GetDevicesList(oPortMapping.USBPort, 0, cUSB.cDeviceInfo.eNumDeviceType.Unknown)
                If oDevices.Count > 0 Then
                    For Each oDevice As cUSB.cDeviceInfo In oDevices
                        If OpenUSBPort(objUSBPort, oDevice, 6) Then
                            While bTakingTooLong
                                Dim bytesToWrite As Byte() = Nothing
                                Dim bytesToRead As Integer = 0
                                ' A printer is sent the ESC/POS GS r 2 drawer-status request and
                                ' one status byte is read after 300 ms. It counts as closed when
                                ' cUtilities.GetBitValue reports bit 1 of that byte as set.
                                Select Case CType(objUSBPort.DeviceType, cUSB.cDeviceInfo.eNumDeviceType)
                                    Case cUSB.cDeviceInfo.eNumDeviceType.Printer
                                        bytesToWrite = New Byte(2) {}
                                        bytesToWrite(0) = &H1D
                                        bytesToWrite(1) = &H72
                                        bytesToWrite(2) = 2
                                        objUSBPort.ReadTimeout = 10
                                        cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Status For Printer")
                                        If objUSBPort.Write(bytesToWrite, 0, bytesToWrite.Length) Then
                                            Dim byStatus(0) As Byte
                                            Thread.Sleep(300)
                                            bytesToRead = objUSBPort.Read(byStatus, 0, byStatus.Length)
                                            If bytesToRead > 0 Then
                                                cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Status For Printer Read " & bytesToRead & " Byte Data: " & byStatus(0))
                                                If cUtilities.GetBitValue(byStatus(0), 1) Then
                                                    bGotData = True
                                                Else
                                                    bGotData = False
                                                End If
                                            Else
                                                ' A failed read or write counts as closed, so an
                                                ' unresponsive printer ends the wait instead of
                                                ' running until the deadline.
                                                cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Status For Printer No Read Byte " & objUSBPort.LastErrorMessage)
                                                bGotData = True
                                            End If
                                        Else
                                            cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Status For Printer Failed To Write " & objUSBPort.LastErrorMessage)
                                            bGotData = True
                                        End If
                                    Case cUSB.cDeviceInfo.eNumDeviceType.CashDrawer
                                        cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Status For DeviceType CashDrawer")
                                        ' A cash-drawer device is only read, with no request sent.
                                        ' A second byte of 7 or less means closed: 0x05 stops
                                        ' polling, while 0x08 keeps waiting. No bytes read also
                                        ' counts as closed.
                                        Dim byStatus(2) As Byte
                                        byStatus(0) = &H0
                                        byStatus(1) = &H0
                                        byStatus(2) = &H0
                                        bytesToRead = objUSBPort.Read(byStatus, 0, byStatus.Length)
                                        If bytesToRead > 0 Then
                                            cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Status For CashDrawer Read " & bytesToRead & " Byte Data: " & byStatus(0))
                                            If byStatus(1) <= 7 Then
                                                bGotData = True
                                            Else
                                                bGotData = False
                                            End If
                                        Else
                                            bGotData = True
                                        End If
                                    ' A device of unknown type is treated as closed at once.
                                    Case Else
                                        cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Status For Printer No Device Type")
                                        bGotData = True
                                End Select
                                ' Still open: the same counter, deadline and IgnoreTimeout
                                ' handling as the serial poll.
                                If Not bGotData Then
                                    If iTimeInterval = Integer.MaxValue Then
                                        iTimeInterval = 0
                                    End If
                                    iTimeInterval += 1
                                    If IgnoreTimeout = False Then
                                        If DrawerAlarmTimeOut > 0 Then
                                            If DateTime.Now > dtTimeOutTime Then
                                                bCloseOK = False
                                                bTakingTooLong = False
                                                Exit While
                                            End If
                                        End If
                                    Else
                                        If (Not TimeoutEventRaised) AndAlso DateTime.Now > dtTimeOutTime AndAlso (DrawerAlarmTimeOut > 0) Then
                                            RaiseEvent OnTimeout(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bValue1, bValue2, bValue3))
                                            TimeoutEventRaised = True
                                        End If
                                    End If
                                Else
                                    ' Unlike the serial routine, a later drawer that reports
                                    ' closed sets bCloseOK back to True.
                                    bValue1 = True
                                    bCloseOK = True
                                    Exit While
                                End If
                                CheckAlarm(iTimeInterval, bDataFound, bCloseAlarm)
                                If m_bCancelWait Then
                                    Exit While
                                End If
                            End While
                            ' The port is closed whatever ended the loop. Exit For means only the
                            ' first device that opens is polled; further devices are tried only
                            ' after a failed open.
                            objUSBPort.ClosePort()
                            Exit For
                        Else
                            cLog.Log(m_szAppPath, cLog.eLogType.SerialDeviceDebugging, "Failed To Open USB Port")
                        End If
                        ' Checked once per device so that a cancel also stops trying the remaining
                        ' devices on this port.
                        If m_bCancelWait Then
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        ' One event covers all USB drawers, decided by the last value bCloseOK took.
        If bCloseOK Then
            RaiseEvent OnCashDrawClosed(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bValue1, bValue2, bValue3))
        Else
            RaiseEvent OnCashDrawAlarmTimeOut(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bValue1, bValue2, bValue3))
        End If
        m_collUSBDrawersFired.Clear()
    End Sub

    ''' <summary>
    ''' Sum of the fired counts across all nine drawer types.
    ''' </summary>
    Public ReadOnly Property TotalDrawersFired() As Integer
        Get
            Return 0 + PortIODrawersFired + OPOSDrawersFired + PrinterDrawersFired + USBDrawersFired + SerialDrawersFired + _
                PTCashDrawerDLLDrawersFired + DatavanIODrawersFired + MicrosWS6DrawersFired + OtherCashDrawerDLLDrawersFired
        End Get
    End Property

    ''' <summary>
    ''' The routines run one after another on this thread, each with its own deadline taken when it
    ''' starts. The whole call can therefore block for roughly the sum of their waits, and it
    ''' returns only after the last one finishes.
    ''' </summary>
    Public Sub WaitForDrawersClosed(ByRef objMainForm As Form, ByVal objRearDisplay As cRearDisplay, ByVal iDrawerAlarmTimeSeconds As Integer, ByVal iDrawerAlarmTimeOut As Integer)
        Dim iCallbacks As Integer

        DrawerAlarmTime = iDrawerAlarmTimeSeconds
        DrawerAlarmTimeOut = iDrawerAlarmTimeOut

        ' The serial, printer and USB routines do not reset this flag, so a cancel raised during
        ' an earlier routine also cuts short those called after it.
        m_bCancelWait = False
        iCallbacks = 0
        If PortIODrawersFired > 0 Then
            iCallbacks += 1
            WaitForPortIODrawerClosed()
        End If
        If OPOSDrawersFired > 0 Then
            iCallbacks += 1
            WaitForOPOSDrawerClosed(objMainForm)
        End If
        If PTCashDrawerDLLDrawersFired > 0 Then
            iCallbacks += 1
            WaitForPTCashDrawerDLLDrawersClosed()
        End If
        If OtherCashDrawerDLLDrawersFired > 0 Then
            iCallbacks += 1
            WaitForOtherCashDrawersClosed()
        End If
        If MicrosWS6DrawersFired > 0 Then
            iCallbacks += 1
            WaitForMicrosWS6DrawersClosed()
        End If
        If DatavanIODrawersFired > 0 Then
            iCallbacks += 1
            WaitForDatavanIODrawersClosed()
        End If
        If PrinterDrawersFired > 0 Then
            iCallbacks += 1
            WaitForPrinterDrawerClosed()
        End If
        If USBDrawersFired > 0 Then
            iCallbacks += 1
            WaitForUSBDrawerClosed()
        End If
        If SerialDrawersFired > 0 Then
            iCallbacks += 1
            WaitForSerialDrawerClosed(objRearDisplay)
        End If
    End Sub

End Class
