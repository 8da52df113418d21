' Sends a document's print data to a printer on a serial COM port or a USB port, either on this
' terminal or on another terminal in the IRC network reached through cTCPClient2. PrintSerial and
' PrintUSB share one pattern: read the printer record and its config, find the attached terminal,
' choose local or remote, and open the port. They then send the logo once per printer, send each
' selected copy built by PrintArray, optionally read back paper status, and close everything. Both
' report through the shared LastError and PrinterPaperStatus properties and return True on
' success. SendUSBData, SendIBMPacket and SendLPTData split a byte array into packets for the port
' classes, and GetPaperStatus turns printer status bytes into an eNumPrinterPaperStatus.
Imports EposComms
Imports System.IO.Ports
Imports System.Net.Sockets

Partial Public Class cPrintDocument

    '*** Send Printer Data Over Terminals Serial Port ***

    Private Function PrintSerial(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objPrinterRec As EposDatabase.cPrintersRec) As Boolean
      ' Prints every selected copy to a serial printer and returns True when nothing failed. A
      ' local port is driven directly through WritePortBytes, and a remote port receives whole
      ' copies through SendAndReply. Any failure leaves a message in LastError.
      Dim eModelNo As EposDatabase.cPrinters.eNumPrinterModels
      Dim iAttachedToEcr As Integer
      Dim iCommPort As Integer
      Dim eBackup As EposDatabase.cPrinters.eNumBackupMethod
      Dim objRemoteEcr As EposDatabase.cECRRec = Nothing
      Dim objTCPClient2 As EposComms.cTCPClient2 = Nothing
      ' bOKSoFar is set to True by every failure path, so True here means an error occurred; the
      ' function returns its negation.
      Dim bOKSoFar As Boolean = False
      Dim i As Integer
      Dim bLocal As Boolean = False

      Dim oConfig As cPrinterConfig
      Dim objOpen As EposComms.cTCPClient2.cOpenPortResult
      Dim eStatus As EposComms.cTCPClient2.eComPortStatus
      Dim szAddDesc As String
      Dim szPortDesc As String
      Dim objSerial As SerialPort

      eModelNo = objPrinterRec.m_eModelNo
      iAttachedToEcr = objPrinterRec.m_iAttachedToECR
      iCommPort = objPrinterRec.m_iCommPort
      eBackup = objPrinterRec.m_eBackupMethod

      oConfig = FindConfig(eModelNo, objPrinterRec)

      ' Even a printer on this terminal must be found in the IRC terminal list; a missing record
      ' goes straight to the "Not Found In IRC Network" error at the end.
      objRemoteEcr = EposDatabase.cIRCFile.FindTerminal(iAttachedToEcr, mainModule.gblOptions.cThisECR)
      If objRemoteEcr IsNot Nothing Then
        bLocal = IsLocal(objThisEcr, objRemoteEcr, iAttachedToEcr)
        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, _
                              "In PrintSerial Local = " & bLocal & " Model: " & eModelNo & " BackupMethod: " & eBackup & _
                              " Com: " & iCommPort & " Baud: " & objPrinterRec.m_iBaudRate & _
                              " OnEcr: " & iAttachedToEcr & " Desc: " & DocDesc)

        szAddDesc = String.Empty
        szPortDesc = "COM" & iCommPort


        objSerial = Nothing

        ' A SerialPort object exists only for a local printer, and the later branches test
        ' objSerial for Nothing to tell the local path from the remote path.
        If bLocal Then
          objSerial = New SerialPort
        End If

        If objSerial Is Nothing Then
          If objRemoteEcr IsNot Nothing Then
            objTCPClient2 = New EposComms.cTCPClient2(szAppPath, objThisEcr)

            ' When the remote terminal cannot be reached, eStatus becomes eError, so the failure
            ' branch below later replaces this connect message with "Failed To Open Remote".
            If objTCPClient2.Connect(objRemoteEcr, 16000) = True Then
              objOpen = objTCPClient2.OpenComPort(szPortDesc, objPrinterRec.m_iBaudRate, _
                                                  oConfig.SendBufferSize, 3, objPrinterRec.m_eHandShakeMethod, oConfig.PrinterDelay, _
                                                  objPrinterRec.GetPrinterStatus, oConfig.SendWholePacket)

              ' The open result can carry an error text even when the port opens; a successful run
              ' clears LastError before returning.
              LastError = objOpen.m_szError
              eStatus = objOpen.m_eResult
              PrinterPaperStatus = objOpen.m_ePaperStatus
            Else
              LastError = "Cannot Connect To Remote Serial: " & objRemoteEcr.IPAddress
              eStatus = EposComms.cTCPClient2.eComPortStatus.eError
            End If
          Else
            eStatus = cTCPClient2.eComPortStatus.eTerminalNotfound
            LastError = "Remote Terminal Not Found"
          End If

          If eStatus = EposComms.cTCPClient2.eComPortStatus.eOk Then
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "In PrintSerial Remote Connect OK")
          Else
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "In PrintSerial Remote Connect Status: " & eStatus & " Error: " & LastError)
          End If
        Else
          objOpen = OpenSerialPort(Nothing, oConfig, objSerial, objPrinterRec, ComRetrys, oConfig.SendBufferSize, objPrinterRec.GetPrinterStatus)
          LastError = objOpen.m_szError
          eStatus = objOpen.m_eResult
          PrinterPaperStatus = objOpen.m_ePaperStatus

          If eStatus = EposComms.cTCPClient2.eComPortStatus.eOk Then
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "In PrintSerial Local Connect Status: Opened OK - PaperStatus: " & PrinterPaperStatus)
          Else
            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "In PrintSerial Local Connect Status: " & eStatus & " Error: " & LastError & " - PaperStatus: " & PrinterPaperStatus)
          End If
        End If

        If eStatus = EposComms.cTCPClient2.eComPortStatus.eOk Then
          Dim arrData() As Byte

          If objSerial IsNot Nothing Then
            Dim bOK As Boolean

            'only send logo/ad once per printer
            If SendLogo AndAlso objPrinterRec.m_bDontSendGraphicLogo = False AndAlso objSerial IsNot Nothing AndAlso LogoSentToPrinter(objPrinterRec.m_lPrinterNo) = False Then
              SetLogoSentToPrinter(objPrinterRec.m_lPrinterNo, True)
              If objThisEcr.Platform = EposDatabase.cECRRec.eNumPlatform.eEpos Then
                EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "In PrintSerial Sending Logo")
                SendLogoToPrinter(szAppPath, objThisEcr, objPrinterRec, objSerial, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False)
              End If
            End If

            ' With OnlyPrintCopyNo = 0 every copy prints. With NoOfCopies = 3 and OnlyPrintCopyNo
            ' = 2, only pass i = 2 builds and sends data.
            For i = 1 To NoOfCopies
              If OnlyPrintCopyNo > 0 Then
                If i = OnlyPrintCopyNo Then
                  bOK = True
                Else
                  bOK = False
                End If
              Else
                bOK = True
              End If

              If bOK Then
                arrData = PrintArray(objPrinterRec, oConfig, SendLogo, i, True)

                If arrData IsNot Nothing Then
                  Dim lBytesSent As Long = 0
                  ' The copy is written in SendBufferSize slices. With a buffer of 512 and 1300
                  ' bytes, the writes are 512, 512 and then 276, after the slice is cut to what
                  ' remains.
                  Dim lBytesToSend As Long = oConfig.SendBufferSize

                  Do While lBytesSent < arrData.Length
                    If lBytesToSend > arrData.Length - lBytesSent Then
                      lBytesToSend = arrData.Length - lBytesSent
                    End If
                    ' A failed write leaves lBytesSent short of the array length, which the check
                    ' below turns into an error.
                    If WritePortBytes(objSerial, arrData, lBytesSent, lBytesToSend, oConfig.PrinterDelay, objPrinterRec.m_eHandShakeMethod, oConfig.SendWholePacket) = False Then
                      EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "In PrintSerial WritePortBytes Failed Sent = " & lBytesSent)
                      Exit Do
                    End If
                    lBytesSent += lBytesToSend
                  Loop

                  If lBytesSent <> arrData.Length Then
                    EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "In PrintSerial Failed To Send All Data To Printer: Sent = " & lBytesSent & " Bytes Len = " & arrData.Length)
                    LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                    bOKSoFar = True
                  End If

                  If objPrinterRec.GetPrinterStatus = True Then
                    PrinterPaperStatus = GetPaperStatusComms(objPrinterRec, oConfig, objSerial)
                    ' After a failed send, the printer's status text, when there is any, is
                    ' appended so LastError tells why the data did not go through.
                    If bOKSoFar AndAlso LastError.Length > 0 Then
                      Dim szStatusError As String = PrinterStatusErrorString
                      If szStatusError.Length > 0 Then
                        LastError = LastError & " - " & szStatusError
                      End If
                    End If
                  End If
                End If
              End If

              ' The first copy that fails stops the remaining copies.
              If bOKSoFar Then
                Exit For
              End If
            Next i
          Else
            Dim bOK As Boolean

            For i = 1 To NoOfCopies
              If OnlyPrintCopyNo > 0 Then
                If i = OnlyPrintCopyNo Then
                  bOK = True
                Else
                  bOK = False
                End If
              Else
                bOK = True
              End If

              If bOK Then
                arrData = PrintArray(objPrinterRec, oConfig, SendLogo, i, True)
                If arrData IsNot Nothing Then
                  ' A send the remote terminal does not answer as done is an error and stops the
                  ' remaining copies, as a short local send does.
                  If objTCPClient2.SendAndReply(arrData, 60).Status <> EposComms.cTCPDataBuffer2.StatusTypes.eOK Then
                    LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                    bOKSoFar = True
                    Exit For
                  End If
                End If
              End If
            Next i

            ' The remote port is closed on the remote terminal before the connection is dropped in
            ' the shared cleanup below.
            objTCPClient2.CloseComPort()
          End If

        Else

          If objSerial Is Nothing Then
            ' Open failures are turned into messages that name the port. A status not listed here
            ' keeps whatever LastError already holds.
            Select Case eStatus
              Case EposComms.cTCPClient2.eComPortStatus.eError
                LastError = "Failed To Open Remote: " & szPortDesc & " " & szAddDesc
              Case EposComms.cTCPClient2.eComPortStatus.ePortNotFound
                LastError = "Remote: " & szPortDesc & " Does Not Exist"
              Case EposComms.cTCPClient2.eComPortStatus.ePrinterNotReady
                LastError = "Remote Printer Not Ready: " & szPortDesc & " " & szAddDesc
            End Select
          Else
            Select Case eStatus
              Case EposComms.cTCPClient2.eComPortStatus.eError
                LastError = "Failed To Open Local: " & szPortDesc & " " & szAddDesc
              Case EposComms.cTCPClient2.eComPortStatus.ePrinterNotReady
                LastError = "Local Printer Not Ready: " & szPortDesc
              Case EposComms.cTCPClient2.eComPortStatus.ePortNotFound
                LastError = szPortDesc & " Does Not Exist"
            End Select
          End If

          bOKSoFar = True
        End If

        ' This cleanup runs on success and on failure, so the remote connection and the local port
        ' are released on every path that found the terminal.
        If objTCPClient2 IsNot Nothing Then
          objTCPClient2.Disconnect()
          objTCPClient2 = Nothing
        End If

        CloseSerialPort(objSerial)
      Else
        LastError = "Terminal: " & iAttachedToEcr & " Not Found In IRC Network"
        bOKSoFar = True
      End If

      ' On success any text left in LastError by the open result is discarded, so callers see an
      ' empty LastError exactly when the function returns True.
      If bOKSoFar = False Then
        LastError = String.Empty
      End If

      If bOKSoFar = True Then
        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "Out PrintSerial Error: " & bOKSoFar & " LastError: " & LastError)
      Else
        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogPrintSerial, "Out PrintSerial")
      End If

      PrintSerial = Not bOKSoFar
  End Function

  ''' <summary>
  ''' Builds a paper status from two printer replies, using the first byte of each. arrRet gives OK,
  ''' low or out, and arrOffLine can override that with cover open. It returns eUnknown when arrRet
  ''' is missing or empty, or when it shows a hardware fault.
  ''' </summary>
  Private Function GetPaperStatus(ByVal arrRet() As Byte, ByVal arrOffLine() As Byte) As eNumPrinterPaperStatus
    Dim ret As eNumPrinterPaperStatus = eNumPrinterPaperStatus.eUnknown
    Dim bHardwareFault As Boolean
    Dim bDrawerOpen As Boolean
    Dim bCoverOpen As Boolean
    Dim bPaperNearLow As Boolean
    Dim bPaperPresent As Boolean
    Dim bPowerSupplyCoverOpen As Boolean
    Dim bPaperOut As Boolean
    Dim bPaperError As Boolean

    Dim bWaitingForOnline As Boolean
    Dim bTransmissionOK As Boolean
    Dim bNoAutoCutPossible As Boolean
    Dim bUseExternalPowerSupply As Boolean
    Dim bPoweringFromExternalPowerSupply As Boolean
    Dim bDrawer2Open As Boolean
    Dim bFlagR As Boolean
    Dim bFlagS As Boolean

    If arrRet IsNot Nothing Then
      If arrRet.Length >= 1 Then
        Dim lVal As ULong = arrRet(0)

        bWaitingForOnline = False
        bTransmissionOK = False
        bNoAutoCutPossible = False
        bUseExternalPowerSupply = False
        bPoweringFromExternalPowerSupply = False
        bDrawer2Open = False
        bFlagR = False
        bFlagS = False

        ' ConvertDecimalToFlag splits the status byte into the boolean arguments in the order they
        ' are passed.
        EposDatabase.cRecordset.ConvertDecimalToFlag(lVal, bHardwareFault, bDrawerOpen, bCoverOpen, bPaperNearLow, bPaperPresent, bPowerSupplyCoverOpen, bPaperOut, bPaperError, _
                                                      bWaitingForOnline, bTransmissionOK, bNoAutoCutPossible, bUseExternalPowerSupply, bPoweringFromExternalPowerSupply, bDrawer2Open, bFlagR, bFlagS)

        ' A hardware fault leaves the result at eUnknown. Otherwise paper out is tested last, so
        ' it wins over paper near low when both are set.
        Select Case bHardwareFault
          Case False
            ret = eNumPrinterPaperStatus.eOK

            If bPaperNearLow = True Then
              ret = eNumPrinterPaperStatus.ePaperLow
            End If

            If bPaperOut = True Then
              ret = eNumPrinterPaperStatus.ePaperOut
            End If
        End Select
      End If
    End If

    If arrOffLine IsNot Nothing Then
      If arrOffLine.Length >= 1 Then
        Dim lVal As ULong = arrOffLine(0)

        bFlagS = False
        bFlagR = False
        bDrawer2Open = False
        bPoweringFromExternalPowerSupply = False
        bUseExternalPowerSupply = False
        bNoAutoCutPossible = False
        bTransmissionOK = False
        bWaitingForOnline = False

        ' The second reply fills the same first eight flags but passes the last eight in reverse
        ' order. Only bCoverOpen is read, and it overrides any result from the first reply.
        EposDatabase.cRecordset.ConvertDecimalToFlag(lVal, bHardwareFault, bDrawerOpen, bCoverOpen, bPaperNearLow, bPaperPresent, bPowerSupplyCoverOpen, bPaperOut, bPaperError, _
                                                      bFlagS, bFlagR, bDrawer2Open, bPoweringFromExternalPowerSupply, bUseExternalPowerSupply, _
                                                      bNoAutoCutPossible, bTransmissionOK, bWaitingForOnline)

        Select Case bCoverOpen
          Case True
            ret = eNumPrinterPaperStatus.eCoverOpen
        End Select


      End If
    End If

    GetPaperStatus = ret
  End Function

  ''' <summary>
  ''' Prints every selected copy to a USB printer and returns True when nothing failed. A local port
  ''' goes through SendUSBData, and a remote port receives whole copies through SendAndReply. Unlike
  ''' PrintSerial, a failed copy marks the error but the remaining copies are still tried.
  ''' </summary>
  Private Function PrintUSB(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objPrinterRec As EposDatabase.cPrintersRec) As Boolean
    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eLogPrintUSB, "In PrintUSB")

    Dim eModelNo As EposDatabase.cPrinters.eNumPrinterModels
    Dim iAttachedToEcr As Integer
    Dim iCommPort As Integer
    Dim eBackup As EposDatabase.cPrinters.eNumBackupMethod
    Dim objRemoteEcr As EposDatabase.cECRRec = Nothing
    Dim objTCPClient2 As EposComms.cTCPClient2 = Nothing
    Dim bOKSoFar As Boolean = False
    Dim i As Integer
    Dim iUSBPortNo As Integer = 0

    Dim oConfig As cPrinterConfig
    Dim objOpen As EposComms.cTCPClient2.cOpenPortResult
    Dim eStatus As EposComms.cTCPClient2.eComPortStatus

    eModelNo = objPrinterRec.m_eModelNo
    iAttachedToEcr = objPrinterRec.m_iAttachedToECR
    iCommPort = objPrinterRec.m_iCommPort
    eBackup = objPrinterRec.m_eBackupMethod
    iUSBPortNo = objPrinterRec.USBPortNo
    oConfig = FindConfig(eModelNo, objPrinterRec)

    ' A terminal number of zero or less is never looked up, which leaves objRemoteEcr Nothing and
    ' ends in the "Not Found In IRC Network" error.
    If iAttachedToEcr > 0 Then
      objRemoteEcr = EposDatabase.cIRCFile.FindTerminal(iAttachedToEcr, mainModule.gblOptions.cThisECR)
    End If

    Dim bLocal As Boolean = False

    ' The printer counts as local when its terminal number is this terminal's number, or when the
    ' found terminal has this terminal's IP address.
    If objThisEcr.EcrNo = iAttachedToEcr Then
      bLocal = True
    End If

    If bLocal = False Then
      If objRemoteEcr IsNot Nothing Then
        If objThisEcr.IPAddress = objRemoteEcr.IPAddress Then
          bLocal = True
        End If
      End If
    End If

    ' A local printer is still used only when FindTerminal returned a record for its terminal.
    If objRemoteEcr IsNot Nothing Then

      Dim szAddDesc As String

      szAddDesc = String.Empty

      Dim objUSBPort As EposDatabase.cUSB = Nothing
      If bLocal = True Then
        objUSBPort = New EposDatabase.cUSB(m_szAppPath)
      End If

      If objUSBPort Is Nothing Then
        If objRemoteEcr IsNot Nothing Then
          objTCPClient2 = New EposComms.cTCPClient2(szAppPath, objThisEcr)
          If objTCPClient2.Connect(objRemoteEcr, 16000) = True Then

            ' The 3 passed here matches the retry argument given to OpenComPort in PrintSerial.
            objOpen = objTCPClient2.OpenUSBPort(iUSBPortNo, oConfig.SendBufferSize, 3, _
                                                objPrinterRec.m_eHandShakeMethod, oConfig.PrinterDelay, objPrinterRec.GetPrinterStatus, oConfig.SendWholePacket)

            LastError = objOpen.m_szError
            eStatus = objOpen.m_eResult
            PrinterPaperStatus = objOpen.m_ePaperStatus
          End If
        Else
          eStatus = EposComms.cTCPClient2.eComPortStatus.eTerminalNotfound
        End If
      Else
        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eLogPrintUSB, "In PrintUSB - Start OpenUSBPort")
        objOpen = OpenUSBPort(Nothing, oConfig, objUSBPort, objPrinterRec, ComRetrys, oConfig.SendBufferSize, objPrinterRec.GetPrinterStatus)
        LastError = objOpen.m_szError
        eStatus = objOpen.m_eResult
        PrinterPaperStatus = objOpen.m_ePaperStatus
        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eLogPrintUSB, "In PrintUSB - End OpenUSBPort LastError = " & LastError & " Status = " & eStatus & " Paper  = " & PrinterPaperStatus)
      End If

      If eStatus = EposComms.cTCPClient2.eComPortStatus.eOk Then
        If objUSBPort IsNot Nothing Then
          Dim bOK As Boolean
          Dim lBytesSent As Long

          'only send logo/ad once per printer
          If SendLogo AndAlso objPrinterRec.m_bDontSendGraphicLogo = False AndAlso objUSBPort IsNot Nothing AndAlso LogoSentToPrinter(objPrinterRec.m_lPrinterNo) = False Then
            SetLogoSentToPrinter(objPrinterRec.m_lPrinterNo, True)
            If objThisEcr.Platform = EposDatabase.cECRRec.eNumPlatform.eEpos Then
              SendLogoToPrinter(szAppPath, objThisEcr, objPrinterRec, Nothing, Nothing, Nothing, objUSBPort, Nothing, Nothing, Nothing, Nothing, False)
            End If
          End If

          ' A copy that fails to send sets the error flag, but the loop carries on with the
          ' remaining copies.
          For i = 1 To NoOfCopies
            bOK = False

            If OnlyPrintCopyNo > 0 Then
              If i = OnlyPrintCopyNo Then
                bOK = True
              End If
            Else
              bOK = True
            End If

            If bOK Then
              Dim arrData() As Byte

              arrData = PrintArray(objPrinterRec, oConfig, SendLogo, i, True)

              If arrData IsNot Nothing Then
                ' SendUSBData returns the count of bytes it managed to write, so anything short of
                ' the array length counts as a failed copy.
                lBytesSent = SendUSBData(objUSBPort, oConfig, arrData, objPrinterRec, Nothing, Nothing, False, EposDatabase.cLog.eLogType.eLogUSB)

                If lBytesSent <> arrData.Length Then
                  EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eLogUSB, "In PrintUSB Failed To Send All Data To Printer: Sent = " & lBytesSent & " Bytes Len = " & arrData.Length)
                  LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                  bOKSoFar = True
                End If

                If objPrinterRec.GetPrinterStatus = True Then
                  PrinterPaperStatus = GetPaperStatusComms(objPrinterRec, oConfig, objUSBPort)
                End If
              End If
            End If
          Next i
        Else
          Dim bOK As Boolean
          Dim arrData() As Byte

          For i = 1 To NoOfCopies
            bOK = False

            If OnlyPrintCopyNo > 0 Then
              If i = OnlyPrintCopyNo Then
                bOK = True
              End If
            Else
              bOK = True
            End If

            If bOK Then
              arrData = PrintArray(objPrinterRec, oConfig, SendLogo, i, True)
              If arrData IsNot Nothing Then
                ' A send the remote terminal does not answer as done marks failure, as a short
                ' local send does.
                If objTCPClient2.SendAndReply(arrData, 60).Status <> EposComms.cTCPDataBuffer2.StatusTypes.eOK Then
                  LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                  bOKSoFar = True
                End If
              End If
            End If
          Next i

          ' The remote USB port is closed before the TCP connection is dropped below.
          objTCPClient2.CloseUSBPort()
        End If

      Else

        If objUSBPort Is Nothing Then
          Select Case eStatus
            Case EposComms.cTCPClient2.eComPortStatus.eError
              LastError = "Failed To Open Remote USB: " & iUSBPortNo & " " & szAddDesc
            Case EposComms.cTCPClient2.eComPortStatus.ePortNotFound
              LastError = "Remote USB: " & iUSBPortNo & " Does Not Exist"
            Case EposComms.cTCPClient2.eComPortStatus.ePrinterNotReady
              LastError = "Remote Printer Not Ready USB: " & iUSBPortNo & " " & szAddDesc
          End Select
        Else
          Select Case eStatus
            Case EposComms.cTCPClient2.eComPortStatus.eError
              LastError = "Failed To Open Local USB: " & iUSBPortNo & " " & szAddDesc
            Case EposComms.cTCPClient2.eComPortStatus.ePrinterNotReady
              LastError = "Local Printer Not Ready USB: " & iUSBPortNo
            Case EposComms.cTCPClient2.eComPortStatus.ePortNotFound
              LastError = "USB: " & iUSBPortNo & " Does Not Exist"
          End Select
        End If


        bOKSoFar = True
      End If

      If objTCPClient2 IsNot Nothing Then
        objTCPClient2.Disconnect()
        objTCPClient2 = Nothing
      End If

      ' The local USB port is closed here rather than through a shared helper as the serial path
      ' does.
      If objUSBPort IsNot Nothing Then
        objUSBPort.ClosePort()
        objUSBPort = Nothing
      End If
    Else
      LastError = "Terminal: " & iAttachedToEcr & " Not Found In IRC Network"
      bOKSoFar = True
    End If

    If bOKSoFar = False Then
      LastError = String.Empty
    End If

    If bOKSoFar = True Then
      EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eLogPrintUSB, "Out PrintUSB AnyError = " & bOKSoFar & " LastError = " & LastError)
    Else
      EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eLogPrintUSB, "Out PrintUSB No Error")
    End If

    PrintUSB = Not bOKSoFar
  End Function

  ''' <summary>
  ''' Wraps up to one packet of data in a header and writes it to the USB port as a single
  ''' fixed-size report. The header comes from InitBytes when set, or else from the built-in bytes.
  ''' It returns iSize when the write succeeds and 0 otherwise.
  ''' </summary>
  Private Function SendIBMPacket(ByVal objUSBPort As EposDatabase.cUSB, ByVal arrBytes() As Byte, ByVal iSize As Integer, ByVal iReportNo As Integer) As Long
    Dim lRet As Long = 0
    If objUSBPort IsNot Nothing Then
      If arrBytes IsNot Nothing Then
        Dim iTotalSize As Integer = 0
        Dim arrHeader() As Byte = Nothing
        Dim iHeaderLen As Integer = 0

        If objUSBPort.InitBytes IsNot Nothing Then
          iHeaderLen = objUSBPort.InitBytes.Length
          arrHeader = objUSBPort.InitBytes
        Else
          ' The built-in header is counted as 6 bytes, although ReDim gives it seven elements; the
          ' data copied in below overwrites element 6.
          iHeaderLen = 6
          ReDim arrHeader(iHeaderLen)
          arrHeader(0) = &H1
          arrHeader(1) = &H77
          arrHeader(2) = &H2
          arrHeader(3) = &H1
          arrHeader(4) = &H0
          arrHeader(5) = &H0
          arrHeader(6) = &H0
        End If


        ' The length field counts the report minus its first three bytes for report 1, and minus
        ' two for report 2. With 1016 data bytes and a 6-byte header, the total is 1022 and report
        ' 1 stores 1019.
        iTotalSize = iSize + iHeaderLen
        Dim iBytesInPkt As Integer
        If iReportNo = 1 Then
          iBytesInPkt = iTotalSize - 3
        Else
          iBytesInPkt = iTotalSize - 2
        End If

        ' The count is written low byte first: 1019 is &H3FB, so byte 1 becomes &HFB and byte 2
        ' becomes &H3. A count of 4096 or more has four hex digits, matches no case, and leaves
        ' both bytes zero.
        Dim szHex As String = Hex$(iBytesInPkt)
        Dim szByte2 As String = "0"
        Dim szByte3 As String = "0"
        If szHex.Length = 1 Then
          szByte2 = szHex
        End If

        If szHex.Length = 2 Then
          szByte2 = szHex
        End If

        If szHex.Length = 3 Then
          szByte2 = Mid$(szHex, 2, 2)
          szByte3 = Mid$(szHex, 1, 1)
        End If

        arrHeader(0) = iReportNo
        arrHeader(1) = "&h" & szByte2
        arrHeader(2) = "&h" & szByte3

        ' The header array grows to header plus data, and the data is placed straight after the
        ' header bytes.
        ReDim Preserve arrHeader(iTotalSize - 1)
        Array.Copy(arrBytes, 0, arrHeader, iHeaderLen, iSize)

        ' Report 1 is padded with zeros to 1023 bytes and report 2 to 255. The 1022-byte example
        ' above gains one zero byte, and a 100-byte report 2 packet grows from 106 to 255.
        Dim iPacketSize As Integer = 1023
        If iReportNo = 2 Then
          iPacketSize = 255
        End If

        If arrHeader.Length < iPacketSize Then
          ReDim Preserve arrHeader(iPacketSize - 1)
        End If

        ' After each write the code waits 100 ms and reads up to 1024 bytes of reply, which is
        ' discarded before the next packet.
        If objUSBPort.Write(arrHeader, 0, arrHeader.Length) = True Then

          Threading.Thread.Sleep(100)

          Dim arrTmp(1023) As Byte
          objUSBPort.Read(arrTmp, 0, arrTmp.Length)

          lRet = iSize
        End If
      End If
    End If

    SendIBMPacket = lRet
  End Function


  ''' <summary>
  ''' Writes the array to a parallel port in SendBufferSize slices, numbering each packet and
  ''' flagging the last one for WritePortBytes. It returns how many bytes were written before the
  ''' first failed write.
  ''' </summary>
  Private Function SendLPTData(ByVal objLPTPort As EposDatabase.cLPT, ByVal objConfig As cPrinterConfig, ByVal arrBytes() As Byte, _
                                ByVal objPrinterRec As EposDatabase.cPrintersRec, ByVal lblStatus As Label, ByRef ProgressBar1 As ProgressBar, _
                                ByVal bAsLogo As Boolean) As Long

    Dim lBytesSent As Long = 0
    Dim lBytesToSend As Long = objConfig.SendBufferSize
    Dim iPacketNo As Integer = 0
    Dim bFinalPacket As Boolean = False

    Do While lBytesSent < arrBytes.Length
      If lBytesToSend > arrBytes.Length - lBytesSent Then
        lBytesToSend = arrBytes.Length - lBytesSent
        bFinalPacket = True
      End If
      If WritePortBytes(objLPTPort, arrBytes, lBytesSent, lBytesToSend, objConfig.PrinterDelay, objPrinterRec.m_eHandShakeMethod, iPacketNo, bFinalPacket, objConfig.SendWholePacket) = False Then
        Exit Do
      End If
      iPacketNo += 1
      lBytesSent += lBytesToSend
    Loop

    Return lBytesSent

  End Function

  ''' <summary>
  ''' Sends one byte array to a USB printer and returns how many of its bytes were written. The
  ''' eIBMFRP model goes through SendIBMPacket in fixed-size reports, and every other model goes
  ''' through WritePortBytes in SendBufferSize slices with progress shown on the label and bar.
  ''' </summary>
  Private Function SendUSBData(ByVal objUSBPort As EposDatabase.cUSB, ByVal objConfig As cPrinterConfig, ByVal arrBytes() As Byte, _
                               ByVal objPrinterRec As EposDatabase.cPrintersRec, ByVal lblStatus As Label, _
                               ByRef ProgressBar1 As ProgressBar, ByVal bAsLogo As Boolean, ByVal eLogFile As EposDatabase.cLog.eLogType) As Long


    Dim lBytesSent As Long = 0
    Dim lBytesToSend As Long = objConfig.SendBufferSize
    Dim bDataSent As Boolean

    If objConfig.ModelNo = EposDatabase.cPrinters.eNumPrinterModels.eIBMFRP Then
      Dim arrIBM(1024) As Byte
      Dim i As Integer
      Dim iTotalBytes As Integer = 0
      Dim lTotalSent As Long = arrBytes.Length
      Dim lBytesSentTotal As Integer = 0
      Dim lSent As Integer

      ' Bytes are packed into arrIBM, with iTotalBytes one ahead of the write index. When 1016
      ' bytes are held, they go out as a report 1 packet. For 2500 bytes without a logo, that
      ' gives two 1016-byte packets and leaves 468 for the end.
      iTotalBytes = 1
      For i = 0 To arrBytes.Length - 1
        arrIBM(iTotalBytes - 1) = arrBytes(i)

        Dim bSendPacket As Boolean = False

        If iTotalBytes = 1016 Then
          bSendPacket = True
        End If

        If bSendPacket Then
          lSent = SendIBMPacket(objUSBPort, arrIBM, iTotalBytes, 1)
          lBytesSentTotal += 1
          lBytesSent += lSent
          lTotalSent -= lSent
          iTotalBytes = 0

          ' When a logo spans several packets, each following packet starts with the bytes &H1B
          ' &H2E. lBytesSent is lowered by 2 so those added bytes do not count toward the input
          ' length.
          If lTotalSent > 0 AndAlso i <> arrBytes.Length - 1 Then
            If bAsLogo Then
              arrIBM(0) = &H1B
              arrIBM(1) = &H2E
              lBytesSent -= 2
              iTotalBytes = 2
            End If
          End If
        End If
        ' The counter is not advanced after the last input byte, so iTotalBytes then equals the
        ' bytes still held, or 0 if the last byte completed a packet.
        If i <> arrBytes.Length - 1 Then
          iTotalBytes += 1
        End If
      Next

      ' A remainder of 245 bytes or fewer fits a 255-byte report 2 with its header. Larger
      ' remainders, such as the 468 above, use report 1.
      If iTotalBytes <> 0 Then
        If iTotalBytes <= 245 Then
          lSent = SendIBMPacket(objUSBPort, arrIBM, iTotalBytes, 2)
        Else
          lSent = SendIBMPacket(objUSBPort, arrIBM, iTotalBytes, 1)
        End If
        lBytesSentTotal += 1
        lBytesSent += lSent
        lTotalSent -= lSent
      End If

    Else
      SetProgressBarValue(ProgressBar1, 0)

      Dim iPacketNo As Integer = 0
      Dim bFinalPacket As Boolean = False

      ' Same slicing as SendLPTData, with the log file passed through to WritePortBytes.
      Do While lBytesSent < arrBytes.Length
        If lBytesToSend > arrBytes.Length - lBytesSent Then
          lBytesToSend = arrBytes.Length - lBytesSent
          bFinalPacket = True
        End If
        bDataSent = WritePortBytes(objUSBPort, arrBytes, lBytesSent, lBytesToSend, objConfig.PrinterDelay, _
                                       objPrinterRec.m_eHandShakeMethod, iPacketNo, bFinalPacket, objConfig.SendWholePacket, eLogFile)

        If bDataSent = False Then
          Exit Do
        End If
        iPacketNo += 1
        lBytesSent += lBytesToSend
        SetLabelText(lblStatus, "Sent Bytes " & lBytesSent & " Of " & arrBytes.Length)
        ' The bar shows the percentage written so far: 300 of 1200 bytes gives 25.
        SetProgressBarValue(ProgressBar1, CInt(((lBytesSent / arrBytes.Length) * 100)))
      Loop

    End If

    SendUSBData = lBytesSent

  End Function


End Class
