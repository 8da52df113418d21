' Sends each copy of a print job to a parallel, Windows or OPOS printer, which may be attached to
' this terminal or to another terminal on the network, and reads replies from devices byte by
' byte. Each Print method takes the same path: read the printer record, load its config with
' FindConfig, look up the owning terminal with cIRCFile.FindTerminal, and decide whether to print
' here or remotely. It then opens the port, either directly or through a cTCPClient2 connection to
' that terminal, builds each selected copy with PrintArray, sends it, and closes everything. The
' methods share object state through LastError, PrinterPaperStatus, NoOfCopies, OnlyPrintCopyNo,
' SendLogo and the per-printer logo-sent flag. The ReadPortBytes overloads collect incoming bytes
' until an expected count is reached or the device stays silent for three seconds.
Option Strict On

Imports System.Net.Sockets
Imports System.Drawing
Imports System.IO.Ports
Imports EposComms.cTCPClient2
Imports EposDatabase
Imports EposDatabase.cPrinters
Imports PosLink.mainModule


Partial Public Class cPrintDocument

#Region "Private Members"
#End Region

#Region "Print Comms"
    ''' <summary>
    ''' Prints the job on a parallel port and returns True only when the owning terminal was found,
    ''' the port opened with status OK and no local copy came up short. On True, LastError is empty;
    ''' on False it holds the reason. objThisEcr and objPrinterRec are dereferenced before any
    ''' check, so both must be non-null. The port lives either on this machine, where a cLPT object
    ''' is used, or on another terminal, where a cTCPClient2 session asks that terminal to open its
    ''' own port.
    ''' </summary>
    Private Function PrintLPT(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objPrinterRec As EposDatabase.cPrintersRec) As Boolean
        Dim sComPortName As String = String.Empty
        Dim eResult As EposComms.cTCPClient2.eComPortStatus
        Dim eModel As EposDatabase.cPrinters.eNumPrinterModels
        Dim eBackupMethod As cPrinters.eNumBackupMethod
        Dim iThisECR As Integer
        Dim iCommPort As Integer
        Dim fError As Boolean = False
        Dim iBytesSent As Integer = 0
        Dim iPrinters As Integer
        Dim szDest As String
        Dim iScanDataSize As Integer
        Dim objRemoteLPtPort As cLPT = Nothing
        Dim objPrinterOpen As Label = Nothing
        Dim objTCP As EposComms.cTCPClient2 = Nothing
        Dim iNewLocalPort As Integer
        Dim iLineNo As Integer
        Dim iPageNo As Integer
        Dim bOnlyPrintThisCopy As Boolean
        Dim iCopyNo As Integer
        Dim objSendToECR As cECRRec = Nothing
        Dim objCaller As EposComms.cTCPClient2 = Nothing
        '#####################################################################################################
        eModel = objPrinterRec.m_eModelNo
        ' A printer attached to ECR number zero or less never gets a lookup, so objSendToECR stays
        ' Nothing and the method ends in the "Not Found In IRC Network" branch.
        iThisECR = objPrinterRec.m_iAttachedToECR
        iCommPort = objPrinterRec.m_iCommPort
        eBackupMethod = objPrinterRec.m_eBackupMethod
        '#####################################################################################################
        'Here We Have To Check That We Can Load The Config For This Printer
        Dim objPrinterConfig As cPrinterConfig = FindConfig(eModel, objPrinterRec)
        '#####################################################################################################

        objSendToECR = Nothing
        'First We Need To Find The ECR (If Attached To ECR Number)
        If iThisECR > 0 Then
            ' The lookup result decides the whole method: a Nothing here fails the job even when
            ' the printer is attached to this terminal's own number.
            objSendToECR = EposDatabase.cIRCFile.FindTerminal(iThisECR, gblOptions.cThisECR)
        End If
        Dim bSendToThisComputer As Boolean = False
        ' Printing is local when the printer belongs to this terminal's number, or when the owning
        ' terminal has the same IP address. For example, if this is ECR 3 and the printer is
        ' attached to ECR 5, the job still prints locally when ECR 5's IPAddress equals this
        ' terminal's.
        If objThisEcr.EcrNo = iThisECR Then
            bSendToThisComputer = True
        End If
        If bSendToThisComputer = False Then
            If Not objSendToECR Is Nothing Then
                If objThisEcr.IPAddress = objSendToECR.IPAddress Then
                    bSendToThisComputer = True
                End If
            End If
        End If
        If Not objSendToECR Is Nothing Then
            Dim szPrinterOpen As String = String.Empty
            ' The device name is built from the record's comm-port number, so m_iCommPort 1 gives
            ' "LPT1:". Both the remote request and the error texts use this name.
            sComPortName = "LPT" & iCommPort & ":"
            'Now We Try To Open The Remote Printer Here
            objRemoteLPtPort = Nothing
            ' Only the local case creates a cLPT. From here on, a Nothing objRemoteLPtPort is what
            ' marks a job as remote: it selects the TCP open, the TCP send loop, the "Remote"
            ' wording of errors and the cleanup.
            If bSendToThisComputer = True Then
                objRemoteLPtPort = New cLPT
            End If
            If objRemoteLPtPort Is Nothing Then
                If Not objSendToECR Is Nothing Then
                    objTCP = New EposComms.cTCPClient2(szAppPath, objThisEcr)
                    ' For a remote job, the code connects to the owning terminal (passing 16000)
                    ' and asks it to open the named LPT port. The request carries the config's
                    ' buffer size, delay and whole-packet flag, the record's handshake method, the
                    ' status flag and the value 3. The remote reply supplies the error text,
                    ' status and paper status stored below.
                    If objTCP.Connect(objSendToECR, 16000) = True Then
                        Dim oResult As EposComms.cTCPClient2.cOpenPortResult = objTCP.OpenLPTPort(sComPortName, objPrinterConfig.SendBufferSize, 3, objPrinterRec.m_eHandShakeMethod, objPrinterConfig.PrinterDelay, objPrinterRec.GetPrinterStatus, objPrinterConfig.SendWholePacket)
                        'Store the results
                        Me.LastError = oResult.m_szError
                        eResult = oResult.m_eResult
                        ' The paper status comes back as the comms library's enum and is cast to
                        ' this class's eNumPrinterPaperStatus, so the two enums must keep matching
                        ' values.
                        Me.PrinterPaperStatus = CType(oResult.m_ePaperStatus, eNumPrinterPaperStatus)
                    End If
                Else
                    eResult = EposComms.cTCPClient2.eComPortStatus.NotInNetwork
                End If
            Else
                ' For a local job, the port is opened through this class's OpenLPTPort, with
                ' ComRetrys and the config's buffer size. Its result carries the same three values
                ' as the remote reply, so both paths store them the same way.
                Dim objResult As EposComms.cTCPClient2.cOpenPortResult = OpenLPTPort(objPrinterOpen, objRemoteLPtPort, objPrinterRec, ComRetrys, objPrinterConfig.SendBufferSize, objPrinterRec.GetPrinterStatus)
                'Store the results
                Me.LastError = objResult.m_szError
                eResult = objResult.m_eResult
                Me.PrinterPaperStatus = CType(objResult.m_ePaperStatus, eNumPrinterPaperStatus)
            End If
            '################################################################################################################
            'Here We Open The Port If We Are Sending To This Computer
            If eResult = EposComms.cTCPClient2.eComPortStatus.OK Then

                ' Nothing is written unless the open status is OK. Every other status falls
                ' through to the error-text branch, and any text already copied from the open
                ' result stays there.
                Dim buffer() As Byte
                If bSendToThisComputer = True Then
                    ' The graphic logo is sent only for a local job with SendLogo on and the
                    ' record not opting out. It is also sent only while LogoSentToPrinter is False
                    ' for this printer number. The flag is set before SendLogoToPrinter is called
                    ' and regardless of platform, so once it is set, later jobs skip the logo.
                    ' Only the eAT platform actually sends it.
                    If SendLogo = True Then
                        If objPrinterRec.m_bDontSendGraphicLogo = False Then
                            If Not objRemoteLPtPort Is Nothing Then
                                'We can only test this yet on a Local Printer, so not on a Remote one
                                If LogoSentToPrinter(objPrinterRec.m_lPrinterNo) = False Then
                                    SetLogoSentToPrinter(objPrinterRec.m_lPrinterNo, True)
                                    If objThisEcr.Platform = cECRRec.eNumPlatform.eAT Then
                                        ' Retrieve the logo to be printed 
                                        SendLogoToPrinter(szAppPath, objThisEcr, objPrinterRec, Nothing, Nothing, Nothing, Nothing, objRemoteLPtPort, Nothing, Nothing, Nothing, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If Not objRemoteLPtPort Is Nothing Then
                    ' Copies are numbered from 1 to NoOfCopies. When OnlyPrintCopyNo is above
                    ' zero, only the copy with that number is built and sent. For example,
                    ' NoOfCopies 3 with OnlyPrintCopyNo 2 prints copy 2 alone. OnlyPrintCopyNo 5
                    ' prints nothing and still returns True, and NoOfCopies 0 skips the loop.
                    For iPrinters = 1 To CInt(Me.NoOfCopies)
                        If Me.OnlyPrintCopyNo > 0 Then
                            If iPrinters = Me.OnlyPrintCopyNo Then
                                bOnlyPrintThisCopy = True
                            Else
                                bOnlyPrintThisCopy = False
                            End If
                        Else
                            bOnlyPrintThisCopy = True
                        End If

                        If bOnlyPrintThisCopy = True Then
                            ' PrintArray receives the copy number, so each copy's bytes can
                            ' differ. A Nothing buffer skips that copy without marking an error.
                            buffer = PrintArray(objPrinterRec, objPrinterConfig, SendLogo, iPrinters, True)

                            If Not buffer Is Nothing Then
                                'Now Send The Array Of Information
                                'Print Loop
                                Dim iBytesSent_LOCAL As Long = SendLPTData(objRemoteLPtPort, objPrinterConfig, buffer, objPrinterRec, Nothing, Nothing, False)

                                'Is The All The Bytes Sent
                                If iBytesSent_LOCAL <> buffer.Length Then
                                    Me.LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                                    fError = True
                                End If

                                '#################GETTING THE PRINTER STATUS FROM A COMMS PRINTER
                                If objPrinterRec.GetPrinterStatus Then
                                    ' When status reporting is on, the paper status is read back
                                    ' after each copy, so the value left in PrinterPaperStatus is
                                    ' the one from the last copy sent.
                                    PrinterPaperStatus = GetPaperStatusComms(objPrinterRec, objPrinterConfig, objRemoteLPtPort)
                                End If
                            End If
                        End If
                    Next
                Else
                    For iPrinters = 1 To CInt(Me.NoOfCopies)
                        If Me.OnlyPrintCopyNo > 0 Then
                            If iPrinters = Me.OnlyPrintCopyNo Then
                                bOnlyPrintThisCopy = True
                            Else
                                bOnlyPrintThisCopy = False
                            End If
                        Else
                            bOnlyPrintThisCopy = True
                        End If

                        If bOnlyPrintThisCopy = True Then
                            buffer = PrintArray(objPrinterRec, objPrinterConfig, SendLogo, iPrinters, True)

                            If Not buffer Is Nothing Then
                                ' Remote copies go out through SendAndReply with 60. Its return
                                ' value is not examined, so a remote job's result rests on the
                                ' connect and open steps alone.
                                objTCP.SendAndReply(buffer, 60)
                            End If
                        End If
                    Next
                    ' The remote port is closed before the connection is dropped in the cleanup
                    ' below.
                    objTCP.CloseLPTPort()
                End If
            Else
                ' The error text depends on the status and on whether a local port object exists.
                ' Statuses not listed here keep the text copied from the open result. Every non-OK
                ' status fails the method.
                If eResult = EposComms.cTCPClient2.eComPortStatus.OpenFailure Then
                    If objRemoteLPtPort Is Nothing Then
                        Me.LastError = "Failed To Open Remote: " & sComPortName & " " & szPrinterOpen
                    Else
                        Me.LastError = "Failed To Open Local: " & sComPortName & " " & szPrinterOpen
                    End If
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.PrinterNotReady Then
                    If objRemoteLPtPort Is Nothing Then
                        Me.LastError = "Remote Printer Not Ready: " & sComPortName & " " & szPrinterOpen
                    Else
                        Me.LastError = "Local Printer Not Ready: " & sComPortName
                    End If
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.NotInNetwork Then
                    Me.LastError = "Remote Terminal Not In Network"
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.NotInstalled Then
                    If objRemoteLPtPort Is Nothing Then
                        Me.LastError = "Remote: " & sComPortName & " Does Not Exist"
                    Else
                        Me.LastError = sComPortName & " Does Not Exist"
                    End If
                End If
                fError = True
            End If

            ' Cleanup runs on every path once the terminal was found, whether printing worked or
            ' not. It disconnects the TCP session and closes the local port, and clears each
            ' reference so it cannot be reused.
            If Not objTCP Is Nothing Then
                objTCP.Disconnect()
                objTCP = Nothing
            End If
            If Not objRemoteLPtPort Is Nothing Then
                objRemoteLPtPort.ClosePort()
                objRemoteLPtPort = Nothing
            End If
        Else
            Me.LastError = "Terminal: " & iThisECR & " Not Found In IRC Network"
            fError = True
        End If

        ' The open result's error text is copied into LastError even when the status is OK. This
        ' reset makes a True return always come with an empty LastError.
        If fError = False Then
            Me.LastError = String.Empty
        End If
        Return Not fError
    End Function

    ''' <summary>
    ''' Prints the job through a Windows printer named in the record, using the same lookup,
    ''' local-or-remote choice, copy selection, cleanup and result rules as PrintLPT. A local job
    ''' uses cWindowsPrinting and writes each copy in one call. A remote job sends the code page,
    ''' logo flag and printer number along with the open request. As in PrintLPT, objThisEcr and
    ''' objPrinterRec must be non-null, because objPrinterRec is read outside the guarded block.
    ''' </summary>
    Private Function PrintWindows(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objPrinterRec As EposDatabase.cPrintersRec) As Boolean
        Dim sComPortName As String = String.Empty
        Dim eResult As EposComms.cTCPClient2.eComPortStatus
        Dim eModel As EposDatabase.cPrinters.eNumPrinterModels
        Dim eBackupMethod As cPrinters.eNumBackupMethod
        Dim iThisECR As Integer
        Dim iCommPort As Integer
        Dim fError As Boolean = False
        Dim iBytesSent As Integer = 0
        Dim iPrinters As Integer
        Dim objWindowsPort As cWindowsPrinting
        Dim iLineNo As Long
        Dim iPageNo As Long
        Dim bOnlyPrintThisCopy As Boolean
        Dim iCopyNo As Integer
        Dim objPrinterOpen As Label = Nothing
        Dim objTCP As EposComms.cTCPClient2 = Nothing
        Dim iCodePage As Integer
        Dim iNewLocalPort As Integer
        Dim objSendToECR As cECRRec = Nothing
        Dim objCaller As EposComms.cTCPClient2 = Nothing
        '#####################################################################################################
        If Not objPrinterRec Is Nothing Then
            ' The record's code page is converted to an Integer for the remote open request. If
            ' the conversion throws, iCodePage keeps its default of 0.
            Try
                iCodePage = CInt(objPrinterRec.m_eCodePage)
            Catch ex As Exception

            End Try
        End If
        '#####################################################################################################
        eModel = objPrinterRec.m_eModelNo
        iThisECR = objPrinterRec.m_iAttachedToECR
        iCommPort = objPrinterRec.m_iCommPort
        eBackupMethod = objPrinterRec.m_eBackupMethod
        '#####################################################################################################
        'Here We Have To Check That We Can Load The Config For This Printer
        Dim objPrinterConfig As cPrinterConfig = FindConfig(eModel, objPrinterRec)
        '#####################################################################################################

        objSendToECR = Nothing
        'First We Need To Find The ECR (If Attached To ECR Number)
        If iThisECR > 0 Then
            ' A Nothing from the terminal lookup fails the job, even when the printer is attached
            ' to this terminal's own number.
            objSendToECR = EposDatabase.cIRCFile.FindTerminal(iThisECR, gblOptions.cThisECR)
        End If
        Dim bSendToThisComputer As Boolean = False
        ' The local test works as in PrintLPT: the printer counts as local if its terminal number
        ' matches this terminal's or the owning terminal's IP address matches this one.
        If objThisEcr.EcrNo = iThisECR Then
            bSendToThisComputer = True
        End If
        If bSendToThisComputer = False Then
            If Not objSendToECR Is Nothing Then
                If objThisEcr.IPAddress = objSendToECR.IPAddress Then
                    bSendToThisComputer = True
                End If
            End If
        End If
        If Not objSendToECR Is Nothing Then
            Dim szPrinterOpen As String = String.Empty

            ' The device name is the record's WindowsPort string, used as given rather than built
            ' from the comm-port number.
            sComPortName = objPrinterRec.WindowsPort

            'Now We Try To Open The Remote Printer Here
            objWindowsPort = Nothing
            ' Only the local case creates a cWindowsPrinting, and its being Nothing later selects
            ' the remote send loop, the "Remote" error texts and the TCP cleanup.
            If bSendToThisComputer = True Then
                objWindowsPort = New cWindowsPrinting
            End If
            If objWindowsPort Is Nothing Then
                If Not objSendToECR Is Nothing Then
                    objTCP = New EposComms.cTCPClient2(szAppPath, objThisEcr)
                    If objTCP.Connect(objSendToECR, 16000) = True Then
                        ' The remote open request carries SendLogo, the code page, the status flag
                        ' and the printer number, in addition to the buffer size, value 3,
                        ' handshake method, delay and whole-packet flag that the LPT request also
                        ' sends.
                        Dim oRes As EposComms.cTCPClient2.cOpenPortResult = objTCP.OpenWindowsPort(sComPortName, objPrinterConfig.SendBufferSize, 3, objPrinterRec.m_eHandShakeMethod, objPrinterConfig.PrinterDelay, SendLogo, iCodePage, objPrinterRec.GetPrinterStatus, objPrinterRec.m_lPrinterNo, objPrinterConfig.SendWholePacket)
                        'Store the results
                        Me.LastError = oRes.m_szError
                        eResult = oRes.m_eResult
                        Me.PrinterPaperStatus = CType(oRes.m_ePaperStatus, eNumPrinterPaperStatus)
                    End If
                Else
                    eResult = EposComms.cTCPClient2.eComPortStatus.NotInNetwork
                End If
            Else
                ' The local open takes ComRetrys and the status flag but no buffer size; the
                ' result's error, status and paper status are stored the same way as on the remote
                ' path.
                Dim objRes As EposComms.cTCPClient2.cOpenPortResult = OpenWindowsPort(objPrinterOpen, objWindowsPort, objPrinterRec, ComRetrys, objPrinterRec.GetPrinterStatus)
                'Store the results
                Me.LastError = objRes.m_szError
                eResult = objRes.m_eResult
                Me.PrinterPaperStatus = CType(objRes.m_ePaperStatus, eNumPrinterPaperStatus)
            End If
            '################################################################################################################
            'Here We Open The Port If We Are Sending To This Computer
            If eResult = EposComms.cTCPClient2.eComPortStatus.OK Then

                ' Sending starts only after an OK open. The logo block that follows is the same
                ' once-per-printer-number rule as in PrintLPT, applied to the Windows port object.
                Dim buffer() As Byte
                If bSendToThisComputer = True Then
                    If SendLogo = True Then
                        If objPrinterRec.m_bDontSendGraphicLogo = False Then
                            If Not objWindowsPort Is Nothing Then
                                ' We Can Only Test This On The Local Printer (Not On The Comms One)
                                If LogoSentToPrinter(objPrinterRec.m_lPrinterNo) = False Then
                                    SetLogoSentToPrinter(objPrinterRec.m_lPrinterNo, True)
                                    If objThisEcr.Platform = cECRRec.eNumPlatform.eAT Then
                                        ' Retrieve the logo to be printed 
                                        SendLogoToPrinter(szAppPath, objThisEcr, objPrinterRec, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, objWindowsPort, Nothing, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If Not objWindowsPort Is Nothing Then
                    ' The copy-selection loop follows PrintLPT's rule: a positive OnlyPrintCopyNo
                    ' sends only that copy, and a value matching no copy number prints nothing
                    ' without failing.
                    For iPrinters = 1 To CInt(Me.NoOfCopies)
                        If Me.OnlyPrintCopyNo > 0 Then
                            If iPrinters = Me.OnlyPrintCopyNo Then
                                bOnlyPrintThisCopy = True
                            Else
                                bOnlyPrintThisCopy = False
                            End If
                        Else
                            bOnlyPrintThisCopy = True
                        End If

                        If bOnlyPrintThisCopy = True Then
                            ' Each selected copy is built by PrintArray with its copy number. A
                            ' Nothing buffer is skipped silently.
                            buffer = PrintArray(objPrinterRec, objPrinterConfig, SendLogo, iPrinters, True)

                            If Not buffer Is Nothing Then
                                'Now Send The Array Of Information
                                Dim iBytesSentLocal As Long = 0
                                Dim iScanDataSize As Long = objPrinterConfig.SendBufferSize

                                'Print Loop
                                If SendLogo = True Then
                                    ' Inside the copy loop, the bitmap at szAppPath &
                                    ' "Images\PrinterLogo\Logo.bmp" goes out before every copy
                                    ' whenever SendLogo is on. This ignores both the logo-sent
                                    ' flag and the record's opt-out. szAppPath must end with a
                                    ' path separator for this path to resolve.
                                    objWindowsPort.SendLogo((szAppPath & "Images\PrinterLogo\Logo.bmp"))
                                End If
                                ' Write reports only success or failure, so a copy counts as fully
                                ' sent or not sent at all. A False return sets the error, and the
                                ' remaining copies are still attempted.
                                If objWindowsPort.Write(buffer, 0, buffer.Length) Then
                                    iBytesSentLocal = buffer.Length
                                End If

                                'Is The All The Bytes Sent
                                If iBytesSentLocal <> buffer.Length Then
                                    Me.LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                                    fError = True
                                End If
                            End If
                        End If
                    Next
                Else
                    For iPrinters = 1 To CInt(Me.NoOfCopies)
                        If Me.OnlyPrintCopyNo > 0 Then
                            If iPrinters = Me.OnlyPrintCopyNo Then
                                bOnlyPrintThisCopy = True
                            Else
                                bOnlyPrintThisCopy = False
                            End If
                        Else
                            bOnlyPrintThisCopy = True
                        End If

                        If bOnlyPrintThisCopy = True Then
                            buffer = PrintArray(objPrinterRec, objPrinterConfig, SendLogo, iPrinters, True)

                            If Not buffer Is Nothing Then
                                ' Remote copies go through SendAndReply with 60, and its return
                                ' value is not examined.
                                objTCP.SendAndReply(buffer, 60)
                            End If
                        End If
                    Next
                    ' The remote port is closed with CloseOPOSPort before the connection is
                    ' dropped.
                    objTCP.CloseOPOSPort()
                End If
            Else
                ' The error wording follows the same mapping as PrintLPT, with the port name from
                ' WindowsPort. Unlisted statuses keep the open result's text, and any non-OK
                ' status fails the job.
                If eResult = EposComms.cTCPClient2.eComPortStatus.OpenFailure Then
                    If objWindowsPort Is Nothing Then
                        Me.LastError = "Failed To Open Remote: " & sComPortName & " " & szPrinterOpen
                    Else
                        Me.LastError = "Failed To Open Local: " & sComPortName & " " & szPrinterOpen
                    End If
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.PrinterNotReady Then
                    If objWindowsPort Is Nothing Then
                        Me.LastError = "Remote Printer Not Ready: " & sComPortName & " " & szPrinterOpen
                    Else
                        Me.LastError = "Local Printer Not Ready: " & sComPortName
                    End If
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.NotInNetwork Then
                    Me.LastError = "Remote Terminal Not In Network"
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.NotInstalled Then
                    If objWindowsPort Is Nothing Then
                        Me.LastError = "Remote: " & sComPortName & " Does Not Exist"
                    Else
                        Me.LastError = sComPortName & " Does Not Exist"
                    End If
                End If
                fError = True
            End If

            ' The TCP session is disconnected and the local port closed on both success and
            ' failure, once the owning terminal was found.
            If Not objTCP Is Nothing Then
                objTCP.Disconnect()
                objTCP = Nothing
            End If
            If Not objWindowsPort Is Nothing Then
                objWindowsPort.ClosePort()
                objWindowsPort = Nothing
            End If
        Else
            Me.LastError = "Terminal: " & iThisECR & " Not Found In IRC Network"
            fError = True
        End If

        ' LastError is cleared on success so that a True return never carries leftover open-result
        ' text.
        If fError = False Then
            Me.LastError = String.Empty
        End If
        Return Not fError
    End Function

    ''' <summary>
    ''' Prints the job on an OPOS device named in the record, with the same lookup, local-or-remote
    ''' choice, copy selection, error mapping and cleanup as PrintLPT. A local job sends each copy
    ''' through cOpos.PrintNormal. A remote job passes the code page and logo flag with the open
    ''' request. objThisEcr and objPrinterRec must be non-null, because both are read outside any
    ''' null check.
    ''' </summary>
    Private Function PrintOPOS(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objPrinterRec As cPrintersRec) As Boolean
        Dim sComPortName As String = String.Empty
        Dim eResult As EposComms.cTCPClient2.eComPortStatus
        Dim eModel As EposDatabase.cPrinters.eNumPrinterModels
        Dim eBackupMethod As cPrinters.eNumBackupMethod
        Dim iThisECR As Integer
        Dim iCommPort As Integer
        Dim fError As Boolean = False
        Dim iBytesSent As Integer = 0
        Dim iPrinters As Integer
        Dim objOposPort As EposDatabase.cOpos
        Dim iLineNo As Long
        Dim iPageNo As Long
        Dim bOnlyPrintThisCopy As Boolean
        Dim iCopyNo As Integer
        Dim objPrinterOpen As Label = Nothing
        Dim objTCP As EposComms.cTCPClient2 = Nothing
        Dim iCodePage As Integer
        Dim iNewLocalPort As Integer
        Dim objSendToECR As cECRRec = Nothing
        Dim objCaller As EposComms.cTCPClient2 = Nothing
        '#####################################################################################################
        If Not objPrinterRec Is Nothing Then
            Try
                ' The code page is needed only for the remote open request. If the conversion
                ' throws, the value stays 0.
                iCodePage = CInt(objPrinterRec.m_eCodePage)
            Catch ex As Exception

            End Try
        End If
        '#####################################################################################################
        eModel = objPrinterRec.m_eModelNo
        iThisECR = objPrinterRec.m_iAttachedToECR
        iCommPort = objPrinterRec.m_iCommPort
        eBackupMethod = objPrinterRec.m_eBackupMethod
        '#####################################################################################################
        'Here We Have To Check That We Can Load The Config For This Printer
        Dim objPrinterConfig As cPrinterConfig = FindConfig(eModel, objPrinterRec)
        '#####################################################################################################

        objSendToECR = Nothing
        'First We Need To Find The ECR (If Attached To ECR Number)
        If iThisECR > 0 Then
            ' Without a terminal found here, the method goes straight to the "Not Found In IRC
            ' Network" failure.
            objSendToECR = EposDatabase.cIRCFile.FindTerminal(iThisECR, gblOptions.cThisECR)
        End If
        Dim bSendToThisComputer As Boolean = False
        ' The job is local when the printer belongs to this terminal's number or the owning
        ' terminal shares this terminal's IP address.
        If objThisEcr.EcrNo = iThisECR Then
            bSendToThisComputer = True
        End If
        If bSendToThisComputer = False Then
            If Not objSendToECR Is Nothing Then
                If objThisEcr.IPAddress = objSendToECR.IPAddress Then
                    bSendToThisComputer = True
                End If
            End If
        End If
        If Not objSendToECR Is Nothing Then
            Dim szPrinterOpen As String = String.Empty

            ' The device name is the record's OPOSPort string, used both in the remote request and
            ' in the error texts.
            sComPortName = objPrinterRec.OPOSPort

            'Now We Try To Open The Remote Printer Here
            objOposPort = Nothing
            If bSendToThisComputer = True Then
                ' Only a local job gets a cOpos object, and whether that object exists selects the
                ' open path, the send loop, the error wording and the cleanup.
                objOposPort = New cOpos
            End If
            If objOposPort Is Nothing Then
                If Not objSendToECR Is Nothing Then
                    objTCP = New EposComms.cTCPClient2(szAppPath, objThisEcr)
                    If objTCP.Connect(objSendToECR, 16000) = True Then
                        ' The remote OPOS open sends SendLogo and the code page but not the
                        ' printer number, unlike the Windows request.
                        Dim oRes As EposComms.cTCPClient2.cOpenPortResult = objTCP.OpenOPOSPort(sComPortName, objPrinterConfig.SendBufferSize, 3, objPrinterRec.m_eHandShakeMethod, objPrinterConfig.PrinterDelay, SendLogo, iCodePage, objPrinterRec.GetPrinterStatus, objPrinterConfig.SendWholePacket)
                        'Store the results
                        Me.LastError = oRes.m_szError
                        eResult = oRes.m_eResult
                        Me.PrinterPaperStatus = CType(oRes.m_ePaperStatus, eNumPrinterPaperStatus)
                    End If
                Else
                    eResult = EposComms.cTCPClient2.eComPortStatus.NotInNetwork
                End If
            Else
                ' The local OPOS open receives the whole config object, ComRetrys and the status
                ' flag. Its three result values are stored just as on the remote path.
                Dim objRes As EposComms.cTCPClient2.cOpenPortResult = OpenOposPort(objPrinterOpen, objOposPort, objPrinterRec, ComRetrys, objPrinterConfig, objPrinterRec.GetPrinterStatus)
                'Store the results
                Me.LastError = objRes.m_szError
                eResult = objRes.m_eResult
                Me.PrinterPaperStatus = CType(objRes.m_ePaperStatus, eNumPrinterPaperStatus)
            End If
            '################################################################################################################
            'Here We Open The Port If We Are Sending To This Computer
            If eResult = EposComms.cTCPClient2.eComPortStatus.OK Then

                Dim buffer() As Byte
                ' The logo is sent at most once per printer number, only for a local job on the
                ' eAT platform. The flag is set before the send, so it is set even when no logo
                ' goes out.
                If bSendToThisComputer = True Then
                    If SendLogo = True Then
                        If objPrinterRec.m_bDontSendGraphicLogo = False Then
                            ' We Can Only Test This On The Local Printer (Not On The Comms One)
                            If Not objOposPort Is Nothing Then
                                If LogoSentToPrinter(objPrinterRec.m_lPrinterNo) = False Then
                                    SetLogoSentToPrinter(objPrinterRec.m_lPrinterNo, True)
                                    If objThisEcr.Platform = cECRRec.eNumPlatform.eAT Then
                                        ' Retrieve the logo to be printed 
                                        SendLogoToPrinter(szAppPath, objThisEcr, objPrinterRec, Nothing, Nothing, Nothing, Nothing, Nothing, objOposPort, Nothing, Nothing, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If Not objOposPort Is Nothing Then
                    ' Copy selection matches the other Print methods: every copy from 1 to
                    ' NoOfCopies unless OnlyPrintCopyNo picks a single one.
                    For iPrinters = 1 To CInt(Me.NoOfCopies)
                        If Me.OnlyPrintCopyNo > 0 Then
                            If iPrinters = Me.OnlyPrintCopyNo Then
                                bOnlyPrintThisCopy = True
                            Else
                                bOnlyPrintThisCopy = False
                            End If
                        Else
                            bOnlyPrintThisCopy = True
                        End If

                        If bOnlyPrintThisCopy = True Then
                            buffer = PrintArray(objPrinterRec, objPrinterConfig, SendLogo, iPrinters, True)

                            If Not buffer Is Nothing Then
                                'Now Send The Array Of Information
                                Dim iBytesSentLocal As Long = 0
                                Dim iScanDataSize As Long = objPrinterConfig.SendBufferSize

                                'Print Loop
                                Dim objOposRes As EposDatabase.cOposRes = objOposPort.PrintNormal(buffer)

                                ' PrintNormal's m_bOK flag alone decides whether the whole buffer
                                ' counts as sent. A False sets the error, and printing continues
                                ' with the next copy.
                                If objOposRes.m_bOK Then
                                    iBytesSentLocal = buffer.Length
                                End If
                                'Is The All The Bytes Sent
                                If iBytesSentLocal <> buffer.Length Then
                                    Me.LastError = EposDatabase.cUsrTxt.Txt("Failed To Send All Data To Printer")
                                    fError = True
                                End If
                            End If
                        End If
                    Next
                Else
                    For iPrinters = 1 To CInt(Me.NoOfCopies)
                        If Me.OnlyPrintCopyNo > 0 Then
                            If iPrinters = Me.OnlyPrintCopyNo Then
                                bOnlyPrintThisCopy = True
                            Else
                                bOnlyPrintThisCopy = False
                            End If
                        Else
                            bOnlyPrintThisCopy = True
                        End If

                        If bOnlyPrintThisCopy = True Then
                            buffer = PrintArray(objPrinterRec, objPrinterConfig, SendLogo, iPrinters, True)

                            If Not buffer Is Nothing Then
                                ' Remote copies go through SendAndReply with 60, and its return
                                ' value does not affect the result.
                                objTCP.SendAndReply(buffer, 60)
                            End If
                        End If
                    Next
                    objTCP.CloseOPOSPort()
                End If
            Else
                ' The OPOS errors are worded the same way as in PrintLPT. Statuses not matched
                ' here keep the open result's text, and all non-OK statuses set fError.
                If eResult = EposComms.cTCPClient2.eComPortStatus.OpenFailure Then
                    If objOposPort Is Nothing Then
                        Me.LastError = "Failed To Open Remote: " & sComPortName & " " & szPrinterOpen
                    Else
                        Me.LastError = "Failed To Open Local: " & sComPortName & " " & szPrinterOpen
                    End If
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.PrinterNotReady Then
                    If objOposPort Is Nothing Then
                        Me.LastError = "Remote Printer Not Ready: " & sComPortName & " " & szPrinterOpen
                    Else
                        Me.LastError = "Local Printer Not Ready: " & sComPortName
                    End If
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.NotInNetwork Then
                    Me.LastError = "Remote Terminal Not In Network"
                ElseIf eResult = EposComms.cTCPClient2.eComPortStatus.NotInstalled Then
                    If objOposPort Is Nothing Then
                        Me.LastError = "Remote: " & sComPortName & " Does Not Exist"
                    Else
                        Me.LastError = sComPortName & " Does Not Exist"
                    End If
                End If
                fError = True
            End If

            ' Both the TCP session and the local OPOS object are released once the terminal was
            ' found, regardless of the outcome.
            If Not objTCP Is Nothing Then
                objTCP.Disconnect()
                objTCP = Nothing
            End If
            If Not objOposPort Is Nothing Then
                objOposPort.ClosePort()
                objOposPort = Nothing
            End If
        Else
            Me.LastError = "Terminal: " & iThisECR & " Not Found In IRC Network"
            fError = True
        End If

        ' LastError is emptied on success, since the open result's text was stored even when the
        ' status was OK.
        If fError = False Then
            Me.LastError = String.Empty
        End If
        Return Not fError
    End Function

    ''' <summary>
    ''' Collects bytes from a socket one at a time and returns them, or Nothing when the socket is
    ''' Nothing or no byte arrived. Each received byte moves the deadline 3 seconds ahead, so
    ''' reading stops after 3 seconds of silence, or earlier once iExpected is above zero and
    ''' reached. For example, with iExpected 4 and bytes arriving a second apart, it returns after
    ''' the fourth byte. If only two bytes arrive, it returns them about 3 seconds after the second.
    ''' </summary>
    Private Function ReadPortBytes(ByRef objPort As Socket, ByVal iExpected As Integer) As Byte()
        Dim buffer(0) As Byte
        Dim iReadInLast As Integer = 0
        Dim iTotalReadIn As Integer = 0
        Dim MWBuffer() As Byte = Nothing
        Dim iBytesSent As Integer
        Dim szDest As String
        Dim objStopTime As DateTime
        Dim iTotalBytesRead As Integer
        '##########################################################################################################################
        If Not objPort Is Nothing Then
            ' The deadline is checked only between Receive calls, so a call that blocks can hold
            ' the loop past it.
            objStopTime = Date.Now.AddSeconds(3)
            iTotalBytesRead = 0
            Do While Date.Now < objStopTime
                'Next Read In A Letter
                Try
                    ' A failed Receive is recorded as -1 and the loop keeps polling until the
                    ' deadline. A return of 0 likewise leaves the deadline where it is.
                    iReadInLast = objPort.Receive(buffer, 0, buffer.Length, SocketFlags.None)
                Catch ex As Exception
                    iReadInLast = -1
                End Try
                '#############################################################################################################################
                If iReadInLast > 0 Then
                    iTotalBytesRead += iReadInLast

                    ' The byte just read is handed to AddToArray together with MWBuffer, which is
                    ' the array this method returns.
                    AddToArray(buffer, MWBuffer)

                    objStopTime = Date.Now.AddSeconds(3)
                End If
                '#############################################################################################################################
                If iExpected > 0 Then
                    ' iExpected of zero or less turns off the count test, so only 3 seconds of
                    ' silence ends the read.
                    If iTotalBytesRead >= iExpected Then
                        Exit Do
                    End If
                End If
            Loop
        End If

        Return MWBuffer
    End Function

    ''' <summary>
    ''' The serial overload returns Nothing at once for a missing or closed port. Otherwise it reads
    ''' one byte per call, with the same 3-second silence deadline and optional expected count as
    ''' the socket version.
    ''' </summary>
    Private Function ReadPortBytes(ByRef objPort As SerialPort, ByVal iExpected As Integer) As Byte()
        Dim buffer(0) As Byte
        Dim iReadInLast As Integer = 0
        Dim iTotalReadIn As Integer = 0
        Dim MWBuffer() As Byte = Nothing
        Dim iBytesSent As Integer
        Dim szDest As String
        Dim objStopTime As DateTime
        Dim iTotalBytesRead As Integer
        '##########################################################################################################################
        If objPort Is Nothing Then Return Nothing
        If objPort.IsOpen = False Then Return Nothing
        objStopTime = Date.Now.AddSeconds(3)
        iTotalBytesRead = 0
        Do While Date.Now < objStopTime
            'Next Read In A Letter
            Try
                ' SerialPort.Read throws TimeoutException when its read timeout passes without
                ' data. The empty Catch swallows that, along with any other exception, so the loop
                ' keeps polling until the deadline.
                iReadInLast = objPort.Read(buffer, 0, buffer.Length)

                '#############################################################################################################################
                If iReadInLast > 0 Then
                    iTotalBytesRead += iReadInLast

                    AddToArray(buffer, MWBuffer)

                    ' Only a byte actually read pushes the deadline back, so a port that keeps
                    ' timing out ends the loop 3 seconds after its last byte.
                    objStopTime = Date.Now.AddSeconds(3)
                End If
                '#############################################################################################################################
                If iExpected > 0 Then
                    ' The count test sits inside the Try block, after the byte has been added, so
                    ' the method returns as soon as the total reaches iExpected.
                    If iTotalBytesRead >= iExpected Then
                        Exit Do
                    End If
                End If
            Catch ex As Exception

            End Try
        Loop


        Return MWBuffer

    End Function

    ''' <summary>
    ''' The USB overload follows the serial one: it returns Nothing for a missing or closed device,
    ''' reads one byte per call, restarts the 3-second deadline on each byte and stops early at
    ''' iExpected.
    ''' </summary>
    Private Function ReadPortBytes(ByRef objPort As EposDatabase.cUSB, ByVal iExpected As Integer) As Byte()
        Dim buffer(0) As Byte
        Dim iReadInLast As Integer = 0
        Dim iTotalReadIn As Integer = 0
        Dim MWBuffer() As Byte = Nothing
        Dim iBytesSent As Integer
        Dim szDest As String
        Dim objStopTime As DateTime
        Dim iTotalBytesRead As Integer
        '##########################################################################################################################
        If objPort Is Nothing Then Return Nothing
        If objPort.IsOpen = False Then Return Nothing
        objStopTime = Date.Now.AddSeconds(3)
        iTotalBytesRead = 0
        Do While Date.Now < objStopTime
            'Next Read In A Letter
            Try
                ' Exceptions from Read are ignored inside the loop, so the only ways out are the
                ' deadline and the expected count.
                iReadInLast = objPort.Read(buffer, 0, buffer.Length)
                '#############################################################################################################################
                If iReadInLast > 0 Then
                    iTotalBytesRead += iReadInLast

                    AddToArray(buffer, MWBuffer)

                    objStopTime = Date.Now.AddSeconds(3)
                End If
                '#############################################################################################################################
                If iExpected > 0 Then
                    If iTotalBytesRead >= iExpected Then
                        Exit Do
                    End If
                End If
            Catch ex As Exception

            End Try
        Loop
        Return MWBuffer
    End Function

    ''' <summary>
    ''' The parallel-port overload returns Nothing for a missing or closed port. Like the others, it
    ''' gathers bytes singly until iExpected is reached or 3 seconds pass with nothing received.
    ''' </summary>
    Private Function ReadPortBytes(ByRef objPort As cLPT, ByVal iExpected As Integer) As Byte()
        Dim buffer(0) As Byte
        Dim iReadInLast As Integer = 0
        Dim iTotalReadIn As Integer = 0
        Dim MWBuffer() As Byte = Nothing
        Dim iBytesSent As Integer
        Dim szDest As String
        Dim objStopTime As DateTime
        Dim iTotalBytesRead As Integer

        '##########################################################################################################################
        If objPort Is Nothing Then Return Nothing
        If objPort.IsOpen = False Then Return Nothing
        objStopTime = Date.Now.AddSeconds(3)
        iTotalBytesRead = 0
        Do While Date.Now < objStopTime
            'Next Read In A Letter
            Try
                ' Read's result is converted with CInt, as Option Strict On requires an explicit
                ' conversion here. An exception from the read or the conversion is swallowed, and
                ' the loop runs on until the deadline.
                iReadInLast = CInt(objPort.Read(buffer, 0, buffer.Length))
                '#############################################################################################################################
                If iReadInLast > 0 Then
                    iTotalBytesRead += iReadInLast

                    AddToArray(buffer, MWBuffer)

                    ' Each byte received restarts the 3-second wait, so a steady stream keeps the
                    ' loop alive until the expected count is met.
                    objStopTime = Date.Now.AddSeconds(3)
                End If
                '#############################################################################################################################
                If iExpected > 0 Then
                    If iTotalBytesRead >= iExpected Then
                        Exit Do
                    End If
                End If
            Catch ex As Exception

            End Try
        Loop
        Return MWBuffer
    End Function

#End Region

End Class
