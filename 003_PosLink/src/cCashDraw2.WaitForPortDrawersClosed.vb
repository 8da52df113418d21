' Waits after cash drawers have been fired until they report closed, using the route each drawer
' is wired through: OPOS digital I/O, a direct I/O port polled by one of two loops, or a receipt
' printer queried over serial or USB. Each wait raises OnCashDrawClosed or OnCashDrawAlarmTimeOut
' at the end and then clears the collection of fired drawers it read, so drawers must be added to
' that collection before the wait is called. The polling loops share one pattern. An iteration
' counter feeds CheckAlarm, which paces each pass and sounds the alarm. A deadline of
' DrawerAlarmTime plus DrawerAlarmTimeOut seconds ends the wait unless IgnoreTimeout is set, and
' m_bCancelWait lets the user abort. Two further functions pulse a drawer open directly, through
' an I/O-space byte or a mapped USB port.
Imports System.IO.Ports
Imports EposDatabase
Imports EposComms


Partial Public Class cCashDraw2

#Region "Properties"

#End Region

#Region "Methods"

#Region "Private Methods"

    ''' <summary>
    ''' Builds per-slot fired flags and OPOS port names from m_collOPOSDrawersFired and hands them
    ''' to DoOPOSCashDrawerProc. That call fills the drawer-closed flags and bRetOp. The result
    ''' picks which event is raised and is also returned.
    ''' </summary>
    Public Function WaitForOPOSDrawerClosed(objMainForm As Form) As Boolean

        System.Threading.Thread.Sleep(250)

        Dim objCashDrawer As cExternalDevicesRec
        Dim eDictDrawer As DictionaryEntry
        ' Arrays of bound 3 give slots 0 to 3. Only slots 1 and 2 are filled; slot 0 is the
        ' catch-all for unmatched device types and is skipped by the iDrawer > 0 test.
        Dim bDrawCashDrawFired(3) As Boolean
        Dim szOPOSPort(3) As String
        Dim iCash As Integer = 0

        Dim iAlarmSecs As Integer = DrawerAlarmTime + DrawerAlarmTimeOut
        Dim bRet As Boolean = False
        Dim bEndTime As DateTime = DateTime.Now.AddSeconds(iAlarmSecs)

        Dim bDrawer1Closed As Boolean = False
        Dim bDrawer2Closed As Boolean = False
        ' No device type maps to slot 3, so drawer 3 starts closed and never holds back the
        ' combined result.
        Dim bDrawer3Closed As Boolean = True
        Dim bRetOp As Boolean = False

        Me.TimeoutEventRaised = False
        Dim iDrawer As Integer = 0
        For Each eDictDrawer In m_collOPOSDrawersFired
            objCashDrawer = DirectCast(eDictDrawer.Value, cExternalDevicesRec)
            ' ePULLERPX devices take slot 1 and eCRCMK1000 devices take slot 2. A later entry of
            ' the same type overwrites the earlier one's slot.
            Select Case objCashDrawer.m_eDeviceType
                Case cExternalDevicesRec.eDeviceType.ePULLERPX
                    iDrawer = 1
                Case cExternalDevicesRec.eDeviceType.eCRCMK1000
                    iDrawer = 2
                Case Else
                    iDrawer = 0
            End Select
            If iDrawer > 0 Then
                Select Case objCashDrawer.m_eCommsMode
                    Case cExternalDevicesRec.eCommsMode.eCom_OPOSDIOPULLER
                        ' A drawer with an empty OPOSPort is marked not fired and is not counted
                        ' in iCash.
                        If objCashDrawer.OPOSPort.Length > 0 Then
                            bDrawCashDrawFired(iDrawer) = True
                            iCash += 1
                            szOPOSPort(iDrawer) = objCashDrawer.OPOSPort
                        Else
                            bDrawCashDrawFired(iDrawer) = False
                            szOPOSPort(iDrawer) = String.Empty
                        End If
                End Select
            End If
        Next

        ' When no drawer qualified, DoOPOSCashDrawerProc is not called and bRetOp stays False, so
        ' the alarm-timeout event is raised.
        If iCash > 0 Then
            DoOPOSCashDrawerProc(objMainForm, bDrawCashDrawFired, szOPOSPort, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed, bRetOp)
        End If

        If bRetOp Then
            RaiseEvent OnCashDrawClosed(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
        Else
            RaiseEvent OnCashDrawAlarmTimeOut(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
        End If
        ' Clearing the collection means the next wait only sees drawers fired after this one.
        m_collOPOSDrawersFired.Clear()

        Return bRetOp

    End Function

    ''' <summary>
    ''' Polls drawer 1 through a 64-bit physical I/O address until it reads closed, a timeout passes
    ''' or the user cancels. It writes the outcome into bRet and the drawer flags. iClosedVal is not
    ''' used here; the per-drawer closed test comes from DrawerClosedBits.
    ''' </summary>
    Private Sub WaitFor64BitAddressClosed(ByVal iClosedVal As Byte, ByRef bRet As Boolean, _
                                          ByRef bDrawer1Closed As Boolean, _
                                          ByRef bDrawer2Closed As Boolean, _
                                          ByRef bDrawer3Closed As Boolean, _
                                          bWaitForIOPort() As Boolean)

        Dim iVal As Byte = 0
        Dim iInPort, iOutPort As Long
        Dim bCloseOk As Boolean
        Dim bContinue As Boolean = True
        Dim iAlarmCount As Integer = 0
        Dim bOtherTone As Boolean = False
        Dim iAlarmSecs As Integer = DrawerAlarmTime + DrawerAlarmTimeOut
        Dim bEndTime As DateTime = DateTime.Now.AddSeconds(iAlarmSecs)

        Dim szErrMsg As String = String.Empty
        Try
            ' Prefixing "&H" makes CLng read the setting as hex, so "378" becomes 888. A parse
            ' failure is swallowed and leaves iInPort at 0.
            iInPort = CLng("&H" & DrawInPutAddress)
        Catch ex As Exception
            'We already know the address is valid
        End Try
        Try
            ' Only the first output address is used. An unparsable value falls back to 0.
            iOutPort = CLng("&H" & DrawOutPutAddress(1))
        Catch ex As Exception
            iOutPort = 0
        End Try

        'First we need to trigger the drawers to fire
        Dim iPortVal As Long = 0
        Dim iNewVal As Long = 0
        Dim bDrawerPort As Boolean
        ' Read-modify-write sets bit 0 and keeps the other bits, so &H40 becomes &H41. If the read
        ' or the write fails, bDrawerPort stays False and the whole wait is skipped, leaving bRet
        ' and the flags as the caller passed them.
        If WinIOGetPhysLong(iOutPort, iPortVal, szErrMsg) Then
            iNewVal = (iPortVal Or 1)
            bDrawerPort = WinIOSetPhysLong(iOutPort, iNewVal, szErrMsg)
        End If

        If bDrawerPort Then

            ' All flags start closed, so drawers 2 and 3 never block this loop; only drawer 1 is
            ' polled.
            bDrawer1Closed = True
            bDrawer2Closed = True
            bDrawer3Closed = True

            While bContinue
                If bWaitForIOPort(1) Then
                    'We have the address just wait until pressed
                    WinIOGetPhysLong(iInPort, iPortVal, szErrMsg)
                    ' Pads the 32-bit reading to 32 binary digits and takes characters 25 to 32,
                    ' the low byte. For example &H1A5 gives "10100101", which BinaryToValue turns
                    ' into the byte tested for closure.
                    iVal = CByte(cUtilities.BinaryToValue(Mid(Convert.ToString(iPortVal, 2).PadLeft(32, "0"c), 25)))
                    bDrawer1Closed = DrawerClosedBits(1).IsClosed(iVal)
                End If

                ' The wait succeeds only when every flag is closed; bRet True is the only success
                ' path.
                If (bDrawer1Closed And bDrawer2Closed And bDrawer3Closed) Then
                    bRet = True
                    Exit While
                End If

                'Wait for drawer to be closed
                If iAlarmCount = Integer.MaxValue Then iAlarmCount = 0
                ' The counter is reset before it reaches Integer.MaxValue so the increment cannot
                ' overflow. Its value drives the alarm threshold in CheckAlarm.
                iAlarmCount += 1

                ' With timeouts honoured, a positive DrawerAlarmTimeOut ends the wait once
                ' bEndTime passes. A zero or negative value means waiting until closed or
                ' cancelled.
                If Not IgnoreTimeout Then
                    'Current code 
                    If DrawerAlarmTimeOut > 0 Then
                        Dim tDateTimeNow As DateTime = DateTime.Now
                        If tDateTimeNow > bEndTime Then
                            bRet = False
                            bContinue = False
                            Exit While
                        End If
                    End If
                Else               'If we do not wish to time out just keep ringing bell and return false. 
                    ' With IgnoreTimeout set, the loop keeps going past the deadline but raises
                    ' OnTimeout once. TimeoutEventRaised, reset by the caller before the wait,
                    ' stops it from repeating.
                    If Not Me.TimeoutEventRaised Then
                        'And tell the application so it can deal with it
                        Dim tDateTimeNow As DateTime = DateTime.Now
                        If tDateTimeNow > bEndTime AndAlso Me.DrawerAlarmTimeOut > 0 Then
                            RaiseEvent OnTimeout(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, _
                                                                             bDrawer1Closed, bDrawer2Closed, _
                                                                             bDrawer3Closed))
                            Me.TimeoutEventRaised = True
                        End If
                    End If
                End If

                ' The local bOtherTone fills CheckAlarm's event-raised slot, and bCloseOk fills
                ' its tone-toggle slot, so both carry alarm state between passes.
                CheckAlarm(iAlarmCount, bOtherTone, bCloseOk)

                'Give user chance to abort
                If m_bCancelWait Then
                    ' Cancelling leaves bRet at whatever the caller passed in.
                    Exit While
                End If

            End While
        End If

    End Sub

    ''' <summary>
    ''' Polls up to three drawers through a 32-bit port address, reading one byte per pass and
    ''' testing each waited drawer's closed bits against it. Ends on all closed, timeout or cancel,
    ''' as in the 64-bit loop.
    ''' </summary>
    Private Sub WaitFor32BitAddressClosed(ByVal iClosedVal As Byte, ByRef bRet As Boolean, _
                                          ByRef bDrawer1Closed As Boolean, _
                                          ByRef bDrawer2Closed As Boolean, _
                                          ByRef bDrawer3Closed As Boolean, _
                                          bWaitForIOPort() As Boolean)

        Dim iAddress As Integer
        Dim iOutPort As Integer
        Dim iVal As Byte = 0
        Dim bCloseOk As Boolean
        Dim bContinue As Boolean = True
        Dim iAlarmCount As Integer = 0
        Dim bOtherTone As Boolean = False
        Dim iAlarmSecs As Integer = DrawerAlarmTime + DrawerAlarmTimeOut
        Dim bEndTime As DateTime = DateTime.Now.AddSeconds(iAlarmSecs)

        Try
            ' A hex setting that cannot be parsed falls back to address 0, and so does the output
            ' port below.
            iAddress = CInt("&H" & DrawInPutAddress)
        Catch ex As Exception
            'We already know the address is valid
            iAddress = 0
        End Try

        Try
            iOutPort = CInt("&H" & DrawOutPutAddress(1))
        Catch ex As Exception
            'We already know the address is valid
            iOutPort = 0
        End Try

        While bContinue

            ' Some drawers only report status after a value is written to the output port. The
            ' write is followed by DelayOnDrawerFire milliseconds before reading.
            If Me.ValueToSendToGetStatus > 0 Then
                'If an output value needs to be set off to get the status we can do that
                WritePortChar(iOutPort, Me.ValueToSendToGetStatus)
                System.Threading.Thread.Sleep(Me.DelayOnDrawerFire)
            End If

            ' ReadPortChar is also given the expected closed value.
            iVal = ReadPortChar(iAddress, iClosedVal)
            ' When the drawer is flagged as reading 255 falsely, a 255 is replaced by the closed
            ' value so it counts as closed.
            If m_bRead255IsFaulty And iVal = 255 Then
                iVal = iClosedVal   'To get around faulty drawer
            End If

            ' Only drawers enlisted in bWaitForIOPort are re-evaluated; the others keep the closed
            ' value the caller set.
            If bWaitForIOPort(1) Then
                bDrawer1Closed = DrawerClosedBits(1).IsClosed(iVal)
            End If
            If bWaitForIOPort(2) Then
                bDrawer2Closed = DrawerClosedBits(2).IsClosed(iVal)
            End If
            If bWaitForIOPort(3) Then
                bDrawer3Closed = DrawerClosedBits(3).IsClosed(iVal)
            End If


            ' Success requires all three flags closed; any one still open keeps polling.
            If (bDrawer1Closed And bDrawer2Closed And bDrawer3Closed) Then
                bRet = True
                Exit While
            End If

            'Wait for drawer to be closed
            If iAlarmCount = Integer.MaxValue Then iAlarmCount = 0
            iAlarmCount += 1

            ' The deadline and OnTimeout handling match the 64-bit loop: a hard stop with bRet
            ' False, or a single OnTimeout when timeouts are ignored.
            If Not IgnoreTimeout Then
                'Current code 
                If DrawerAlarmTimeOut > 0 Then
                    Dim tDateTimeNow As DateTime = DateTime.Now
                    If tDateTimeNow > bEndTime Then
                        bRet = False
                        bContinue = False
                        Exit While
                    End If
                End If
            Else               'If we do not wish to time out just keep ringing bell and return false. 
                If Not Me.TimeoutEventRaised Then
                    'And tell the application so it can deal with it
                    Dim tDateTimeNow As DateTime = DateTime.Now
                    If tDateTimeNow > bEndTime AndAlso Me.DrawerAlarmTimeOut > 0 Then
                        RaiseEvent OnTimeout(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, _
                                                                         bDrawer1Closed, bDrawer2Closed, _
                                                                         bDrawer3Closed))
                        Me.TimeoutEventRaised = True
                    End If
                End If
            End If

            ' The local bOtherTone carries the alarm-raised state and bCloseOk carries the tone
            ' toggle, matching CheckAlarm's parameter order.
            CheckAlarm(iAlarmCount, bOtherTone, bCloseOk)

            'Give user chance to abort
            If m_bCancelWait Then
                Exit While
            End If


        End While

    End Sub

    ''' <summary>
    ''' Waits for drawers fired through the I/O port route. It collects which of slots 1 to 3 to
    ''' watch from m_collPortIODrawersFired, picks a UPX500 wait or a direct port loop, raises the
    ''' closed or alarm-timeout event, clears the collection and returns whether all closed.
    ''' </summary>
    Private Function WaitForPortIODrawerClosed() As Boolean

        Dim objCashDrawer As cExternalDevicesRec
        Dim eDictDrawer As DictionaryEntry
        Dim bWaitForIOPort(3) As Boolean
        Dim bCloseOk, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed As Boolean
        Dim iClosedVal As Byte
        Dim None As Integer = 0
        Dim bContinue As Boolean = False
        Dim iAlarmCount As Integer = 0
        Dim bOtherTone As Boolean = False
        ' Drawers start closed so those not enlisted never block a port loop.
        bDrawer1Closed = True
        bDrawer2Closed = True
        bDrawer3Closed = True

        Me.TimeoutEventRaised = False

        'Build loop determines which port we wish to use
        System.Threading.Thread.Sleep(250)
        Dim iDrawer As Integer = 0
        For Each eDictDrawer In m_collPortIODrawersFired
            objCashDrawer = DirectCast(eDictDrawer.Value, cExternalDevicesRec)
            ' Ports 1 to 3 map to the same slot. Any other value maps to slot 0, which can be set
            ' below but is never read.
            Select Case objCashDrawer.m_iCDPort
                Case 1
                    iDrawer = 1
                Case 2
                    iDrawer = 2
                Case 3
                    iDrawer = 3
                Case Else
                    iDrawer = 0
            End Select
            ' Only PULLERUPX500 entries enlist a slot and allow the wait to proceed.
            Select Case objCashDrawer.m_eCommsMode
                Case cExternalDevicesRec.eCommsMode.eComm_PULLERUPX500
                    bWaitForIOPort(iDrawer) = True
                    bContinue = True

            End Select
        Next

        If bContinue Then
            'Set of point from Till Model
            Select Case m_eTillModel
                ' On a UPX500 till the result comes solely from WaitForUPX500Drawer, and the
                ' drawer flags stay True.
                Case cECRRec.eTillModels.eUPX500
                    'Up to now we have avoided waiting for the UPX500 to say we have closed the drawer. We'll see if
                    'the software manages without this.
                    bCloseOk = WaitForUPX500Drawer(False)
                Case Else
                    ' Combines the closed bits of the enlisted drawers into one expected byte for
                    ' the port read.
                    iClosedVal = MergeBits(DrawerClosedBits(1), DrawerClosedBits(2), DrawerClosedBits(3), _
                                                      bWaitForIOPort(1), bWaitForIOPort(2), bWaitForIOPort(3))

                    Dim sWinBondDrv As cInitWinBondResult = InitWinBond()
                    ' If the driver fails to start, no loop runs and bCloseOk stays False.
                    If Not sWinBondDrv.m_bError Then
                        ' Driver version eV3 selects the 64-bit physical address loop; any other
                        ' version uses the 32-bit port loop.
                        If UseWinbondDriver = eWinBondVer.eV3 Then
                            WaitFor64BitAddressClosed(iClosedVal, bCloseOk, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed, bWaitForIOPort)
                        Else
                            WaitFor32BitAddressClosed(iClosedVal, bCloseOk, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed, bWaitForIOPort)
                        End If
                    End If

                    ' ExitWinBond runs whether or not initialisation reported an error.
                    ExitWinBond()
            End Select
        End If

        ' bCloseOk is False after no enlisted drawers, a timeout, a cancel or a driver error, and
        ' each of these raises OnCashDrawAlarmTimeOut.
        If bCloseOk Then
            RaiseEvent OnCashDrawClosed(Me, New CashDrawerEventArgs(m_objCurrentClerk, _
                                                                    0, _
                                                                    bDrawer1Closed, _
                                                                    bDrawer2Closed, _
                                                                    bDrawer3Closed))
        Else
            RaiseEvent OnCashDrawAlarmTimeOut(Me, New CashDrawerEventArgs(m_objCurrentClerk, _
                                                                          0, bDrawer1Closed, _
                                                                          bDrawer2Closed, _
                                                                          bDrawer3Closed))
        End If

        ' Clears the fired list so a later wait does not see these drawers again.
        m_collPortIODrawersFired.Clear()

        Return bCloseOk


    End Function

    ''' <summary>
    ''' Polls a status-capable receipt printer over COM or USB until its status byte sets the flag
    ''' ConvertDecimalToFlag writes into bAbandoned. It returns True then, or when no status check
    ''' is possible. The drawer flags are only read here, for the OnTimeout event arguments.
    ''' </summary>
    Private Function WaitForPrinterDrawerClosedProc(ByVal szAppPath As String, _
                                objThisEcr As cECRRec, _
                                objPrinterRec As cPrintersRec, ByRef bDrawer1Closed As Boolean, _
                                  ByRef bDrawer2Closed As Boolean, _
                                  ByRef bDrawer3Closed As Boolean) As Boolean
        Dim bStatus1, bStatus2, bStatus3, bStatus4, bStatus5 As Boolean
        Dim sErrMsg As String = String.Empty
        Dim eComPortStatus As cTCPClient2.eComPortStatus
        Dim szPortName As String
        Dim objSerialPort As cSerialPortEx
        Dim None As Integer = 0
        Dim iAlarmSecs As Integer = DrawerAlarmTime + DrawerAlarmTimeOut
        Dim bEndTime As DateTime = DateTime.Now.AddSeconds(iAlarmSecs)

        Dim V24Out As Byte

        Dim objP As New cPrintDocument
        Dim objPrinterCfg As cPrinterConfig
        Dim bByPass As Boolean = False

        Dim iAlarmCount As Integer = 0
        Dim bOtherTone As Boolean = False
        Dim bAltTone As Boolean = False
        Dim bReturnValue As Boolean = False


        ' A missing printer, a missing config or a model without status support returns True, so
        ' the caller is not held waiting.
        If objPrinterRec Is Nothing Then
            bReturnValue = True
        Else
            'Es90 Check for Drawer Status
            objPrinterCfg = objP.FindConfig(objPrinterRec.m_eModelNo, objPrinterRec)
            ' Three-byte status request written at the start of every poll pass.
            Dim bPrinterStatus() As Byte = {&H10, &H4, &H1}

            If objPrinterCfg Is Nothing Then
                bReturnValue = True
            ElseIf Not (objPrinterCfg.SupportsStatus) Then
                bReturnValue = True
            Else
                Select Case objPrinterRec.m_eCommsType
                    Case cPrinters.eNumCommsType.eComm_Com
                        eComPortStatus = 0
                        sErrMsg = String.Empty
                        szPortName = "COM" & objPrinterRec.m_iCommPort
                        objSerialPort = Nothing
                        ' The port is only created for a printer attached to this ECR. Otherwise
                        ' it stays Nothing, the status stays 0, no poll runs and the result is
                        ' False.
                        If objPrinterRec.m_iAttachedToECR = objThisEcr.EcrNo Then
                            objSerialPort = New cSerialPortEx("cCashDrawer2.WaitForPrinterDrawerClosed", szAppPath)
                            Try
                                ' Invalid baud rates or port names are swallowed here; the failure
                                ' then shows when opening.
                                objSerialPort.BaudRate = objPrinterRec.m_iBaudRate
                            Catch ex As Exception
                            End Try
                            Try
                                objSerialPort.PortName = szPortName
                            Catch ex As Exception
                            End Try
                        End If
                        If Not objSerialPort Is Nothing Then
                            ' Up to 10 open attempts 300 ms apart while the port is busy, about 3
                            ' seconds. An open port or a "does not exist" error stops retrying at
                            ' once.
                            For n As Integer = 1 To 10
                                If objSerialPort.IsOpen Then
                                    eComPortStatus = eComPortStatus.eComPortOpen
                                Else

                                    Try
                                        ' ReadTimeout bounds each status read to 2 seconds; a
                                        ' timeout throws, counts as no reply and ends the poll.
                                        objSerialPort.WriteTimeout = 1000
                                        objSerialPort.ReadTimeout = 2000
                                        objSerialPort.Open()

                                        If objSerialPort.IsOpen Then
                                            eComPortStatus = eComPortStatus.eComPortOpen
                                        End If

                                    Catch ex As Exception
                                        If cUtilities.PortDoesNotExists(ex.Message) Then
                                            eComPortStatus = eComPortStatus.eComPortNotFound
                                        Else
                                            eComPortStatus = eComPortStatus.eComPortBusy
                                        End If

                                    End Try

                                End If

                                Select Case eComPortStatus
                                    Case eComPortStatus.eComPortBusy
                                    Case eComPortStatus.eComPortOpen
                                        Exit For
                                    Case eComPortStatus.eComPortNotFound
                                        Exit For
                                End Select
                                System.Threading.Thread.Sleep(300)
                            Next
                        End If

                        If eComPortStatus = eComPortStatus.eComPortOpen Then

                            Try

                                ' Discarding both buffers keeps stale bytes from being read as the
                                ' reply to the first request.
                                objSerialPort.DiscardOutBuffer()

                                objSerialPort.DiscardInBuffer()

                            Catch ex As Exception

                            End Try


                            Dim bbuff(0) As Byte
                            Dim iNumGot As Integer = 0
                            Dim bContinue As Boolean = True
                            Dim bAbandoned As Boolean = False
                            While bContinue
                                'Go and get Varanti Status
                                Try
                                    objSerialPort.Write(bPrinterStatus, 0, CInt(bPrinterStatus.Length))
                                Catch ex As Exception
                                End Try

                                Try
                                    iNumGot = objSerialPort.Read(bbuff, 0, 1)
                                Catch ex As Exception
                                    iNumGot = -1
                                End Try

                                ' No reply or a read error ends the poll with bByPass still False,
                                ' so the result is False.
                                If iNumGot < 1 Then
                                    Exit While
                                Else
                                    Dim lV24Byte As ULong = CULng(bbuff(0))
                                    Dim bStatusBit_1 As Boolean = False
                                    Dim bStatusBit_2 As Boolean = False
                                    Dim bStatusBit_3 As Boolean = False
                                    Dim bStatusBit_4 As Boolean = False
                                    Dim bStatusBit_5 As Boolean = False
                                    Dim bStatusBit_6 As Boolean = False
                                    Dim bStatusBit_7 As Boolean = False
                                    Dim bStatusBit_8 As Boolean = False
                                    Dim bStatusBit_9 As Boolean = False
                                    Dim bStatusBit_10 As Boolean = False
                                    'Varanti Open = 1
                                    cRecordset.ConvertDecimalToFlag(lV24Byte, bStatus1, bStatus2, bAbandoned, bStatus3, bStatus4, bStatus5, _
                                    bStatusBit_1, bStatusBit_2, bStatusBit_3, bStatusBit_4, bStatusBit_5, bStatusBit_6, bStatusBit_7, bStatusBit_8, bStatusBit_9, bStatusBit_10)

                                    ' The third flag decoded from the reply, captured as
                                    ' bAbandoned, is the only way to a True result.
                                    If bAbandoned Then
                                        bByPass = True
                                        Exit While
                                    End If
                                End If

                                ' Counter wrap, deadline and OnTimeout handling match the port
                                ' loops; a hard timeout forces a False result.
                                If iAlarmCount = Integer.MaxValue Then iAlarmCount = 0
                                iAlarmCount += 1

                                If Not IgnoreTimeout Then
                                    'Current code 
                                    If DrawerAlarmTimeOut > 0 Then
                                        Dim tDateTimeNow As DateTime = DateTime.Now
                                        If tDateTimeNow > bEndTime Then
                                            bByPass = False
                                            bContinue = False
                                            Exit While
                                        End If
                                    End If
                                Else               'If we do not wish to time out just keep ringing bell and return false. 
                                    If Not Me.TimeoutEventRaised Then
                                        'And tell the application so it can deal with it
                                        Dim tDateTimeNow As DateTime = DateTime.Now
                                        If tDateTimeNow > bEndTime AndAlso Me.DrawerAlarmTimeOut > 0 Then
                                            RaiseEvent OnTimeout(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, _
                                                                                             bDrawer1Closed, bDrawer2Closed, _
                                                                                             bDrawer3Closed))
                                            Me.TimeoutEventRaised = True
                                        End If
                                    End If
                                End If
                                ' bOtherTone fills CheckAlarm's event-raised slot and bAltTone
                                ' fills its tone-toggle slot.
                                Me.CheckAlarm(iAlarmCount, bOtherTone, bAltTone)
                                If m_bCancelWait Then
                                    Exit While
                                End If

                            End While


                        End If
                        ' The port is closed and disposed whether or not it opened, with errors
                        ' ignored.
                        If Not (objSerialPort Is Nothing) Then
                            Try
                                objSerialPort.Close()
                            Catch ex As Exception
                            End Try
                            Try
                                objSerialPort.Dispose()
                            Catch ex As Exception
                            End Try
                            objSerialPort = Nothing

                        End If
                    Case cPrinters.eNumCommsType.eComm_USB
                        Dim eComPort As cTCPClient2.eComPortStatus
                        eComPort = 0
                        sErrMsg = String.Empty
                        Dim iPrinterPort As Integer = objPrinterRec.USBPortNo
                        Dim objUSB As cUSB = Nothing
                        ' As with COM, a USB handle is only created when the printer belongs to
                        ' this ECR.
                        If objPrinterRec.m_iAttachedToECR = objThisEcr.EcrNo Then
                            objUSB = New cUSB(m_szAppPath)
                        End If

                        Dim objm As New cUSBPortMappings
                        ' The mapped device string for the printer's port number filters the
                        ' device list to printers on that port.
                        Dim szDeviceString As String = objm.GetDeviceString(iPrinterPort)
                        If Not objUSB Is Nothing Then
                            Dim objCol As Collection = objUSB.GetDevicesList(szDeviceString, 0, cUSB.cDeviceInfo.eNumDeviceType.ePrinter)

                            ' Each of up to 10 rounds tries every listed device until OpenUSBPort
                            ' succeeds, pausing 300 ms between failed rounds. An empty list just
                            ' uses up the rounds.
                            For n As Integer = 1 To 10

                                If objUSB.IsOpen Then
                                    eComPort = eComPortStatus.eComPortOpen
                                Else

                                    For Each objI As cUSB.cDeviceInfo In objCol
                                        If OpenUSBPort(objUSB, objI, cECRRec.eComPortNum.eUSB_Printer) Then
                                            Exit For
                                        End If
                                    Next

                                    If objUSB.IsOpen Then
                                        eComPort = eComPortStatus.eComPortOpen
                                    End If

                                End If

                                If eComPort = cTCPClient2.eComPortStatus.eComPortOpen Then
                                    Exit For
                                End If
                                System.Threading.Thread.Sleep(300)
                            Next
                        End If

                        ' The USB poll mirrors the COM poll: write the request, read one byte,
                        ' stop on no reply, on the flag, on timeout or on cancel.
                        If eComPort = eComPortStatus.eComPortOpen Then


                            Dim bbuff(0) As Byte
                            Dim iNumGot As Integer = 0
                            Dim bContinue As Boolean = True
                            Dim bAbandoned As Boolean = False
                            While bContinue
                                'Go and get Varanti Status
                                Try
                                    objUSB.Write(bPrinterStatus, 0, CInt(bPrinterStatus.Length))
                                Catch ex As Exception
                                End Try

                                Try
                                    iNumGot = objUSB.Read(bbuff, 0, 1)
                                Catch ex As Exception
                                    iNumGot = -1
                                End Try

                                If iNumGot < 1 Then
                                    Exit While
                                Else
                                    Dim lV24Byte As ULong = CULng(bbuff(0))
                                    Dim bStatusBit_1 As Boolean = False
                                    Dim bStatusBit_2 As Boolean = False
                                    Dim bStatusBit_3 As Boolean = False
                                    Dim bStatusBit_4 As Boolean = False
                                    Dim bStatusBit_5 As Boolean = False
                                    Dim bStatusBit_6 As Boolean = False
                                    Dim bStatusBit_7 As Boolean = False
                                    Dim bStatusBit_8 As Boolean = False
                                    Dim bStatusBit_9 As Boolean = False
                                    Dim bStatusBit_10 As Boolean = False
                                    'Varanti Open = 1
                                    cRecordset.ConvertDecimalToFlag(lV24Byte, bStatus1, bStatus2, bAbandoned, bStatus3, bStatus4, bStatus5, _
                                    bStatusBit_1, bStatusBit_2, bStatusBit_3, bStatusBit_4, bStatusBit_5, bStatusBit_6, bStatusBit_7, bStatusBit_8, bStatusBit_9, bStatusBit_10)

                                    If bAbandoned Then
                                        bByPass = True
                                        Exit While
                                    End If
                                End If

                                If iAlarmCount = Integer.MaxValue Then iAlarmCount = 0
                                iAlarmCount += 1

                                If Not IgnoreTimeout Then
                                    'Current code 
                                    If DrawerAlarmTimeOut > 0 Then
                                        Dim tDateTimeNow As DateTime = DateTime.Now
                                        If tDateTimeNow > bEndTime Then
                                            bByPass = False
                                            bContinue = False
                                            Exit While
                                        End If
                                    End If
                                Else               'If we do not wish to time out just keep ringing bell and return false. 
                                    If Not Me.TimeoutEventRaised Then
                                        'And tell the application so it can deal with it
                                        Dim tDateTimeNow As DateTime = DateTime.Now
                                        If tDateTimeNow > bEndTime AndAlso Me.DrawerAlarmTimeOut > 0 Then
                                            RaiseEvent OnTimeout(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, _
                                                                                             bDrawer1Closed, bDrawer2Closed, _
                                                                                             bDrawer3Closed))
                                            Me.TimeoutEventRaised = True
                                        End If
                                    End If
                                End If
                                Me.CheckAlarm(iAlarmCount, bOtherTone, bAltTone)
                                If m_bCancelWait Then
                                    Exit While
                                End If

                            End While


                        End If

                        ' Releases the USB handle when one was created.
                        If Not objUSB Is Nothing Then objUSB.ClosePort() : objUSB = Nothing
                End Select
                ' For a comms type other than COM or USB, bByPass is never set and the result is
                ' False.
                bReturnValue = bByPass
            End If
        End If
        Return bReturnValue

    End Function

    ''' <summary>
    ''' Paces a polling loop and sounds the drawer alarm. Once the pass count exceeds
    ''' DrawerAlarmTime, it raises OnCashDrawAlarm once and then beeps on every pass with
    ''' alternating tones; before that it sleeps 800 ms per pass.
    ''' </summary>
    Private Sub CheckAlarm(ByRef iCount As Integer, ByRef bEventRaised As Boolean, _
                           ByRef bOthertone As Boolean)
        Dim bCheckAlarm As Boolean = False

        ' The threshold counts passes, not seconds. With DrawerAlarmTime 30, passes 1 to 30 sleep
        ' about 24 s in total and pass 31 starts the alarm. A value of 0 disables the alarm,
        ' leaving only the sleep.
        If DrawerAlarmTime > 0 AndAlso iCount > DrawerAlarmTime Then

            bCheckAlarm = True
        End If

        'Check no Drawers Open for too long
        If bCheckAlarm Then
            ' bEventRaised persists in the caller, so OnCashDrawAlarm fires once per wait.
            If Not bEventRaised Then
                RaiseEvent OnCashDrawAlarm(Me, New CashDrawerEventArgs(m_objCurrentClerk, 0, False, False, False))
                bEventRaised = True
            End If
            If bOthertone Then
                CustomControl.Sounds.DoBeep(800, 800, False)
            Else
                CustomControl.Sounds.DoBeep(700, 800, False)
            End If

            ' Flipping the caller's flag makes successive beeps alternate between the two DoBeep
            ' settings.
            bOthertone = Not bOthertone

        Else
            'If time in delay counter
            System.Threading.Thread.Sleep(800)
        End If

        ' Resets the count at Integer.MaxValue as a second guard against overflow in the caller's
        ' increment.
        If iCount > 2147483646 Then iCount = 0

    End Sub

    ''' <summary>
    ''' Packs a Windows device I/O control code as device type shifted left 16, access shifted 14,
    ''' function shifted 2, then method. For example, device &amp;H22, function &amp;H800, method 0
    ''' and access 0 give &amp;H222000.
    ''' </summary>
    Private Function CTL_CODE(ByVal lngDevFileSys As Long, _
                              ByVal lngFunction As Long, ByVal lngMethod As Long, _
                              ByVal lngAccess As Long) As Integer

        Dim lngTemp As Long

        lngTemp = CLng(lngDevFileSys * 2 ^ 16)
        lngTemp = lngTemp Or CLng(lngAccess * 2 ^ 14)
        lngTemp = lngTemp Or CLng(lngFunction * 2 ^ 2)
        lngTemp = lngTemp Or lngMethod

        ' CInt throws OverflowException when the packed value exceeds Integer.MaxValue, which
        ' happens once the device-type field is &H8000 or more.
        CTL_CODE = CInt(lngTemp)

    End Function

    ''' <summary>
    ''' Pulses a drawer through I/O-space location &amp;HA05 when diodll.dll is present. It reads
    ''' the byte there, writes it back twice 200 ms apart and reports success if no call failed.
    ''' objDevRec is not read.
    ''' </summary>
    Public Function OpenDIODrawer(objDevRec As cExternalDevicesRec) As cOpenDrawerResult

        Dim objRet As New cOpenDrawerResult

        Dim sDIODll As String = m_szAppPath & "diodll.dll"
        ' The DLL path is the application path with the file name appended directly.
        If cUtilities.FileExists(sDIODll) Then
            Dim iAddress As Long = 0
            Try
                ' iAddress actually holds the byte read from &HA05, with -1 marking a failed call;
                ' on failure the exception text becomes the error description.
                iAddress = NativeMethods.Win64.GetIoSpaceByte(&HA05)
            Catch ex As Exception
                objRet.ErrorDescription = ex.Message
                iAddress = -1
            End Try
            If iAddress > -1 Then
                Try
                    ' The value written back is the value that was read.
                    NativeMethods.Win64.SetIoSpaceByte(&HA05, CInt(iAddress))
                Catch ex As Exception
                    iAddress = -1
                End Try
                'Wait for 200ms
                System.Threading.Thread.Sleep(200)
                Try
                    NativeMethods.Win64.SetIoSpaceByte(&HA05, CInt(iAddress))
                Catch ex As Exception
                    iAddress = -1
                End Try
                ' Opened means every native call succeeded; it does not confirm the drawer moved.
                objRet.DrawerOpened = (iAddress > -1)
            End If

        Else
            objRet.DrawerOpened = False
            objRet.ErrorDescription = "File Not Found: " & sDIODll
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Opens a drawer on the USB port mapped for the device. It lists devices on that port and
    ''' hands them to DoUSBDrawerProc, which fills the result and the connection count. A zero count
    ''' produces an error description.
    ''' </summary>
    Public Function OpenUSBPortDrawer(objDevRec As cExternalDevicesRec) As cOpenDrawerResult

        Dim objRet As New cOpenDrawerResult
        ' A missing mapping or an empty port string both give "No USB Port Mapped".
        Dim objUSBPort As cUSBPortMappingsRec = cUSBPortMappings.GetPort(CLng(objDevRec.m_iUSBPort))
        If Not (objUSBPort Is Nothing) Then
            If objUSBPort.USBPort.Length > 0 Then
                Dim iWaitForSeconds As Integer = 0
                Dim objDevices As Collection
                Dim iConnCount As Integer = 0

                Dim objUSB As New cUSB(m_szAppPath)

                ' iConnCount is always 0 at this point, so the list is always fetched.
                If iConnCount = 0 Then
                    objRet.DrawerOpened = False
                    objRet.ErrorDescription = String.Empty
                    objDevices = objUSB.GetDevicesList(objUSBPort.USBPort, 0, 0)

                    ' An empty device list skips DoUSBDrawerProc, leaving the count at 0 and
                    ' DrawerOpened False.
                    If objDevices.Count > 0 Then

                        DoUSBDrawerProc(objDevices, objDevRec, objRet, iConnCount, objUSB)

                    End If
                End If

                ' This message replaces any error description DoUSBDrawerProc set whenever no
                ' connection was counted.
                If iConnCount = 0 Then
                    objRet.ErrorDescription = "Failed To Open Any USB Connections"
                End If

            Else
                objRet.ErrorDescription = "No USB Port Mapped"
            End If
        Else
            objRet.ErrorDescription = "No USB Port Mapped"
        End If

        Return objRet
    End Function
#End Region


#End Region

End Class
