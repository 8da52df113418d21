' Edits one printer record, whose key is a PrinterNo equal to the form's current offset, and lets
' the user test-print or change a serial printer's baud rate from the screen. LoadRecord fills the
' controls from the shared recordset, or with starting values for an unused number. SaveThisScreen
' writes the controls back, and the OK, delete and copy events route to SaveRecord, DeleteRecord
' and SaveThisScreen with a new key. InitCommsView rearranges the connection group so only the
' controls for the chosen comms type show. The test print and baud tools read the unsaved control
' values directly, so they act on what is on screen rather than what is stored.
Imports PosLink
Imports EposDatabase

Namespace Global.PosLink
Public Class frmPrinterNetwork

    ''' <summary>
    ''' One recordset serves load, save, delete, the copy check and the backup printer list.
    ''' LoadRecord, SaveThisScreen and the copy check each close it when they are done, so no row
    ''' stays positioned between calls.
    ''' </summary>
    Private m_rstPrintNetwork As New cPrinters

    ''' <summary>
    ''' Hides the type-specific connection controls, then shows and stacks the rows for the selected
    ''' comms type. Rows start 20 from the top of GrpSerial and move down by one label height plus 2
    ''' each time, so a 13-pixel label puts rows at 20, 35 and 50. The handshake row is always added
    ''' after the rows for the type.
    ''' </summary>
    Private Sub InitCommsView()
        Dim eCommsType As cPrinters.eNumCommsType
        Dim lOffset As Integer = 20

        eCommsType = CType(comCommsType.SelectedItemData, cPrinters.eNumCommsType)


        Dim lTxx As Integer = lblOnTerminal.Height + 2

        ' lblOnTerminal and lblHandShake are not hidden here because each of the six cases
        ' repositions lblOnTerminal, and the handshake row is shown for every type.
        txtIPAddress.Visible = False
        btnSearch.Visible = False

        comOnEcr.Visible = False
        lblComPort.Visible = False
        lblBaudRate.Visible = False

        comCommPort.Visible = False
        comBaudRate.Visible = False

        comUSBPort.Visible = False

        lblBaudRate.Visible = False

        comOPOSPort.Visible = False
        comWindowsPort.Visible = False
        btnSetBaud.Visible = False

        Select Case eCommsType

            ' Only the address row and the search button appear, so no terminal selector is shown.
            ' The search button gets no row of its own and keeps its designer position.
            Case cPrinters.eNumCommsType.TCPIP
                GrpSerial.Text = "TCP IP Settings"

                ' allow scanning of local network for printers.
                lblOnTerminal.Text = "IP Address:"
                lblOnTerminal.Top = lOffset
                lblOnTerminal.Visible = True
                txtIPAddress.Top = lOffset
                txtIPAddress.Visible = True
                lOffset = lOffset + lTxx
                btnSearch.Visible = True


            Case cPrinters.eNumCommsType.SERIAL
                GrpSerial.Text = "Serial Settings"
                btnSetBaud.Visible = True
                ' comCommPort serves both the serial and LPT layouts, so it is refilled with COM
                ' entries here and with LPT entries in the LPT branch. The set-baud button appears
                ' only for serial.
                comCommPort.InitComPorts("NONE")

                lblOnTerminal.Text = "On Terminal:"
                lblOnTerminal.Top = lOffset
                lblOnTerminal.Visible = True
                comOnEcr.Top = lOffset
                comOnEcr.Visible = True
                lOffset = lOffset + lTxx

                lblComPort.Text = "COM Port:"
                lblComPort.Top = lOffset
                lblComPort.Visible = True
                comCommPort.Top = lOffset
                comCommPort.Visible = True
                lOffset = lOffset + lTxx

                lblBaudRate.Text = "Baud Rate:"
                lblBaudRate.Top = lOffset
                lblBaudRate.Visible = True
                comBaudRate.Top = lOffset
                comBaudRate.Visible = True
                lOffset = lOffset + lTxx

            Case cPrinters.eNumCommsType.USB
                GrpSerial.Text = "USB Settings"

                lblOnTerminal.Text = "On Terminal:"
                lblOnTerminal.Top = lOffset
                lblOnTerminal.Visible = True
                comOnEcr.Top = lOffset
                comOnEcr.Visible = True
                lOffset = lOffset + lTxx

                ' USB has its own port combo but borrows lblComPort as its caption.
                lblComPort.Text = "USB Port:"
                lblComPort.Top = lOffset
                lblComPort.Visible = True
                comUSBPort.Top = lOffset
                comUSBPort.Visible = True
                lOffset = lOffset + lTxx

            Case cPrinters.eNumCommsType.LPT
                GrpSerial.Text = "LPT Settings"
                comCommPort.InitLPTPorts()
                lblOnTerminal.Text = "On Terminal:"
                lblOnTerminal.Top = lOffset
                lblOnTerminal.Visible = True
                comOnEcr.Top = lOffset
                comOnEcr.Visible = True
                lOffset = lOffset + lTxx

                lblComPort.Text = "LPT Port:"
                lblComPort.Top = lOffset
                lblComPort.Visible = True
                comCommPort.Top = lOffset
                comCommPort.Visible = True
                lOffset = lOffset + lTxx

            ' For OPOS and Windows the labels swap roles: lblComPort captions the terminal row,
            ' and lblOnTerminal captions the device or printer row beneath it.
            Case cPrinters.eNumCommsType.OPOS
                GrpSerial.Text = "OPOS Settings"
                lblComPort.Text = "On Terminal:"
                lblComPort.Top = lOffset
                lblComPort.Visible = True
                comOnEcr.Top = lOffset
                comOnEcr.Visible = True
                lOffset = lOffset + lTxx

                lblOnTerminal.Text = "Device ID:"
                comOPOSPort.Top = lOffset
                lblOnTerminal.Top = lOffset
                lblOnTerminal.Visible = True
                comOPOSPort.Visible = True
                lOffset = lOffset + lTxx

            Case cPrinters.eNumCommsType.WINDOWS
                GrpSerial.Text = "Windows Settings"
                lblComPort.Text = "On Terminal:"
                lblComPort.Top = lOffset
                lblComPort.Visible = True
                comOnEcr.Top = lOffset
                comOnEcr.Visible = True
                lOffset = lOffset + lTxx

                lblOnTerminal.Text = "Printer:"
                comWindowsPort.Top = lOffset
                lblOnTerminal.Top = lOffset
                lblOnTerminal.Visible = True
                comWindowsPort.Visible = True
                lOffset = lOffset + lTxx

        End Select

        ' The handshake row lands directly below whatever the selected type stacked, because
        ' lOffset has been advanced once per row.
        lblHandShake.Text = "Handshake:"
        lblHandShake.Top = lOffset
        lblHandShake.Visible = True
        comHandshake.Top = lOffset
        comHandshake.Visible = True
        lOffset = lOffset + lTxx

    End Sub

    Private Sub comCommsType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comCommsType.SelectedIndexChanged
        InitCommsView()
    End Sub

    ''' <summary>
    ''' Opens the IP selection dialog modally, passing txtIPAddress, port 9100 and the printer test
    ''' type. Nothing is read back here, so any result can only reach this form through the text box
    ''' passed in. The dialog is disposed as soon as it closes.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim frmTemp As New frmIPSelect(txtIPAddress, 9100, frmIPSelect.eTestPrintType.ePrinter)
        frmTemp.ShowDialog(Me)
        frmTemp.Dispose()
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first so the controls exist before they are filled. The comms
    ''' type combo is filled before the first InitCommsView, so the initial layout matches its
    ''' initial selection.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' A separate cPrinters instance fills the lookup combos, while m_rstPrintNetwork is kept
        ' for record access and the backup printer list.
        Dim objPrinters As New cPrinters

        COPYButtonVisible = True

        ' Add any initialization after the InitializeComponent() call.
        objPrinters.InitFlagDescriptions("PrinterFlags1", FlagsControl1)
        objPrinters.InitPrinterModels(comPrintModel)
        comCommPort.InitComPorts("NONE")
        comBaudRate.InitBaudRates()
        cPrinters.InitCommsType(comCommsType)
        cPrinters.InitBackupType(comBackupType)
        cPrinters.InitLabelSize(comLabelSize)
        objPrinters.InitCodePageCombo(comCodePage)
        objPrinters.InitHandshakeCombo(comHandshake)
        objPrinters.InitPrinterTypeCombo(comPrinterType)
        Dim objIRC As New EposDatabase.cIRCFile
        objIRC.InitCombo(comOnEcr, mainModule.gblOptions.cThisECR)

        ' GrpSerial is pinned to a fixed position, so the rows InitCommsView stacks from its top
        ' land in a known place.
        GrpSerial.Top = 154
        GrpSerial.Left = 12

        ' Backup printer choices come from the printer table itself, with "<<NONE>>" passed as the
        ' text for no backup.
        m_rstPrintNetwork.InitCombo(comBackupPrinter, "<<NONE>>")

        InitCommsView()

        ' The OPOS and Windows device lists are filled after the layout pass. InitCommsView only
        ' moves and shows these combos, so their contents do not affect the layout.
        cOpos.FillCombo(cOpos.cOposDevice.eOposDeviceType.ePrinter, comOPOSPort)
        cWindowsPrinting.FillCombo(Me.comWindowsPort)


    End Sub

    ''' <summary>
    ''' Removes every row whose PrinterNo equals the current offset. The cached copy is dropped even
    ''' if the delete reported failure, and only the delete result is returned.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Dim bOK As Boolean

        bOK = m_rstPrintNetwork.DeleteALL("PrinterNo = " & m_lCurrentOffset)
        m_rstPrintNetwork.RemoveCacheRec(m_lCurrentOffset)

        DeleteRecord = bOK
    End Function

    ''' <summary>
    ''' Writes all controls to the row keyed by lOffset. An existing row is edited; otherwise a new
    ''' row is added and its key is set first. lOffset differs from m_lCurrentOffset only when
    ''' copying. The recordset is closed after Update whether or not Update succeeded, and Update's
    ''' result is returned.
    ''' </summary>
    Private Function SaveThisScreen(ByVal lOffset As Long) As Boolean

        Dim bOK As Boolean
        If (m_rstPrintNetwork.Find("PrinterNo = " & lOffset, False)) Then
            m_rstPrintNetwork.Edit()
        Else
            m_rstPrintNetwork.AddNew()
            m_rstPrintNetwork.SetFields("PrinterNo", lOffset)
        End If
        ' Every occurrence of the current offset's digits in the description becomes the target
        ' offset. Copying "Printer 3" from offset 3 to offset 8 therefore saves "Printer 8". On a
        ' plain save both numbers match and the text is unchanged.
        Dim szDescription As String = txtDescription.Text
        szDescription = szDescription.Replace(m_lCurrentOffset.ToString, lOffset.ToString)
        m_rstPrintNetwork.SetFields("Description", szDescription)

        ' Every field is written whatever the comms type, so controls hidden by InitCommsView
        ' still save whatever they hold.
        m_rstPrintNetwork.SetFields("IPAddress", txtIPAddress.Text)

        m_rstPrintNetwork.SetFields("ModelNo", comPrintModel.SelectedItemData)
        m_rstPrintNetwork.SetFields("CommsType", comCommsType.SelectedItemData)
        m_rstPrintNetwork.SetFields("AttachedToECR", comOnEcr.SelectedItemData)
        m_rstPrintNetwork.SetFields("CommPort", comCommPort.SelectedItemData)
        m_rstPrintNetwork.SetFields("BaudRate", comBaudRate.SelectedItemData)
        m_rstPrintNetwork.SetFields("BackupMethod", comBackupType.SelectedItemData)
        m_rstPrintNetwork.SetFields("BackupPrinterNo", comBackupPrinter.SelectedItemData)
        m_rstPrintNetwork.SetFields("PrinterFlags1", FlagsControl1.Flag)
        m_rstPrintNetwork.SetFields("USBPortNo", comUSBPort.SelectedItemData)
        m_rstPrintNetwork.SetFields("FeedLines", txtLineFeeds.LongValue)
        m_rstPrintNetwork.SetFields("CodePageOption", comCodePage.SelectedItemData)
        m_rstPrintNetwork.SetFields("LabelSize", comLabelSize.SelectedItemData)
        m_rstPrintNetwork.SetFields("HandShake", comHandshake.SelectedItemData)
        m_rstPrintNetwork.SetFields("PrinterType", comPrinterType.SelectedItemData)
        m_rstPrintNetwork.SetFields("TimeOut", txtTimeOutSeconds.LongValue)
        m_rstPrintNetwork.SetFields("OPOSPort", comOPOSPort.SelectedItemData)
        m_rstPrintNetwork.SetFields("WindowsPort", comWindowsPort.SelectedItemData)
        bOK = m_rstPrintNetwork.Update
        m_rstPrintNetwork.Close()

        SaveThisScreen = bOK
    End Function

    ''' <summary>
    ''' Saves to the current offset, so the description replacement in SaveThisScreen changes
    ''' nothing.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean

        SaveRecord = SaveThisScreen(m_lCurrentOffset)

    End Function

    ''' <summary>
    ''' Makes lOffset the current record and shows it in txtOffset. It then fills the controls from
    ''' the matching row, or with starting values when no row exists. It returns True in both cases
    ''' and closes the recordset afterwards.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        ' The USB port list is rebuilt on every load, before any stored USB port is selected, so
        ' the stored value is looked up in a fresh list.
        Dim cUSB As New cUSBPortMappings
        cUSB.InitCombo(comUSBPort)

        ' These defaults are set before the lookup. For a new number only the 3-second timeout is
        ' kept as set here, because the else branch sets the other four again.
        comCodePage.SelectedItemData = 0
        comLabelSize.SelectedItemData = 0
        comHandshake.SelectedItemData = 0
        comPrinterType.SelectedItemData = 0
        txtTimeOutSeconds.Text = "3"
        If (m_rstPrintNetwork.Find("PrinterNo = " & m_lCurrentOffset, False)) Then
            txtDescription.Text = m_rstPrintNetwork.StringValue("Description")

            txtIPAddress.Text = m_rstPrintNetwork.StringValue("IPAddress")

            comPrintModel.SelectedItemData = m_rstPrintNetwork.Fields("ModelNo")
            comCommsType.SelectedItemData = m_rstPrintNetwork.Fields("CommsType")
            comOnEcr.SelectedItemData = m_rstPrintNetwork.LongValue("AttachedToECR")

            comOPOSPort.SelectedItemData = m_rstPrintNetwork.StringValue("OPOSPort")
            comWindowsPort.SelectedItemData = m_rstPrintNetwork.StringValue("WindowsPort")


            ' The stored terminal number may have no entry in comOnEcr, which leaves the selection
            ' empty. In that case a "Terminal N" item carrying that number is added and selected.
            ' Without this, the next save would write the empty selection and lose the attachment.
            If comOnEcr.SelectedItemData Is Nothing AndAlso m_rstPrintNetwork.LongValue("AttachedToECR") > 0 Then
                Dim comboItem As New CustomControl.ComboBoxExItem()
                comboItem.SetItem(1, m_rstPrintNetwork.LongValue("AttachedToECR"))
                comboItem.SetItem(2, "Terminal " & m_rstPrintNetwork.LongValue("AttachedToECR"))
                comboItem.ItemData = m_rstPrintNetwork.LongValue("AttachedToECR")
                comOnEcr.Items.Add(comboItem)
                comOnEcr.SelectedItemData = m_rstPrintNetwork.LongValue("AttachedToECR")
            End If

            comCommPort.SelectedItemData = m_rstPrintNetwork.Fields("CommPort")
            comBaudRate.SelectedItemData = m_rstPrintNetwork.Fields("BaudRate")
            comBackupType.SelectedItemData = m_rstPrintNetwork.Fields("BackupMethod")

            comBackupPrinter.SelectedItemData = m_rstPrintNetwork.Fields("BackupPrinterNo")

            ' PrinterFlags1 is held as one number, which FlagsControl1 shows as separate options.
            FlagsControl1.Flag = m_rstPrintNetwork.Fields("PrinterFlags1")

            txtLineFeeds.Text = m_rstPrintNetwork.Fields("FeedLines")

            txtTimeOutSeconds.Text = m_rstPrintNetwork.IntValue("TimeOut")
            comCodePage.SelectedItemData = m_rstPrintNetwork.IntValue("CodePageOption")
            comLabelSize.SelectedItemData = m_rstPrintNetwork.IntValue("LabelSize")
            comHandshake.SelectedItemData = m_rstPrintNetwork.IntValue("HandShake")
            comPrinterType.SelectedItemData = m_rstPrintNetwork.IntValue("PrinterType")
            comUSBPort.SelectedItemData = m_rstPrintNetwork.IntValue("USBPortNo")

        Else
            ' There is no row for this number yet, so delete is hidden. The screen is seeded with
            ' starting values, including this terminal's own ECR number as the attached terminal.
            DELETEButtonVisible = False
            txtLineFeeds.Text = "0"
            comHandshake.SelectedItemData = cPrinters.eHandShake.AutoSense

            comPrinterType.SelectedItemData = cPrintersRec.eNumPrinterType.FiscalPrinter

            comPrintModel.SelectedItemData = cPrinters.eNumPrinterModels.FPP7
            comCommsType.SelectedItemData = 2
            comOnEcr.SelectedItemData = mainModule.gblOptions.cThisECR.EcrNo
            comCommPort.SelectedItemData = 1
            comBaudRate.SelectedItemData = 115200
            comCodePage.SelectedItemData = CType(0, cPrinters.eCodePageOption)
            comLabelSize.SelectedItemData = 0
            comBackupType.SelectedItemData = 1
            comPrinterType.SelectedItemData = 1
            FlagsControl1.Flag = 16
        End If

        m_rstPrintNetwork.Close()
        LoadRecord = True

    End Function

    ''' <summary>
    ''' Shows the backup printer picker and its label only when the backup method value is 2; any
    ''' other value hides both.
    ''' </summary>
    Private Sub comBackupType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comBackupType.SelectedIndexChanged
        Dim iBackupMethod As Integer
        iBackupMethod = cUtilities.ObjectToInt(comBackupType.SelectedItemData)
        If (iBackupMethod = 2) Then
            comBackupPrinter.Visible = True
            lblBackupPrinter.Visible = True
        Else
            comBackupPrinter.Visible = False
            lblBackupPrinter.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Asks for a target printer number, suggesting one above the highest existing PrinterNo: a
    ''' highest of 7 suggests 8. Cancel, or a value of 0 or less, does nothing. The current screen
    ''' values, not the stored row, are saved under the new number. This happens only when the
    ''' number differs from the current one and the lookup query opens and returns no rows. The form
    ''' keeps showing the original offset afterwards.
    ''' </summary>
    Private Sub frmPrinterNetwork_OnCopyPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCopyPressed
        Dim objFrm As frmEntry
        Dim lNewOffset As Long = 0
        Dim bOK As Boolean
        Dim szIdField As String
        Dim lNextKey As Long

        objFrm = New frmEntry("Copy To", EposDatabase.cMagCardConfig.eNumCardTypes.UNKNOWN, 4, False, False, String.Empty)
        szIdField = "PrinterNo"
        lNextKey = m_rstPrintNetwork.MaxNo(szIdField, "") + 1
        objFrm.SetValue(lNextKey.ToString)
        objFrm.ShowDialog()
        If (objFrm.DialogResult = Windows.Forms.DialogResult.OK) Then
            lNewOffset = objFrm.ReturnLong
        End If
        objFrm.Dispose()
        objFrm = Nothing

        If lNewOffset > 0 Then

            If (lNewOffset <> m_lCurrentOffset) Then
                bOK = False
                If m_rstPrintNetwork.Open("Select * From " & m_rstPrintNetwork.TableName & " Where " & szIdField & "=" & lNewOffset, False) Then
                    If (m_rstPrintNetwork.EOF = True) Then
                        bOK = True
                    End If
                End If
                m_rstPrintNetwork.Close()

                If (bOK) Then
                    SaveThisScreen(lNewOffset)
                Else
                    ShowError("Error", "Offset Already Exists")
                End If
            Else
                ShowError("Error", "Cannot Copy To The Same Offset")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Delete button: removes the current record through DeleteRecord.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' OK button: saves the screen through SaveRecord under the current offset.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Builds a printer record from the unsaved screen values and sends a test document through
    ''' cPrintDocument, so settings can be tried before saving. The model falls back to 0 when none
    ''' is selected.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim objConfig As cPrinterConfig
        Dim objPrinter As New cPrintDocument
        Dim eModel As cPrinters.eNumPrinterModels = 0
        Dim objPrinterRec As New cPrintersRec

        If Not comPrintModel.SelectedItemData Is Nothing Then
            eModel = comPrintModel.SelectedItemData
        End If

        objPrinterRec.m_lPrinterNo = CInt(m_lCurrentOffset)
        objPrinterRec.m_eModelNo = eModel
        objPrinterRec.m_eCommsType = comCommsType.SelectedItemData
        objPrinterRec.m_iAttachedToECR = comOnEcr.SelectedItemData
        objPrinterRec.m_iBaudRate = comBaudRate.SelectedItemData
        objPrinterRec.m_iCommPort = comCommPort.SelectedItemData
        objPrinterRec.IPAddress = txtIPAddress.Text
        objPrinterRec.OPOSPort = comOPOSPort.SelectedItemData
        objPrinterRec.WindowsPort = comWindowsPort.SelectedItemData

        objPrinterRec.USBPortNo = comUSBPort.SelectedItemData
        objPrinterRec.m_eCodePage = comCodePage.SelectedItemData
        objPrinterRec.m_eHandShakeMethod = comHandshake.SelectedItemData
        objPrinterRec.TimeOutSeconds = txtTimeOutSeconds.LongValue
        objPrinterRec.LabelSize = comLabelSize.SelectedItemData

        ' The config is found before the flags are unpacked into the record, so the flag-driven
        ' fields are set only in time for AddTestPrintLines and Print.
        objConfig = objPrinter.FindConfig(eModel, objPrinterRec)

        objPrinter.PrinterNo = m_lCurrentOffset
        objPrinter.SendLogo = False
        objPrinter.InitPrinter = True

        ' Splits the flag value across the argument list. The record's auto-backup redirect,
        ' graphic-logo and status fields sit in the second, third and fifth positions, and the
        ' remaining positions are literal False.
        cRecordset.ConvertDecimalToFlag(FlagsControl1.Flag, False, objPrinterRec.m_bAutoBackupRedirect, objPrinterRec.m_bDontSendGraphicLogo, False, objPrinterRec.GetPrinterStatus, False, False, False, False, False, False, False, False, False, False, False)

        objPrinter.DocDesc = "TestPrint"
        objPrinter.AddTestPrintLines(mainModule.gblOptions.cThisECR, objConfig, objPrinterRec)
        ' Only one connection attempt is made, so an unreachable printer is reported after a
        ' single try.
        objPrinter.MaxConnectionTrys = 1

        ' Either outcome is shown in an OK box that closes itself after the global dialog timeout,
        ' and both messages end with the printer's status string. On failure the printer's last
        ' error is added on a new line when it is not empty.
        If (objPrinter.Print(mainModule.gblOptions.szAppPath, mainModule.gblOptions.cThisECR, objPrinterRec, False) = False) Then
            Dim szStr As String
            szStr = "Failed To Print"
            If (objPrinter.LastError.Length > 0) Then
                szStr = szStr & ControlChars.CrLf & objPrinter.LastError
            End If
            Dim fMsg As New frmMsgBox("Test Print", szStr & " Status = " & objPrinter.PrinterStatusString)
            fMsg.initOK()
            fMsg.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            fMsg.ShowDialog()
            fMsg.Dispose()
        Else
            Dim fMsg As New frmMsgBox("Test Print", "Test Print OK Status = " & objPrinter.PrinterStatusString)
            fMsg.initOK()
            fMsg.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            fMsg.ShowDialog()
            fMsg.Dispose()
        End If

    End Sub

    
    ''' <summary>
    ''' Detects the rate at which a serial printer on the selected COM port currently answers, then
    ''' switches it to the rate selected in comBaudRate. In this routine bOK means an error has
    ''' already been reported, so once it is set the later steps are skipped.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetBaud.Click
        Dim cSerialPort As New cSerialPortEx("frmPrinterNetwork.btnsetbaud", mainModule.gblOptions.szAppPath)
        Dim bOK As Boolean
        Dim arBauds As New ArrayList
        Dim arByte() As Byte = Nothing
        Dim arBuffer(0) As Byte
        Dim iOpenBaud As Integer
        Dim iIdx As Integer
        Dim iCurrentBaud As Integer
        Dim iBaud As Integer
        ' Reads wait up to 5000 ms. Each read below takes one byte into the one-byte arBuffer, so
        ' the loops drain input a byte at a time.
        cSerialPort.ReadTimeout = 5000

        ' Candidate rates are tried from the last entry backwards, so detection starts at 115200
        ' and works down to 1200.
        arBauds.Add(1200)
        arBauds.Add(2400)
        arBauds.Add(4800)
        arBauds.Add(9600)
        arBauds.Add(14400)
        arBauds.Add(19200)
        arBauds.Add(38400)
        arBauds.Add(57600)
        arBauds.Add(115200)

        bOK = False

        Try
            ' The number in the COM combo becomes the port name, so 3 gives "COM3". If setting the
            ' name throws, the error is reported and every later step is skipped.
            cSerialPort.PortName = "COM" & cUtilities.ObjectToInt(Me.comCommPort.SelectedItemData)
        Catch ex As Exception
            bOK = True
            ShowError("Error", ex.Message)
        End Try

        iOpenBaud = 0

        ' iCurrentBaud holds the selected target rate. It is compared with the detected rate
        ' later, and when the two are equal the routine ends with a message.
        iCurrentBaud = CInt(Me.comBaudRate.SelectedItemData)

        If (bOK = False) Then

            For iIdx = (arBauds.Count - 1) To 0 Step -1
                iBaud = arBauds(iIdx)

                ' Each rate gets a fresh open. An open error is reported and ends the scan.
                cSerialPort.BaudRate = iBaud
                Try
                    cSerialPort.Open()
                Catch ex As Exception
                    bOK = True
                    ShowError("Error", ex.Message)
                End Try
                If (bOK = True) Then Exit For

                If (cSerialPort.IsOpen) Then
                    ' Bytes already waiting at this rate count as detection on their own.
                    If (cSerialPort.BytesToRead > 0) Then
                        Do While cSerialPort.BytesToRead > 0
                            cSerialPort.Read(arBuffer, 0, arBuffer.Length)
                        Loop
                        iOpenBaud = iBaud
                    End If
                    ' A three-byte probe is sent. Exactly one byte back within 100 ms marks this
                    ' rate as the printer's; zero bytes or several bytes do not.
                    arByte = Nothing
                    cUtilities.AddByteToArray(&H10, arByte)
                    cUtilities.AddByteToArray(&H4, arByte)
                    cUtilities.AddByteToArray(&H4, arByte)
                    cSerialPort.Write(arByte, 0, arByte.Length)
                    System.Threading.Thread.Sleep(100)
                    If (cSerialPort.BytesToRead = 1) Then
                        Do While cSerialPort.BytesToRead > 0
                            cSerialPort.Read(arBuffer, 0, arBuffer.Length)
                        Loop
                        iOpenBaud = iBaud
                    End If
                    cSerialPort.Close()
                End If
                ' The scan stops at the first rate detected, so a higher rate wins when more than
                ' one would respond.
                If (iOpenBaud <> 0) Then Exit For
            Next

            If (bOK = False) Then
                If (iOpenBaud > 0) Then
                    ' Nothing is sent when the printer already runs at the selected rate.
                    If (iCurrentBaud <> iOpenBaud) Then

                        cSerialPort.BaudRate = iOpenBaud
                        Try
                            cSerialPort.Open()
                        Catch ex As Exception

                        End Try

                        ' If reopening at the detected rate throws, the error is swallowed and
                        ' this check reports the failure instead.
                        If (cSerialPort.IsOpen) Then

                            Dim iNewBaud As Integer
                            iNewBaud = CInt(Me.comBaudRate.SelectedItemData)

                            ' A selected rate of 0 or less skips the change with no message,
                            ' though the port is still closed below.
                            If (iNewBaud > 0) Then
                                Dim szBaud As String = iNewBaud.ToString

                                arByte = Nothing
                                cUtilities.AddByteToArray(&H10, arByte)
                                cUtilities.AddByteToArray(&H4, arByte)
                                cUtilities.AddByteToArray(&H4, arByte)
                                cSerialPort.Write(arByte, 0, arByte.Length)

                                System.Threading.Thread.Sleep(100)
                                ' The printer must answer the same probe again before any change
                                ' is sent. With no reply, only a comms error is shown.
                                If (cSerialPort.BytesToRead > 0) Then

                                    Do While cSerialPort.BytesToRead > 0
                                        cSerialPort.Read(arBuffer, 0, arBuffer.Length)
                                    Loop

                                    ' A fixed two-byte command goes first. Any reply to it is
                                    ' discarded after 100 ms.
                                    arByte = Nothing
                                    cUtilities.AddByteToArray(&H1B, arByte)
                                    cUtilities.AddByteToArray(64, arByte)
                                    cSerialPort.Write(arByte, 0, arByte.Length)

                                    System.Threading.Thread.Sleep(100)
                                    Do While cSerialPort.BytesToRead > 0
                                        cSerialPort.Read(arBuffer, 0, arBuffer.Length)
                                    Loop


                                    ' A fixed series of command blocks is built and sent in one
                                    ' write, and any reply is discarded.
                                    arByte = Nothing
                                    cUtilities.AddByteToArray(&H1B, arByte)
                                    cUtilities.AddByteToArray(&H53, arByte)

                                    cUtilities.AddByteToArray(&H1D, arByte)
                                    cUtilities.AddByteToArray(&H54, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)

                                    cUtilities.AddByteToArray(&H1B, arByte)
                                    cUtilities.AddByteToArray(&H61, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)

                                    cUtilities.AddByteToArray(&H1B, arByte)
                                    cUtilities.AddByteToArray(&H21, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)

                                    cUtilities.AddByteToArray(&H1D, arByte)
                                    cUtilities.AddByteToArray(&H28, arByte)
                                    cUtilities.AddByteToArray(&H45, arByte)
                                    cUtilities.AddByteToArray(&H3, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)
                                    cUtilities.AddByteToArray(&H1, arByte)
                                    cUtilities.AddByteToArray(&H49, arByte)
                                    cUtilities.AddByteToArray(&H4E, arByte)


                                    cSerialPort.Write(arByte, 0, arByte.Length)
                                    System.Threading.Thread.Sleep(100)
                                    Do While cSerialPort.BytesToRead > 0
                                        cSerialPort.Read(arBuffer, 0, arBuffer.Length)
                                    Loop

                                    ' The block carrying the new rate starts with a count byte
                                    ' equal to the digit count plus 2. Then come a zero byte, two
                                    ' fixed bytes and the rate's ASCII digits. For example, 115200
                                    ' gives 6 + 2 = 8 and the digits '1','1','5','2','0','0'.
                                    arByte = Nothing
                                    cUtilities.AddByteToArray(&H1D, arByte)
                                    cUtilities.AddByteToArray(&H28, arByte)
                                    cUtilities.AddByteToArray(&H45, arByte)
                                    cUtilities.AddByteToArray(szBaud.Length + 2, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)
                                    cUtilities.AddByteToArray(&HB, arByte)
                                    cUtilities.AddByteToArray(&H1, arByte)
                                    For Each chBaud As Char In szBaud
                                        cUtilities.AddByteToArray(Asc(chBaud), arByte)
                                    Next

                                    ' More fixed blocks follow in the same buffer, so they go out
                                    ' in one write together with the rate block.
                                    cUtilities.AddByteToArray(&H1D, arByte)
                                    cUtilities.AddByteToArray(&H28, arByte)
                                    cUtilities.AddByteToArray(&H45, arByte)
                                    cUtilities.AddByteToArray(&H3, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)
                                    cUtilities.AddByteToArray(&HB, arByte)
                                    cUtilities.AddByteToArray(&H2, arByte)
                                    cUtilities.AddByteToArray(&H30, arByte)

                                    cUtilities.AddByteToArray(&H1D, arByte)
                                    cUtilities.AddByteToArray(&H28, arByte)
                                    cUtilities.AddByteToArray(&H45, arByte)
                                    cUtilities.AddByteToArray(&H3, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)
                                    cUtilities.AddByteToArray(&HB, arByte)
                                    cUtilities.AddByteToArray(&H3, arByte)
                                    cUtilities.AddByteToArray(&H30, arByte)

                                    cUtilities.AddByteToArray(&H1D, arByte)
                                    cUtilities.AddByteToArray(&H28, arByte)
                                    cUtilities.AddByteToArray(&H45, arByte)
                                    cUtilities.AddByteToArray(&H3, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)
                                    cUtilities.AddByteToArray(&HB, arByte)
                                    cUtilities.AddByteToArray(&H4, arByte)
                                    cUtilities.AddByteToArray(&H38, arByte)


                                    cUtilities.AddByteToArray(&H1D, arByte)
                                    cUtilities.AddByteToArray(&H28, arByte)
                                    cUtilities.AddByteToArray(&H45, arByte)
                                    cUtilities.AddByteToArray(&H4, arByte)
                                    cUtilities.AddByteToArray(&H0, arByte)
                                    cUtilities.AddByteToArray(&H2, arByte)
                                    cUtilities.AddByteToArray(&H4F, arByte)
                                    cUtilities.AddByteToArray(&H55, arByte)
                                    cUtilities.AddByteToArray(&H54, arByte)

                                    cSerialPort.Write(arByte, 0, arByte.Length)
                                    System.Threading.Thread.Sleep(100)
                                    Do While cSerialPort.BytesToRead > 0
                                        cSerialPort.Read(arBuffer, 0, arBuffer.Length)
                                    Loop

                                    ' The port is closed and reopened at the selected rate, so the
                                    ' confirmation probe below is sent at that rate.
                                    cSerialPort.Close()


                                    'change com port baudrate
                                    cSerialPort.BaudRate = iNewBaud
                                    Try
                                        cSerialPort.Open()
                                    Catch ex As Exception
                                    End Try

                                    If (cSerialPort.IsOpen) Then
                                        arByte = Nothing
                                        cUtilities.AddByteToArray(&H10, arByte)
                                        cUtilities.AddByteToArray(&H4, arByte)
                                        cUtilities.AddByteToArray(&H4, arByte)
                                        ' Sends up to seven probes at the new rate, each followed
                                        ' by a 100 ms wait, with a 1-second pause after each
                                        ' silent try except the last; the worst case is about 6.7
                                        ' seconds. The first reply updates comBaudRate and reports
                                        ' the change.
                                        For iIdx = 1 To 7
                                            cSerialPort.Write(arByte, 0, arByte.Length)

                                            System.Threading.Thread.Sleep(100)
                                            If (cSerialPort.BytesToRead > 0) Then
                                                Do While cSerialPort.BytesToRead > 0
                                                    cSerialPort.Read(arBuffer, 0, arBuffer.Length)
                                                Loop
                                                Me.comBaudRate.SelectedItemData = CInt(iNewBaud)
                                                ShowError("Baud Rate", "Baud Rate Changed From " & iOpenBaud & " To " & iNewBaud)
                                                Exit For
                                            Else
                                                If (iIdx = 7) Then
                                                    ShowError("Error", "Failed To Set Baud - No Reply")
                                                Else
                                                    System.Threading.Thread.Sleep(1000)
                                                End If
                                            End If

                                        Next 'iIdx
                                    Else
                                        ShowError("Error", "Failed To Set Baud")
                                    End If
                                Else
                                    ShowError("Error", "Comms Error")
                                End If
                            End If
                            If (cSerialPort.IsOpen) Then
                                cSerialPort.Close()
                            End If
                        Else
                            ShowError("Error", "Failed To Open Com Port")
                        End If
                    Else
                        ShowError("Error", "Baud Rate Is The Same")
                    End If
                Else
                    ShowError("Error", "Cannot Detect Current Baud")
                End If
            End If
        End If
        ' The port wrapper is disposed once the routine reaches its end, whichever message was
        ' shown.
        If (Not cSerialPort Is Nothing) Then
            cSerialPort.Dispose()
            cSerialPort = Nothing
        End If
    End Sub
End Class
End Namespace
