Imports System.IO.Ports
Imports EposDatabase
Imports EposComms

Partial Public Class cPrintDocument

    ''' <summary>
    ''' How Print sends a document when a caller names it instead of a number of tries (the two
    ''' values are below any count): PrintOnThread_NoQuery prints on a thread and leaves a failure
    ''' unreported; DoNotPrint does not print on a thread, the document is sent at once, once.
    ''' </summary>
    Public Enum eHowToPrint
        PrintOnThread_NoQuery = -1
        DoNotPrint = -2
    End Enum

#Region "Properties"
    ''' <summary>Number of lines in the document.</summary>
    Public ReadOnly Property Lines() As Integer
        Get
            Return m_CollLines.Count
        End Get
    End Property

    ''' <summary>The receipt template the document is laid out with (0: none).</summary>
    Public Property TemplateNo() As Long
        Get
            Return m_lTemplateNo
        End Get
        Set(ByVal value As Long)
            m_lTemplateNo = value
        End Set
    End Property

    ''' <summary>Seconds a network printer has to accept the connection.</summary>
    Public Property TimeOutSeconds() As Integer
        Get
            Return m_iTimeOutSeconds
        End Get
        Set(ByVal value As Integer)
            m_iTimeOutSeconds = value
        End Set
    End Property

    ''' <summary>The backup the last Print sent the document to (None: its own printer).</summary>
    Public ReadOnly Property RedirectMethodUsed() As cPrinters.eNumBackupMethod
        Get
            Return m_eRedirectMethodUsed
        End Get
    End Property
#End Region

#Region "Printer configs"
    ''' <summary>
    ''' The layout of a printer model: the config for the record's label size, else the model's
    ''' receipt config, else the Unknown model's.
    ''' </summary>
    Public Function FindConfig(ByVal eModel As cPrinters.eNumPrinterModels, ByVal objPrinterRec As cPrintersRec) As cPrinterConfig
        Dim eLabelSize As cPrintersRec.eNumLabelSize = cPrintersRec.eNumLabelSize.None
        If objPrinterRec IsNot Nothing Then eLabelSize = objPrinterRec.LabelSize
        Dim objConfig As cPrinterConfig = FindConfigByKey(eModel.ToString & ":" & eLabelSize.ToString)
        If objConfig Is Nothing Then objConfig = FindConfigByKey(eModel.ToString & ":" & cPrintersRec.eNumLabelSize.None.ToString)
        If objConfig Is Nothing Then objConfig = FindConfigByKey(cPrinters.eNumPrinterModels.Unknown.ToString & ":" & cPrintersRec.eNumLabelSize.None.ToString)
        Return objConfig
    End Function

    Private Shared Function FindConfigByKey(ByVal szKey As String) As cPrinterConfig
        If m_CollModelConfig.Contains(szKey) Then Return CType(m_CollModelConfig.Item(szKey), cPrinterConfig)
        Return Nothing
    End Function
#End Region

#Region "Print"
    ''' <summary>
    ''' Sends the document to printer PrinterNo, trying iTrys times, at least once (or as an
    ''' eHowToPrint says).
    ''' When it fails and bAllowBackup is set, the printer's backup (the receipt printer or its
    ''' own backup printer) takes it, PrinterNo and RedirectMethodUsed then naming it. szError
    ''' gets LastError.
    ''' </summary>
    Public Function Print(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, Optional ByVal bAllowBackup As Boolean = True,
                          Optional ByRef szError As String = "", Optional ByVal iTrys As Integer = 1) As Boolean
        If iTrys = eHowToPrint.PrintOnThread_NoQuery Then Return StartPrintThread(szAppPath, objThisEcr, False)

        Dim objPrinterRec As cPrintersRec = New cPrinters().FindCache(CInt(m_lPrinterNo))
        If objPrinterRec Is Nothing Then
            LastError = cUsrTxt.Txt("Printer Not Found") & ": " & m_lPrinterNo
            szError = LastError
            Return False
        End If

        Dim bPrinted As Boolean = False
        For iTry As Integer = 1 To Math.Max(iTrys, 1)
            bPrinted = Print(szAppPath, objThisEcr, objPrinterRec, bAllowBackup)
            If bPrinted Then Exit For
        Next
        szError = LastError
        Return bPrinted
    End Function

    ''' <summary>
    ''' Sends the document once to the printer the record describes (which need not be saved),
    ''' through the port its comms type names.
    ''' </summary>
    Public Function Print(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objPrinterRec As cPrintersRec, ByVal bAllowBackup As Boolean) As Boolean
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        m_eRedirectMethodUsed = cPrinters.eNumBackupMethod.None

        Dim bPrinted As Boolean = PrintToPort(szAppPath, objThisEcr, objPrinterRec)
        If Not bPrinted AndAlso bAllowBackup Then
            Dim lBackupPrinterNo As Long = 0
            Select Case objPrinterRec.m_eBackupMethod
                Case cPrinters.eNumBackupMethod.eBackupToReceiptPrinter
                    lBackupPrinterNo = objThisEcr.ReceiptPrinter
                Case cPrinters.eNumBackupMethod.eBackupToSpecificPrinter
                    lBackupPrinterNo = objPrinterRec.m_iBackupPrinterNo
            End Select
            If lBackupPrinterNo > 0 AndAlso lBackupPrinterNo <> objPrinterRec.m_lPrinterNo Then
                Dim objBackupRec As cPrintersRec = New cPrinters().FindCache(CInt(lBackupPrinterNo))
                If objBackupRec IsNot Nothing Then
                    Dim szFirstError As String = LastError
                    If PrintToPort(szAppPath, objThisEcr, objBackupRec) Then
                        bPrinted = True
                        m_lPrinterNo = lBackupPrinterNo
                        m_eRedirectMethodUsed = objPrinterRec.m_eBackupMethod
                        cLog.Log(szAppPath, cLog.eLogType.eMessages, "Printer " & objPrinterRec.m_lPrinterNo & " Redirected To " & lBackupPrinterNo & ": " & szFirstError)
                    End If
                End If
            End If
        End If
        If bPrinted Then m_iPrintCount += 1
        Return bPrinted
    End Function

    Private Function PrintToPort(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objPrinterRec As cPrintersRec) As Boolean
        SyncLock m_objPrintLock
            Select Case objPrinterRec.m_eCommsType
                Case cPrinters.eNumCommsType.eComm_Com
                    Return PrintSerial(szAppPath, objThisEcr, objPrinterRec)
                Case cPrinters.eNumCommsType.USB
                    Return PrintUSB(szAppPath, objThisEcr, objPrinterRec)
                Case cPrinters.eNumCommsType.TCPIP
                    Return PrintTCP(szAppPath, objThisEcr, objPrinterRec)
                Case cPrinters.eNumCommsType.LPT
                    Return PrintLPT(szAppPath, objThisEcr, objPrinterRec)
                Case cPrinters.eNumCommsType.OPOS
                    Return PrintOPOS(szAppPath, objThisEcr, objPrinterRec)
                Case cPrinters.eNumCommsType.WINDOWS
                    Return PrintWindows(szAppPath, objThisEcr, objPrinterRec)
                Case Else
                    LastError = cUsrTxt.Txt("Printer Comms Type Not Supported") & ": " & objPrinterRec.m_eCommsType.ToString
                    Return False
            End Select
        End SyncLock
    End Function

    ''' <summary>
    ''' Prints on a thread and returns at once (False when the document has no lines). A failed
    ''' print goes to cPrinterErrors, which asks the user to retry, redirect or cancel.
    ''' </summary>
    Public Function PrintOnThread(ByVal szAppPath As String, ByVal objThisEcr As cECRRec) As Boolean
        Return StartPrintThread(szAppPath, objThisEcr, True)
    End Function

    Private Function StartPrintThread(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal bReportError As Boolean) As Boolean
        If Lines = 0 Then Return False
        Dim objThread As New Threading.Thread(
            Sub()
                Dim szError As String = String.Empty
                If Not Print(szAppPath, objThisEcr, True, szError, 1) AndAlso bReportError Then
                    cPrinterErrors.AddErrorDocument(Me)
                End If
            End Sub)
        objThread.IsBackground = True
        objThread.Name = "PrintOnThread " & DocDesc
        objThread.Start()
        Return True
    End Function

    ''' <summary>
    ''' Prints the voucher document on the voucher printer with the file's printer commands sent
    ''' first, each as a raw line.
    ''' </summary>
    Public Function PrintGarlarexVouchers(ByVal szAppPath As String, ByVal arrPrintCommands As ArrayList, ByVal objThisEcr As cECRRec,
                                          ByRef szError As String, ByVal bOnThread As Boolean) As Boolean
        m_arrGarlarexVouchersLines = arrPrintCommands
        If arrPrintCommands IsNot Nothing Then
            For i As Integer = arrPrintCommands.Count - 1 To 0 Step -1
                Dim objLine As New cPrintDocLine
                objLine.AddRawDataLine(CStr(arrPrintCommands(i)))
                InsertPrintDocLine(0, objLine)
            Next
        End If
        If bOnThread Then Return PrintOnThread(szAppPath, objThisEcr)
        Return Print(szAppPath, objThisEcr, False, szError, 1)
    End Function

    ''' <summary>
    ''' Kicks the drawer wired to the printer: the pulse command (ESC p) as the only line, with no
    ''' feed or cut.
    ''' </summary>
    Public Function FireCashDrawer(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objPrinterRec As cPrintersRec) As Boolean
        Dim objLine As New cPrintDocLine
        objLine.AddByteArray(New Byte() {27, 112, 48, 50, 200}, cPrintDocLine.enumJustify.eLeft, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
        m_CollLines.Clear()
        AddPrintDocLine(objLine)
        PrinterNo = objPrinterRec.m_lPrinterNo
        DocDesc = "CashDrawer"
        SendLogo = False
        WantFeedAndCut = False
        Return Print(szAppPath, objThisEcr, objPrinterRec, False)
    End Function
#End Region

#Region "Preview and journal"
    ''' <summary>Shows the document's lines in a report view laid out as its printer lays them out.</summary>
    Public Sub Preview(ByVal objReportView As CustomControl.ReportView, ByVal iFontSize As Integer, ByVal iSingleCharWidth As Single)
        Dim objPrinterRec As cPrintersRec = New cPrinters().FindCache(CInt(m_lPrinterNo))
        Dim objConfig As cPrinterConfig
        If objPrinterRec Is Nothing Then
            objConfig = FindConfig(cPrinters.eNumPrinterModels.eJournal, Nothing)
        Else
            objConfig = FindConfig(objPrinterRec.m_eModelNo, objPrinterRec)
        End If
        objReportView.ClearReport()
        For Each objLine As cPrintDocLine In m_CollLines
            objLine.PreviewLine(objReportView, objConfig, iFontSize, iSingleCharWidth, WeightString)
        Next
        objReportView.SafeInvalidate()
    End Sub

    ''' <summary>Writes the document's lines to the journal as one report entry of this terminal.</summary>
    Public Sub SaveReportToJournal(ByVal objCurrentClerk As cClerkRec)
        Dim arrLines As New ArrayList
        Dim iLineNo As Integer = 1
        For Each objLine As cPrintDocLine In m_CollLines
            arrLines.Add(objLine.JournalLine(iLineNo))
        Next
        cJournalFile.AddJournalEntryArray(gblOptions.szAppPath, arrLines, cTransaction.eManualJournalTypes.Report,
                                          gblOptions.cThisECR, objCurrentClerk, True, Nothing, 0, 0)
    End Sub
#End Region

#Region "Sending helpers"
    Private Sub SetLabelText(ByVal objControl As Label, ByVal szText As String)
        If objControl Is Nothing Then Exit Sub
        If objControl.InvokeRequired Then
            objControl.Invoke(New DelegateSetLabelText(AddressOf SetLabelText), New Object() {objControl, szText})
        Else
            objControl.Text = szText
            objControl.Refresh()
        End If
    End Sub

    Private Sub SetProgressBarValue(ByVal objControl As ProgressBar, ByVal iVal As Integer)
        If objControl Is Nothing Then Exit Sub
        If objControl.InvokeRequired Then
            objControl.Invoke(New DelegateSetProgressBarValue(AddressOf SetProgressBarValue), New Object() {objControl, iVal})
        Else
            objControl.Value = Math.Max(objControl.Minimum, Math.Min(objControl.Maximum, iVal))
        End If
    End Sub

    ''' <summary>
    ''' Sends bytes to a serial printer: through the terminal it is attached to when a client is
    ''' given, else in SendBufferSize blocks to the local port. bError is set when a block fails.
    ''' </summary>
    Private Sub SendSerialData(ByVal objSendTCPClient As cTCPClient2, ByVal objSerialPort As SerialPort, ByVal objConfig As cPrinterConfig,
                               ByVal arrBytes() As Byte, ByVal objPrinterRec As cPrintersRec, ByVal lblStatus As Label,
                               ByRef ProgressBar1 As ProgressBar, ByRef bError As Boolean)
        If arrBytes Is Nothing OrElse arrBytes.Length = 0 Then Exit Sub
        If objSendTCPClient IsNot Nothing Then
            objSendTCPClient.SendAndReply(arrBytes, 0)
            Exit Sub
        End If
        Dim iSent As Integer = 0
        SetProgressBarValue(ProgressBar1, 0)
        Do While iSent < arrBytes.Length
            Dim iBlock As Integer = Math.Min(Math.Max(objConfig.SendBufferSize, 1), arrBytes.Length - iSent)
            If Not WritePortBytes(objSerialPort, arrBytes, iSent, iBlock, objConfig.PrinterDelay, objPrinterRec.m_eHandShakeMethod, objConfig.SendWholePacket) Then
                LastError = cUsrTxt.Txt("Failed To Send All Data To Printer")
                bError = True
                Exit Do
            End If
            iSent += iBlock
            SetProgressBarValue(ProgressBar1, CInt(iSent / arrBytes.Length * 100))
        Loop
    End Sub

    ''' <summary>As SendSerialData, to a Windows printer.</summary>
    Private Sub SendWindowsPrinterData(ByVal objSendTCPClient As cTCPClient2, ByVal objWindowsPort As cWindowsPrinting, ByVal objConfig As cPrinterConfig,
                                       ByVal arrBytes() As Byte, ByVal objPrinterRec As cPrintersRec, ByVal lblStatus As Label,
                                       ByRef ProgressBar1 As ProgressBar, ByRef bError As Boolean)
        If arrBytes Is Nothing OrElse arrBytes.Length = 0 Then Exit Sub
        If objSendTCPClient IsNot Nothing Then
            objSendTCPClient.SendAndReply(arrBytes, 0)
            Exit Sub
        End If
        Dim iSent As Integer = 0
        SetProgressBarValue(ProgressBar1, 0)
        Do While iSent < arrBytes.Length
            Dim iBlock As Integer = Math.Min(Math.Max(objConfig.SendBufferSize, 1), arrBytes.Length - iSent)
            If Not WritePortBytes(objWindowsPort, arrBytes, iSent, iBlock, objConfig.PrinterDelay, objPrinterRec.m_eHandShakeMethod, objConfig.SendWholePacket) Then
                LastError = cUsrTxt.Txt("Failed To Send All Data To Printer")
                bError = True
                Exit Do
            End If
            iSent += iBlock
            SetProgressBarValue(ProgressBar1, CInt(iSent / arrBytes.Length * 100))
        Loop
    End Sub
#End Region

End Class
