' Sends a stored logo image to a printer over the link named in the printer record (parallel, USB,
' TCP/IP socket, serial, OPOS or a Windows printer) and can print it once straight after. Each
' branch reads the logo bytes and gets a port in one of three ways: it uses the caller's port,
' opens a new local one, or relays through the terminal the printer is attached to. It then sends
' a clear-buffer block followed by the image block, and after that any print-and-cut commands.
' Ports opened here are closed here, and ports passed in are left open. Both the recorded outcome
' and the return value come from one shared bError flag, but the remote-terminal failures return
' False before that outcome is recorded.
Option Explicit On
Imports System.IO.Ports
Imports EposComms
Imports EposComms.cTCPClient2
Imports EposDatabase
Imports EposDatabase.cECRRec
Imports EposDatabase.cPrinters
Imports EposDatabase.cIRCFile
Imports System.Drawing.Imaging
Imports System.Drawing.Imaging.ImageFormat
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports zxing

Partial Public Class cPrintDocument

#Region "Printer Logo Sending"

    ''' <summary>
    ''' Returns True unless some step set bError. That includes the case where the config does not
    ''' support a graphic logo or the record turns logo sending off, because then no branch runs.
    ''' Only the port argument that matches the link type is looked at, and a non-Nothing one is
    ''' treated as already open. objSerialPort and objUSBPort are ByRef, so when the method creates
    ''' a local instance the caller's variable ends up holding that instance after it has been
    ''' closed. bPrintOnSend adds commands that print the logo centred and then cut.
    ''' </summary>
    Public Function SendLogoToPrinter(ByVal szAppPath As String, _
                                      ByVal objThisEcr As EposDatabase.cECRRec, _
                                      ByVal objPrinterRec As EposDatabase.cPrintersRec, _
                                      ByRef objSerialPort As System.IO.Ports.SerialPort, _
                                      ByVal lblStatus As System.Windows.Forms.Label, _
                                      ByRef ProgressBar1 As ProgressBar, _
                                      ByRef objUSBPort As EposDatabase.cUSB, _
                                      ByVal objLPTPort As EposDatabase.cLPT, _
                                      ByVal objOPOSPort As EposDatabase.cOpos, _
                                      ByVal objWindowsPort As EposDatabase.cWindowsPrinting, _
                                      ByRef objSocket As System.Net.Sockets.Socket, _
                                      ByVal bPrintOnSend As Boolean) _
                                      As Boolean

        Dim szError As String = String.Empty
        Dim PrinterModelId As EposDatabase.cPrinters.eNumPrinterModels
        Dim iAttachedToEcr As Integer
        Dim iAttachedToPort As Integer
        Dim PrinterCommsType As EposDatabase.cPrinters.eNumCommsType
        ' Set by any failed open, failed send or unsupported link type. At the end it is both
        ' stored with SetLogoSentToPrinter and inverted to give the return value.
        Dim bError As Boolean = False
        ' True only when this method created or opened the port itself. It decides whether the
        ' branch closes the port before leaving, so a port owned by the caller is never closed
        ' here.
        Dim bLocalPort As Boolean = False
        Dim iUsbPort As Integer = 0
        ' Starts at 0 and is passed to every PrintLogoArray call in every branch.
        Dim iNothingCount As Integer = 0

        ' The model, the attached terminal number, the port number, the link type and the USB port
        ' number are copied once for the branches below. Several branches still read other fields
        ' straight from objPrinterRec.
        PrinterModelId = objPrinterRec.m_eModelNo
        iAttachedToEcr = objPrinterRec.m_iAttachedToECR
        iAttachedToPort = objPrinterRec.m_iCommPort
        PrinterCommsType = objPrinterRec.m_eCommsType
        iUsbPort = objPrinterRec.USBPortNo

        If (objPrinterRec Is Nothing) Then
            Return False
        End If

        ' The heading goes through cUsrTxt.Txt, while most of the later status strings are passed
        ' to SetLabelText as literals.
        SetLabelText(lblStatus, EposDatabase.cUsrTxt.Txt("Sending Logo To") & ": " & objPrinterRec.FormattedDescriptionWithNumber)

        ' FindConfig chooses model-specific settings from the model id and the record. All the
        ' open and send helpers below get these settings: SendBufferSize, PrinterDelay,
        ' SendWholePacket and SupportsGraphicLogo.
        Dim PrinterConfig As cPrinterConfig = FindConfig(PrinterModelId, objPrinterRec)

        ' Both conditions must hold before any port is touched. Otherwise control goes straight to
        ' SetLogoSentToPrinter with bError still False, so the printer is recorded as done and
        ' True is returned.
        If PrinterConfig.SupportsGraphicLogo AndAlso Not objPrinterRec.m_bDontSendGraphicLogo Then
            ' Each Case declares its own client, port status and logo data. The only things shared
            ' across branches are bError, bLocalPort, LastError and the status label.
            Select Case PrinterCommsType
                Case EposDatabase.cPrinters.eNumCommsType.eCommsTypeLPT
                    ' Built from the record's port number, so m_iCommPort 1 gives "LPT1:". It is
                    ' only used for the remote open and its status text; a local cLPT port is
                    ' opened from the printer record instead.
                    Dim szPort As String = "LPT" & iAttachedToPort & ":"
                    Dim objSendTCPClient As cTCPClient2 = Nothing
                    Dim objEcrRec As cECRRec = Nothing
                    Dim ePortStatus As eComPortStatus
                    SetLabelText(lblStatus, "Reading Logo Data")
                    ' The logo is read before any port is opened, so an empty image never costs a
                    ' connection. m_iCols and m_iRows describe the image held in m_arrBytes and
                    ' are passed together to SendLogoImageArray.
                    Dim oLogoData As cGetLogoDataResult = GetLogoData(szAppPath, lblStatus, objPrinterRec)
                    Dim bLogoDataSent As Boolean = False
                    ' Either Nothing or a zero-length array counts as "no logo", and that leads to
                    ' the "No Logo Data To Send" message without setting bError.
                    If oLogoData.m_arrBytes IsNot Nothing AndAlso oLogoData.m_arrBytes.Length > 0 Then bLogoDataSent = True

                    If bLogoDataSent Then
                        SetLabelText(lblStatus, "Read Logo Data")
                        ' A parallel port supplied by the caller skips the whole open stage and is
                        ' assumed to be open already. Without one, the port is either created
                        ' locally when the printer belongs to this terminal, or reached through
                        ' the owning terminal over cTCPClient2.
                        If objLPTPort Is Nothing Then
                            If iAttachedToEcr > 0 Then
                                ' Only a positive terminal number is looked up. With
                                ' iAttachedToEcr 0 and this terminal numbered 5, no local port is
                                ' made and objEcrRec stays Nothing, so the branch ends in "Remote
                                ' Terminal 0 Not In Network" and returns False.
                                objEcrRec = FindTerminal(iAttachedToEcr, mainModule.gblOptions.cThisECR)
                            End If
                            ' A local cLPT is created only when the printer's terminal number
                            ' equals this terminal's EcrNo. bLocalPort then makes sure it is
                            ' closed at the end of the branch.
                            If (objLPTPort Is Nothing And iAttachedToEcr = objThisEcr.EcrNo) Then
                                objLPTPort = New EposDatabase.cLPT
                                bLocalPort = True
                            End If
                            If (objLPTPort Is Nothing) Then
                                If Not objEcrRec Is Nothing Then
                                    ' The relay client is built from this terminal's record, then
                                    ' connected to the printer's terminal, which opens the named
                                    ' parallel port on that terminal's side.
                                    objSendTCPClient = New EposComms.cTCPClient2(szAppPath, objThisEcr)
                                    If objSendTCPClient.Connect(objEcrRec, 16000) Then
                                        SetLabelText(lblStatus, "Connecting To: " & szPort)

                                        With PrinterConfig
                                            ' The remote open is given the config's buffer size,
                                            ' delay and whole-packet flag, the record's handshake
                                            ' method, and a fixed retry value of 3. Its error text
                                            ' goes into LastError so the failure message further
                                            ' down can show it.
                                            Dim oResult As cOpenPortResult = objSendTCPClient.OpenLPTPort(szPort, .SendBufferSize, 3, objPrinterRec.m_eHandShakeMethod, .PrinterDelay, False, .SendWholePacket)
                                            LastError = oResult.m_szError
                                            ePortStatus = oResult.m_eResult
                                        End With
                                    Else
                                        If (lblStatus IsNot Nothing) Then
                                            SetLabelText(lblStatus, "Cannot Connect To Terminal: " & iAttachedToEcr)
                                            Threading.Thread.Sleep(2000)
                                        End If
                                        ' On a failed connect the method returns at once. Because
                                        ' of that, SetLogoSentToPrinter is not called and the
                                        ' printer's logo-sent flag is left unchanged.
                                        objSendTCPClient.Disconnect()
                                        Return False
                                    End If
                                Else
                                    If (lblStatus IsNot Nothing) Then
                                        SetLabelText(lblStatus, "Remote Terminal " & iAttachedToEcr & " Not In Network")
                                        Threading.Thread.Sleep(2000)
                                    End If
                                    ePortStatus = eComPortStatus.ePortFailedToOpen
                                    ' As with the failed connect, this exit skips
                                    ' SetLogoSentToPrinter.
                                    Return False
                                End If
                            Else
                                Dim objprogressbar As Label = Nothing
                                ' A Nothing label keeps the port opening from showing its progress.
                                Dim oResult As cOpenPortResult = OpenLPTPort(objprogressbar, objLPTPort, objPrinterRec, ComRetrys, PrinterConfig.SendBufferSize, objPrinterRec.GetPrinterStatus)
                                ' LastError is set even when the open succeeds. The failure branch
                                ' only shows it when it is not empty.
                                LastError = oResult.m_szError
                                ePortStatus = oResult.m_eResult
                            End If
                        Else
                            ' A caller-supplied port is reported as opened without checking it.
                            ' bLocalPort stays False, so the port is not closed below.
                            ePortStatus = eComPortStatus.ePortOpened
                        End If

                        ' Any result other than ePortOpened goes to the error branch, which shows
                        ' LastError and sets bError. In that case no bytes are sent.
                        If ePortStatus = eComPortStatus.ePortOpened Then
                            If (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, "Connected To Printer")
                                Threading.Thread.Sleep(1000)
                            End If

                            ' AddToArray is given the Nothing array and adds each command block to
                            ' it. The order is fixed: clear the print buffer first, then the logo
                            ' image.
                            Dim arrSendtoPrinterData() As Byte = Nothing

                            If (oLogoData.m_arrBytes IsNot Nothing AndAlso oLogoData.m_arrBytes.Length > 0) Then
                                AddToArray(ClearPrintBufferArray(objPrinterRec), arrSendtoPrinterData)

                                AddToArray(SendLogoImageArray(oLogoData.m_iCols, oLogoData.m_iRows, PrinterConfig, oLogoData.m_arrBytes), arrSendtoPrinterData)

                                SetLabelText(lblStatus, "Sending Logo Data")

                                ' objLPTPort is Nothing only on the relay path. There, every
                                ' block, including the optional print and cut commands, goes to
                                ' the remote terminal as one buffer. The local path sends the same
                                ' blocks in separate stages.
                                If objLPTPort Is Nothing Then
                                    If (bPrintOnSend) Then

                                        AddToArray(StartPrintArray(objPrinterRec), arrSendtoPrinterData)

                                        AddToArray(PrintLogoArray(objPrinterRec, PrinterConfig, cPrintDocLine.enumJustify.eCentre, iNothingCount), arrSendtoPrinterData)

                                        AddToArray(FeedAndTotalCut(objPrinterRec, PrinterConfig), arrSendtoPrinterData)

                                        AddToArray(EndPrintArray(objPrinterRec), arrSendtoPrinterData)
                                    End If
                                    ' On this path nothing changes bError, so the result depends
                                    ' only on whether the remote port opened.
                                    objSendTCPClient.SendAndReply(arrSendtoPrinterData, 0)
                                Else

                                    ' Sent before the logo buffer on the local path only. When
                                    ' EraseLogoArray returns Nothing, no erase step is sent.
                                    Dim arrClearData() As Byte = EraseLogoArray(objPrinterRec, PrinterConfig)
                                    If (arrClearData IsNot Nothing) Then
                                        SendLPTData(objLPTPort, PrinterConfig, arrClearData, objPrinterRec, lblStatus, ProgressBar1, False)
                                    End If

                                    ' SendLPTData's return value is compared with the buffer
                                    ' length. Any shortfall, for example 900 bytes written out of
                                    ' 1,200, marks the whole send as failed, and the print
                                    ' commands are then skipped.
                                    If SendLPTData(objLPTPort, PrinterConfig, arrSendtoPrinterData, objPrinterRec, lblStatus, ProgressBar1, True) <> arrSendtoPrinterData.Length Then
                                        LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                                        bError = True
                                        If (lblStatus IsNot Nothing) Then
                                            SetLabelText(lblStatus, "Error: " & LastError)
                                            Threading.Thread.Sleep(3000)
                                        End If
                                    Else

                                        If (lblStatus IsNot Nothing) Then SetLabelText(lblStatus, "Printing Logo")

                                        ' Sent only after the full logo buffer has been written.
                                        ' When WaitForCompleteArray returns Nothing, the branch
                                        ' goes straight to the fixed 800 ms pause.
                                        Dim arrWaitData() As Byte = WaitForCompleteArray(objPrinterRec, PrinterConfig)
                                        If (arrWaitData IsNot Nothing) Then
                                            SendLPTData(objLPTPort, PrinterConfig, arrWaitData, objPrinterRec, lblStatus, ProgressBar1, False)
                                        End If

                                        System.Threading.Thread.Sleep(800)

                                        ' The buffer is cleared so the print commands go out as
                                        ' their own send and are not resent with the logo bytes
                                        ' already delivered.
                                        arrSendtoPrinterData = Nothing
                                        If (bPrintOnSend) Then
                                            AddToArray(StartPrintArray(objPrinterRec), arrSendtoPrinterData)

                                            AddToArray(PrintLogoArray(objPrinterRec, PrinterConfig, cPrintDocLine.enumJustify.eCentre, iNothingCount), arrSendtoPrinterData)

                                            AddToArray(FeedAndTotalCut(objPrinterRec, PrinterConfig), arrSendtoPrinterData)

                                            AddToArray(EndPrintArray(objPrinterRec), arrSendtoPrinterData)

                                            ' The return count of this send is not compared, so a
                                            ' short write here does not set bError.
                                            SendLPTData(objLPTPort, PrinterConfig, arrSendtoPrinterData, objPrinterRec, lblStatus, ProgressBar1, False)
                                        End If
                                    End If


                                End If
                                If (lblStatus IsNot Nothing) Then
                                    SetLabelText(lblStatus, "Logo Data Sent")
                                    Threading.Thread.Sleep(1000)
                                End If
                            End If
                        Else
                            If LastError.Length > 0 AndAlso (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, LastError)
                                Threading.Thread.Sleep(3000)
                            End If
                            bError = True
                        End If
                        ' The remote port is closed before the relay connection is dropped. This
                        ' runs after both success and failure, but not after the early Returns
                        ' above.
                        If (objSendTCPClient IsNot Nothing) Then
                            objSendTCPClient.CloseLPTPort()
                            objSendTCPClient.Disconnect()
                        End If

                        ' Only a port this branch created is closed. A caller's port stays open
                        ' for further use.
                        If bLocalPort Then
                            ClosePort(objLPTPort)
                        End If
                    Else
                        If (lblStatus IsNot Nothing) Then
                            SetLabelText(lblStatus, "No Logo Data To Send")
                            Threading.Thread.Sleep(1000)
                        End If
                    End If

                ' Follows the same routing and send order as the parallel branch. The differences
                ' are that the USB port is identified by USBPortNo, data goes through SendUSBData
                ' with log type eLogTypeNone, and the relay closes with CloseUSBPort.
                Case EposDatabase.cPrinters.eNumCommsType.eCommsTypeUSB

                    Dim objSendTCPClient As cTCPClient2 = Nothing
                    Dim objEcrRec As cECRRec = Nothing
                    Dim ePortStatus As eComPortStatus

                    SetLabelText(lblStatus, "Reading Logo Data")
                    Dim oLogoData As cGetLogoDataResult = GetLogoData(szAppPath, lblStatus, objPrinterRec)
                    Dim bLogoDataSent As Boolean = False
                    If oLogoData.m_arrBytes IsNot Nothing AndAlso oLogoData.m_arrBytes.Length > 0 Then bLogoDataSent = True

                    If bLogoDataSent Then
                        SetLabelText(lblStatus, "Read Logo Data")
                        If objUSBPort Is Nothing Then
                            If iAttachedToEcr > 0 Then
                                objEcrRec = FindTerminal(iAttachedToEcr, mainModule.gblOptions.cThisECR)
                            End If
                            ' The local cUSB is built from mainModule.gblOptions.szAppPath, not
                            ' from the szAppPath argument. Because objUSBPort is ByRef, the caller
                            ' receives this instance.
                            If (objUSBPort Is Nothing And iAttachedToEcr = objThisEcr.EcrNo) Then
                                objUSBPort = New EposDatabase.cUSB(mainModule.gblOptions.szAppPath)
                                bLocalPort = True
                            End If
                            If (objUSBPort Is Nothing) Then
                                If Not objEcrRec Is Nothing Then
                                    objSendTCPClient = New EposComms.cTCPClient2(szAppPath, objThisEcr)
                                    If objSendTCPClient.Connect(objEcrRec, 16000) Then
                                        SetLabelText(lblStatus, "Connecting To USB Port: " & iUsbPort)
                                        With PrinterConfig
                                            ' Same remote-open settings as the parallel branch,
                                            ' including the retry value of 3, but the port is
                                            ' addressed by USB port number rather than by name.
                                            Dim oResult As cOpenPortResult = objSendTCPClient.OpenUSBPort(iUsbPort, .SendBufferSize, 3, objPrinterRec.m_eHandShakeMethod, .PrinterDelay, False, .SendWholePacket)
                                            LastError = oResult.m_szError
                                            ePortStatus = oResult.m_eResult

                                        End With
                                    Else
                                        If (lblStatus IsNot Nothing) Then
                                            SetLabelText(lblStatus, "Cannot Connect To Terminal: " & iAttachedToEcr)
                                            Threading.Thread.Sleep(2000)
                                        End If
                                        objSendTCPClient.Disconnect()
                                        Return False
                                    End If

                                Else
                                    If (lblStatus IsNot Nothing) Then
                                        SetLabelText(lblStatus, "Remote Terminal " & iAttachedToEcr & " Not In Network")
                                        Threading.Thread.Sleep(2000)
                                    End If
                                    ePortStatus = eComPortStatus.ePortFailedToOpen
                                    Return False
                                End If

                            Else
                                Dim objprogressbar As Label = Nothing
                                ' The status argument is a Nothing label here, just as in the
                                ' parallel branch, so the local open reports through the returned
                                ' result and not on screen.
                                Dim oResult As cOpenPortResult = OpenUSBPort(objprogressbar, PrinterConfig, objUSBPort, objPrinterRec, ComRetrys, PrinterConfig.SendBufferSize, False)
                                ePortStatus = oResult.m_eResult
                                LastError = oResult.m_szError

                            End If
                        Else
                            ePortStatus = eComPortStatus.ePortOpened
                        End If

                        If ePortStatus = eComPortStatus.ePortOpened Then
                            If (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, "Connected To Printer")
                                Threading.Thread.Sleep(1000)
                            End If

                            Dim arrSendtoPrinterData() As Byte = Nothing

                            If (oLogoData.m_arrBytes IsNot Nothing AndAlso oLogoData.m_arrBytes.Length > 0) Then
                                AddToArray(ClearPrintBufferArray(objPrinterRec), arrSendtoPrinterData)

                                AddToArray(SendLogoImageArray(oLogoData.m_iCols, oLogoData.m_iRows, PrinterConfig, oLogoData.m_arrBytes), arrSendtoPrinterData)

                                SetLabelText(lblStatus, "Sending Logo Data")

                                ' Nothing here means the relay path, so any print commands are
                                ' added to the same buffer and sent with one SendAndReply.
                                If objUSBPort Is Nothing Then
                                    If (bPrintOnSend) Then
                                        AddToArray(StartPrintArray(objPrinterRec), arrSendtoPrinterData)

                                        AddToArray(PrintLogoArray(objPrinterRec, PrinterConfig, cPrintDocLine.enumJustify.eCentre, iNothingCount), arrSendtoPrinterData)

                                        AddToArray(FeedAndTotalCut(objPrinterRec, PrinterConfig), arrSendtoPrinterData)

                                        AddToArray(EndPrintArray(objPrinterRec), arrSendtoPrinterData)

                                    End If
                                    objSendTCPClient.SendAndReply(arrSendtoPrinterData, 0)
                                Else

                                    Dim arrClearData() As Byte = EraseLogoArray(objPrinterRec, PrinterConfig)
                                    If (arrClearData IsNot Nothing) Then
                                        SendUSBData(objUSBPort, PrinterConfig, arrClearData, objPrinterRec, lblStatus, ProgressBar1, False, EposDatabase.cLog.eLogType.eLogTypeNone)
                                    End If

                                    ' Only the logo-payload send passes True. The erase, wait and
                                    ' print sends pass False, and their byte counts are not
                                    ' compared.
                                    If SendUSBData(objUSBPort, PrinterConfig, arrSendtoPrinterData, objPrinterRec, lblStatus, ProgressBar1, True, EposDatabase.cLog.eLogType.eLogTypeNone) <> arrSendtoPrinterData.Length Then
                                        LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                                        bError = True
                                        If (lblStatus IsNot Nothing) Then
                                            SetLabelText(lblStatus, "Error: " & LastError)
                                            Threading.Thread.Sleep(3000)
                                        End If
                                    Else

                                        If (lblStatus IsNot Nothing) Then SetLabelText(lblStatus, "Printing Logo")

                                        Dim arrWaitData() As Byte = WaitForCompleteArray(objPrinterRec, PrinterConfig)
                                        If (arrWaitData IsNot Nothing) Then
                                            SendUSBData(objUSBPort, PrinterConfig, arrWaitData, objPrinterRec, lblStatus, ProgressBar1, False, EposDatabase.cLog.eLogType.eLogTypeNone)
                                        End If

                                        System.Threading.Thread.Sleep(800)

                                        ' The buffer is reset so the optional print commands are
                                        ' sent separately from the logo bytes.
                                        arrSendtoPrinterData = Nothing
                                        If (bPrintOnSend) Then
                                            AddToArray(StartPrintArray(objPrinterRec), arrSendtoPrinterData)

                                            AddToArray(PrintLogoArray(objPrinterRec, PrinterConfig, cPrintDocLine.enumJustify.eCentre, iNothingCount), arrSendtoPrinterData)

                                            AddToArray(FeedAndTotalCut(objPrinterRec, PrinterConfig), arrSendtoPrinterData)

                                            AddToArray(EndPrintArray(objPrinterRec), arrSendtoPrinterData)

                                            SendUSBData(objUSBPort, PrinterConfig, arrSendtoPrinterData, objPrinterRec, lblStatus, ProgressBar1, False, EposDatabase.cLog.eLogType.eLogTypeNone)
                                        End If
                                    End If
                                End If
                                If (lblStatus IsNot Nothing) Then
                                    SetLabelText(lblStatus, "Logo Data Sent")
                                    Threading.Thread.Sleep(1000)
                                End If
                            End If
                        Else
                            If LastError.Length > 0 AndAlso (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, LastError)
                                Threading.Thread.Sleep(3000)
                            End If
                            bError = True
                        End If


                        ' Relay cleanup closes the remote USB port and then disconnects. It runs
                        ' whether the send succeeded or failed.
                        If (objSendTCPClient IsNot Nothing) Then
                            objSendTCPClient.CloseUSBPort()
                            objSendTCPClient.Disconnect()
                        End If

                        ' Only a port created in this branch is closed. Since objUSBPort is ByRef,
                        ' the caller's variable still refers to it afterwards.
                        If bLocalPort Then
                            ClosePort(objUSBPort)
                        End If
                    Else
                        If (lblStatus IsNot Nothing) Then
                            SetLabelText(lblStatus, "No Logo Data To Send")
                            Threading.Thread.Sleep(1000)
                        End If
                    End If



                Case EposDatabase.cPrinters.eNumCommsType.eCommsTypeTCPIP


                    ' The printer's IP address is read here, although the open below gets it
                    ' through objPrinterRec.
                    Dim szIpAddress As String = objPrinterRec.IPAddress
                    Dim objSocket2 As System.Net.Sockets.Socket = Nothing
                    Dim ePortStatus As eComPortStatus
                    bError = False

                    SetLabelText(lblStatus, "Reading Logo Data")
                    Dim oLogoData As cGetLogoDataResult = GetLogoData(szAppPath, lblStatus, objPrinterRec)
                    Dim bLogoDataSent As Boolean = False
                    If oLogoData.m_arrBytes IsNot Nothing AndAlso oLogoData.m_arrBytes.Length > 0 Then bLogoDataSent = True

                    If bLogoDataSent Then
                        SetLabelText(lblStatus, "Read Logo Data")
                        ' A socket from the caller is reused and left open (bLocalPort False).
                        ' Otherwise OpenTCPPort is given objSocket2, and that socket is then used
                        ' for every send and closed at the end of the branch.
                        If Not objSocket Is Nothing Then
                            objSocket2 = objSocket
                            ePortStatus = eComPortStatus.ePortOpened
                            bLocalPort = False
                        Else

                            ' This open shows progress on lblStatus and uses a retry value of 1,
                            ' where the serial, parallel and USB opens use ComRetrys.
                            Dim oResult As cOpenPortResult = OpenTCPPort(lblStatus, PrinterConfig, objSocket2, objPrinterRec, PrinterConfig.SendBufferSize, 1, False)
                            LastError = oResult.m_szError
                            ePortStatus = oResult.m_eResult
                            bLocalPort = True
                        End If

                        If ePortStatus = eComPortStatus.ePortOpened Then
                            If (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, "Connected To Printer")
                                Threading.Thread.Sleep(1000)
                            End If

                            SetLabelText(lblStatus, "Sending Logo Data")

                            ' bLogoSent starts True and links the sends together: each send runs
                            ' only if every earlier one returned True. If clearing the buffer
                            ' fails, the image and print blocks are skipped and the label reads
                            ' "Failed To Send Logo Data".
                            Dim bLogoSent As Boolean = True

                            If (bLogoSent = True) Then
                                bLogoSent = SendTCPData(ClearPrintBufferArray(objPrinterRec), objSocket2, lblStatus, ProgressBar1)
                            End If

                            If (bLogoSent = True) Then
                                bLogoSent = SendTCPData(SendLogoImageArray(oLogoData.m_iCols, oLogoData.m_iRows, PrinterConfig, oLogoData.m_arrBytes), objSocket2, lblStatus, ProgressBar1)
                            End If

                            ' On this link only the print-logo block and the feed-and-cut block
                            ' are sent, each as its own SendTCPData call.
                            If (bPrintOnSend) Then

                                If (bLogoSent = True) Then
                                    bLogoSent = SendTCPData(PrintLogoArray(objPrinterRec, PrinterConfig, cPrintDocLine.enumJustify.eCentre, iNothingCount), objSocket2, lblStatus, ProgressBar1)
                                End If

                                If (bLogoSent = True) Then
                                    bLogoSent = SendTCPData(FeedAndTotalCut(objPrinterRec, PrinterConfig), objSocket2, lblStatus, ProgressBar1)
                                End If

                            End If

                            ' bError is only set from this chained flag. Any one failed send marks
                            ' the whole logo send as failed.
                            If (bLogoSent = True) Then
                                SetLabelText(lblStatus, "Logo Data Sent")
                            Else
                                SetLabelText(lblStatus, "Failed To Send Logo Data")
                                bError = True
                            End If
                            System.Threading.Thread.Sleep(1000)
                        Else
                            If (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, "Cannot Connect To Printer")
                                System.Threading.Thread.Sleep(2000)
                            End If
                            bError = True
                        End If
                        ' Only a socket opened by this branch is closed. A socket passed in
                        ' through objSocket stays connected.
                        If bLocalPort Then
                            CloseSocket(objSocket2)
                        End If

                    Else
                        If (lblStatus IsNot Nothing) Then
                            SetLabelText(lblStatus, "No Logo Data To Send")
                            Threading.Thread.Sleep(1000)
                        End If
                    End If

                Case EposDatabase.cPrinters.eNumCommsType.eCommsTypeSerial

                    ' The serial port name comes from the record's port number, so m_iCommPort 3
                    ' gives "COM3". It is only used for the remote open and its status text.
                    Dim szPort As String = "COM" & iAttachedToPort
                    Dim objSendTCPClient As cTCPClient2 = Nothing
                    Dim objEcrRec As cECRRec = Nothing
                    Dim ePortStatus As eComPortStatus

                    SetLabelText(lblStatus, "Reading Logo Data")
                    Dim oLogoData As cGetLogoDataResult = GetLogoData(szAppPath, lblStatus, objPrinterRec)
                    Dim bLogoDataSent As Boolean = False
                    If oLogoData.m_arrBytes IsNot Nothing AndAlso oLogoData.m_arrBytes.Length > 0 Then bLogoDataSent = True

                    If bLogoDataSent Then
                        SetLabelText(lblStatus, "Read Logo Data")
                        If objSerialPort Is Nothing Then
                            If iAttachedToEcr > 0 Then
                                objEcrRec = FindTerminal(iAttachedToEcr, mainModule.gblOptions.cThisECR)
                            End If
                            ' Unlike the other branches, locality here is decided by IsLocal,
                            ' which is given this terminal, the looked-up terminal record
                            ' (possibly Nothing) and the attached number.
                            Dim bIsLocalPort As Boolean = IsLocal(objThisEcr, objEcrRec, iAttachedToEcr)

                            If (objSerialPort Is Nothing And bIsLocalPort) Then
                                ' The new SerialPort is assigned to the caller's ByRef variable.
                                ' OpenSerialPort sets it up, and CloseSerialPort closes it at the
                                ' end of the branch.
                                objSerialPort = New System.IO.Ports.SerialPort
                                bLocalPort = True
                            End If
                            If (objSerialPort Is Nothing) Then
                                If Not objEcrRec Is Nothing Then
                                    objSendTCPClient = New EposComms.cTCPClient2(szAppPath, objThisEcr)
                                    If objSendTCPClient.Connect(objEcrRec, 16000) Then
                                        SetLabelText(lblStatus, "Connecting To: " & szPort)
                                        With PrinterConfig
                                            ' On top of the settings the parallel and USB opens
                                            ' use, the remote serial open is given the record's
                                            ' baud rate.
                                            Dim oResult As cOpenPortResult = objSendTCPClient.OpenComPort( _
                                               szPort, _
                                               objPrinterRec.m_iBaudRate, _
                                               .SendBufferSize, _
                                               3, _
                                               objPrinterRec.m_eHandShakeMethod, _
                                               .PrinterDelay, _
                                               False, _
                                               .SendWholePacket _
                                           )
                                            LastError = oResult.m_szError
                                            ePortStatus = oResult.m_eResult
                                        End With
                                    Else
                                        If (lblStatus IsNot Nothing) Then
                                            SetLabelText(lblStatus, "Cannot Connect To Terminal: " & iAttachedToEcr)
                                            Threading.Thread.Sleep(2000)
                                        End If
                                        objSendTCPClient.Disconnect()
                                        Return False
                                    End If

                                Else
                                    If (lblStatus IsNot Nothing) Then
                                        SetLabelText(lblStatus, "Remote Terminal " & iAttachedToEcr & " Not In Network")
                                        Threading.Thread.Sleep(2000)
                                    End If
                                    ePortStatus = eComPortStatus.ePortFailedToOpen
                                    Return False
                                End If
                            Else
                                ' The local serial open reports to lblStatus and retries ComRetrys
                                ' times, using the config's send buffer size.
                                Dim oResult As cOpenPortResult = OpenSerialPort(lblStatus, PrinterConfig, objSerialPort, objPrinterRec, ComRetrys, PrinterConfig.SendBufferSize, False)
                                LastError = oResult.m_szError
                                ePortStatus = oResult.m_eResult
                            End If
                        Else
                            ' A serial port passed in by the caller is treated as open and is not
                            ' closed afterwards.
                            ePortStatus = eComPortStatus.ePortOpened
                        End If

                        If ePortStatus = eComPortStatus.ePortOpened Then
                            ' Unlike the parallel and USB branches, this branch shows no
                            ' "Connected To Printer" message before sending.
                            Dim arrSendtoPrinterData() As Byte = Nothing

                            If (oLogoData.m_arrBytes IsNot Nothing AndAlso oLogoData.m_arrBytes.Length > 0) Then
                                ' Buffer clear plus logo image go out in one SendSerialData call,
                                ' which gets both the relay client and the serial port. On the
                                ' local path the client is Nothing, and on the relay path the port
                                ' is Nothing.
                                AddToArray(ClearPrintBufferArray(objPrinterRec), arrSendtoPrinterData)
                                AddToArray(SendLogoImageArray(oLogoData.m_iCols, oLogoData.m_iRows, PrinterConfig, oLogoData.m_arrBytes), arrSendtoPrinterData)
                                SetLabelText(lblStatus, "Sending Logo Data")

                                ' Send the data
                                SendSerialData(objSendTCPClient, objSerialPort, PrinterConfig, arrSendtoPrinterData, objPrinterRec, _
                                               lblStatus, ProgressBar1, bError)

                                ' The print commands are sent only while bError is still False
                                ' after the logo send.
                                If (bError = False) Then

                                    If (bPrintOnSend) Then
                                        Dim arrSendtoPrinterData2() As Byte = Nothing

                                        AddToArray(StartPrintArray(objPrinterRec), arrSendtoPrinterData2)

                                        AddToArray(PrintLogoArray(objPrinterRec, PrinterConfig, cPrintDocLine.enumJustify.eCentre, iNothingCount), arrSendtoPrinterData2)

                                        ' The print block and the cut block are sent as two
                                        ' separate SendSerialData calls. The second call starts
                                        ' from a cleared array so the print commands are not
                                        ' repeated.
                                        SendSerialData(objSendTCPClient, objSerialPort, PrinterConfig, arrSendtoPrinterData2, objPrinterRec, _
                                          lblStatus, ProgressBar1, bError)
                                        'Cut the logo off the roll.
                                        arrSendtoPrinterData2 = Nothing

                                        AddToArray(FeedAndTotalCut(objPrinterRec, PrinterConfig), arrSendtoPrinterData2)
                                        AddToArray(EndPrintArray(objPrinterRec), arrSendtoPrinterData2)
                                        SendSerialData(objSendTCPClient, objSerialPort, PrinterConfig, arrSendtoPrinterData2, objPrinterRec, _
                                        lblStatus, ProgressBar1, bError)

                                    End If


                                End If
                                If (lblStatus IsNot Nothing) Then
                                    SetLabelText(lblStatus, "Logo Data Sent")
                                    Threading.Thread.Sleep(1000)
                                End If
                            End If
                        Else
                            If LastError.Length > 0 AndAlso (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, LastError)
                                Threading.Thread.Sleep(3000)
                            End If
                            bError = True
                        End If
                        ' A relay client exists only on the remote path. Its COM port is closed
                        ' before disconnecting.
                        If Not objSendTCPClient Is Nothing Then
                            objSendTCPClient.CloseComPort()
                            objSendTCPClient.Disconnect()
                        End If

                        ' The serial port is closed only when this branch created it. Because
                        ' objSerialPort is ByRef, the caller's variable still holds the closed
                        ' instance.
                        If (bLocalPort) Then
                            CloseSerialPort(objSerialPort)
                        End If
                    Else
                        If (lblStatus IsNot Nothing) Then
                            SetLabelText(lblStatus, "No Logo Data To Send")
                            Threading.Thread.Sleep(1000)
                        End If
                    End If

                Case EposDatabase.cPrinters.eNumCommsType.eCommsTypeOPOS

                    Dim objSendTCPClient As cTCPClient2 = Nothing
                    Dim ePortStatus As eComPortStatus

                    ' On this branch the presence of the logo file decides whether to continue,
                    ' and the image itself is sent as a file path, not as bytes.
                    Dim oGetLogoDataResult As cGetLogoDataResult = GetLogoData(szAppPath, lblStatus, objPrinterRec)

                    SetLabelText(lblStatus, "Reading Logo Data")

                    ' The path is built by plain string joining, so szAppPath must already end
                    ' with a path separator for Images\PrinterLogo\Logo.bmp to be found.
                    If IO.File.Exists(szAppPath & "Images\PrinterLogo\Logo.bmp") Then
                        SetLabelText(lblStatus, "Read Logo Data")
                        If (objOPOSPort Is Nothing) Then
                            If (iAttachedToEcr > 0) Then
                                Dim oTerminal As cECRRec = FindTerminal(iAttachedToEcr, mainModule.gblOptions.cThisECR)
                            End If
                            ' A local cOpos is created only when the printer's terminal number
                            ' equals this terminal's EcrNo. It is opened and, because bLocalPort
                            ' is set, closed again below.
                            If (objOPOSPort Is Nothing And iAttachedToEcr = objThisEcr.EcrNo) Then
                                objOPOSPort = New EposDatabase.cOpos
                                bLocalPort = True
                            End If
                            If objOPOSPort IsNot Nothing Then
                                Dim oResult As cOpenPortResult = OpenOposPort(lblStatus, objOPOSPort, objPrinterRec, ComRetrys, PrinterConfig, False)
                                LastError = oResult.m_szError
                                ePortStatus = oResult.m_eResult
                            End If
                        Else
                            ' An OPOS port passed in by the caller is treated as open and is left
                            ' open.
                            ePortStatus = eComPortStatus.ePortOpened
                        End If

                        If (ePortStatus = eComPortStatus.ePortOpened) Then
                            If objOPOSPort IsNot Nothing Then
                                Dim lSendBufferSize As Long = PrinterConfig.SendBufferSize
                                ' The OPOS object is given the bitmap path and the value 1, and
                                ' the logo upload is left to it. A False return is reported as a
                                ' failure to send all data.
                                If Not objOPOSPort.SendLogo(szAppPath & "Images\PrinterLogo\Logo.bmp", 1) Then
                                    LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                                    bError = True
                                    If (lblStatus IsNot Nothing) Then
                                        SetLabelText(lblStatus, "Error: " & LastError)
                                        Threading.Thread.Sleep(3000)
                                    End If
                                Else
                                    If (lblStatus IsNot Nothing) Then
                                        SetLabelText(lblStatus, "Logo Data Sent")
                                        Threading.Thread.Sleep(1000)
                                    End If

                                    If (bPrintOnSend) Then
                                        Dim arrSendtoPrinterData() As Byte

                                        'Print The Logo
                                        arrSendtoPrinterData = PrintLogoArray(objPrinterRec, PrinterConfig, cPrintDocLine.enumJustify.eCentre, iNothingCount)
                                        ' Print commands go through PrintNormal one block at a
                                        ' time. This branch cuts with FeedAndPartialCut, while the
                                        ' other branches use FeedAndTotalCut, and it sends no
                                        ' start-print or end-print blocks.
                                        objOPOSPort.PrintNormal(arrSendtoPrinterData)
                                        'Cut the logo off the roll.
                                        arrSendtoPrinterData = FeedAndPartialCut(objPrinterRec, PrinterConfig)
                                        objOPOSPort.PrintNormal(arrSendtoPrinterData)

                                    End If

                                End If
                            End If
                        Else
                            If LastError.Length > 0 AndAlso (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, LastError)
                                Threading.Thread.Sleep(3000)
                            End If
                            bError = True
                        End If

                        If (objSendTCPClient IsNot Nothing) Then
                            objSendTCPClient.CloseComPort()
                            objSendTCPClient.Disconnect()
                        End If

                        If (bLocalPort) Then
                            ' Only an OPOS port created here is closed.
                            ClosePort(objOPOSPort)
                        End If
                    Else
                        If (lblStatus IsNot Nothing) Then
                            SetLabelText(lblStatus, "No Logo Data To Send")
                            Threading.Thread.Sleep(1000)
                        End If
                    End If

                Case EposDatabase.cPrinters.eNumCommsType.eCommsTypeWindows

                    Dim objSendTCPClient As cTCPClient2 = Nothing
                    Dim ePortStatus As eComPortStatus

                    Dim oLogoData As cGetLogoDataResult = GetLogoData(szAppPath, lblStatus, objPrinterRec)

                    SetLabelText(lblStatus, "Reading Logo Data")

                    ' Continuing depends on the bitmap file being present. The bytes actually sent
                    ' come from GetLogoData.
                    If IO.File.Exists(szAppPath & "Images\PrinterLogo\Logo.bmp") Then
                        SetLabelText(lblStatus, "Read Logo Data")
                        If (objWindowsPort Is Nothing) Then
                            If (iAttachedToEcr > 0) Then
                                Dim oTerminal As cECRRec = FindTerminal(iAttachedToEcr, mainModule.gblOptions.cThisECR)
                            End If
                            ' A local cWindowsPrinting is created only when the printer's terminal
                            ' number equals this terminal's EcrNo. Because bLocalPort is set, it
                            ' is closed again below.
                            If (objWindowsPort Is Nothing And iAttachedToEcr = objThisEcr.EcrNo) Then
                                objWindowsPort = New EposDatabase.cWindowsPrinting
                                bLocalPort = True
                            End If
                            If objWindowsPort IsNot Nothing Then
                                ' The Windows printer open reports progress to lblStatus and
                                ' retries ComRetrys times.
                                Dim oResult As cOpenPortResult = OpenWindowsPort(lblStatus, objWindowsPort, objPrinterRec, ComRetrys, False)
                                LastError = oResult.m_szError
                                ePortStatus = oResult.m_eResult
                            End If
                        Else
                            ePortStatus = eComPortStatus.ePortOpened
                        End If

                        If (ePortStatus = eComPortStatus.ePortOpened) Then
                            Dim arrSendtoPrinterData() As Byte = Nothing

                            If (oLogoData.m_arrBytes IsNot Nothing AndAlso oLogoData.m_arrBytes.Length > 0) Then
                                ' Same block order as the other byte-based branches: clear the
                                ' print buffer, then the logo image, sent together through
                                ' SendWindowsPrinterData.
                                AddToArray(ClearPrintBufferArray(objPrinterRec), arrSendtoPrinterData)
                                AddToArray(SendLogoImageArray(oLogoData.m_iCols, oLogoData.m_iRows, PrinterConfig, oLogoData.m_arrBytes), arrSendtoPrinterData)
                                SetLabelText(lblStatus, "Sending Logo Data")
                                ' Send the data
                                SendWindowsPrinterData(objSendTCPClient, objWindowsPort, PrinterConfig, arrSendtoPrinterData, objPrinterRec, _
                                    lblStatus, ProgressBar1, bError)

                                ' Start-print plus print-logo, then feed-and-cut plus end-print,
                                ' go out as two sends, and only while bError is still False after
                                ' the logo send.
                                If (bError = False) Then

                                    If (bPrintOnSend) Then
                                        Dim arrSendtoPrinterData2() As Byte = Nothing
                                        AddToArray(StartPrintArray(objPrinterRec), arrSendtoPrinterData2)

                                        AddToArray(PrintLogoArray(objPrinterRec, PrinterConfig, cPrintDocLine.enumJustify.eCentre, iNothingCount), arrSendtoPrinterData2)

                                        SendWindowsPrinterData(objSendTCPClient, objWindowsPort, PrinterConfig, arrSendtoPrinterData2, objPrinterRec, _
                                           lblStatus, ProgressBar1, bError)
                                        'Cut the logo off the roll.
                                        arrSendtoPrinterData2 = Nothing
                                        AddToArray(FeedAndTotalCut(objPrinterRec, PrinterConfig), arrSendtoPrinterData2)
                                        AddToArray(EndPrintArray(objPrinterRec), arrSendtoPrinterData2)
                                        SendWindowsPrinterData(objSendTCPClient, objWindowsPort, PrinterConfig, arrSendtoPrinterData2, objPrinterRec, _
                                         lblStatus, ProgressBar1, bError)
                                    End If

                                End If
                                If (lblStatus IsNot Nothing) Then
                                    SetLabelText(lblStatus, "Logo Data Sent")
                                    Threading.Thread.Sleep(1000)
                                End If
                            End If
                        Else
                            If LastError.Length > 0 AndAlso (lblStatus IsNot Nothing) Then
                                SetLabelText(lblStatus, LastError)
                                Threading.Thread.Sleep(3000)
                            End If
                            bError = True
                        End If
                        If (objSendTCPClient IsNot Nothing) Then
                            objSendTCPClient.CloseComPort()
                            objSendTCPClient.Disconnect()
                        End If
                        If (bLocalPort) Then
                            ' Only a Windows printer object created here is closed. One passed in
                            ' by the caller is left open.
                            ClosePort(objWindowsPort)
                        End If
                    Else
                        If (lblStatus IsNot Nothing) Then
                            SetLabelText(lblStatus, "No Logo Data To Send")
                            Threading.Thread.Sleep(1000)
                        End If
                    End If

                ' A printer with no link type counts as a failure, so its logo is recorded as not
                ' sent and False is returned. Link types not listed in this Select leave bError
                ' False.
                Case EposDatabase.cPrinters.eNumCommsType.eCommsTypeNone
                    bError = True
            End Select
        End If
        ' Reached by every path except the early Returns after a failed remote-terminal lookup or
        ' connect. It stores the result against the printer number, using the same inverted bError
        ' that is returned.
        SetLogoSentToPrinter(objPrinterRec.m_lPrinterNo, Not (bError))
        Return Not bError

    End Function

#End Region

End Class
