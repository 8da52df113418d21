' Edits one kitchen video device record, keyed by KVNo equal to the screen's current offset,
' covering its description, model, comms settings, flags, timeout and backup route. LoadRecord
' fills the controls from the stored row, or sets defaults for a new offset, and then calls
' InitBackups. SaveThisScreen writes the controls back under a given offset, and both save and
' copy go through it. m_rstKVNetwork is one shared record object for load, save, delete, copy and
' the backup lists, and each path closes it when done. The test button prints from the current
' control values, not from the saved row.
Imports PosLink
Imports EposDatabase

Namespace Global.PosLink
Public Class frmKitchenVideoNetwork
    Inherits frmProgramBase
    ''' <summary>
    ''' Shared by every handler on this screen; the backup-method handler checks its IsOpen state to
    ''' avoid rebuilding the backup list during a load.
    ''' </summary>
    Private m_rstKVNetwork As New cKitchenVideo
    ''' <summary>
    ''' Supplies the device list when the backup method is Remote.
    ''' </summary>
    Private m_rstPrinters As New EposDatabase.cPrinters

    ''' <summary>
    ''' Builds the two-column combo; each ItemData (0, 1 or 2) is the value saved to CommsType and
    ''' compared by InitCommsView.
    ''' </summary>
    Private Sub InitCommsType()
        comCommsType.Items.Clear()
        comCommsType.AddCol(1, 20)
        comCommsType.AddCol(2, 150)

        Dim item As New CustomControl.ComboBoxExItem
        item.SetItem(1, "0")
        item.SetItem(2, "NONE")
        item.ItemData = 0
        comCommsType.Items.Add(item)

        item = New CustomControl.ComboBoxExItem
        item.SetItem(1, "1")
        item.SetItem(2, "TCP/IP")
        item.ItemData = 1
        comCommsType.Items.Add(item)

        item = New CustomControl.ComboBoxExItem
        item.SetItem(1, "2")
        item.SetItem(2, "RS232")
        item.ItemData = 2
        comCommsType.Items.Add(item)
    End Sub

    Private Sub InitCommsView()
        ' Only TCP/IP shows the address box; every other choice, NONE included, shows the serial
        ' controls and relabels the shared label as the terminal the device is attached to.
        If cUtilities.ObjectToInt(comCommsType.SelectedItemData) = cKitchenVideo.eNumCommsType.eTCPIP Then
            Label7.Text = "IP Address:"
            GrpSerial.Text = "TCP IP Settings"
            txtIPAddress.Visible = True
            comOnEcr.Visible = False
            Label2.Visible = False
            Label9.Visible = False
            comCommPort.Visible = False
            comBaudRate.Visible = False
        Else
            Label7.Text = "On Terminal:"
            GrpSerial.Text = "Serial Settings"
            txtIPAddress.Visible = False
            comOnEcr.Visible = True
            Label2.Visible = True
            Label9.Visible = True
            comCommPort.Visible = True
            comBaudRate.Visible = True
        End If
    End Sub
    Private Sub comCommsType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comCommsType.SelectedIndexChanged
        InitCommsView()
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        cKitchenVideo.InitPrinterModels(Me.comPrintModel)
        ' "NONE" is offered as the first port choice.
        Me.comCommPort.InitComPorts("NONE")
        InitCommsType()
        Me.comBaudRate.InitBaudRates()

        Dim ircFile As New cIRCFile
        ircFile.InitCombo(comOnEcr, "", 0, Nothing)

        ' The serial group is moved to a fixed position so the TCP and serial layouts occupy the
        ' same place on the form.
        GrpSerial.Top = 131
        GrpSerial.Left = 12

        ' Runs once here so the initial layout matches the comms combo before any record is
        ' loaded.
        InitCommsView()

        cKitchenVideoRec.InitBackupMethodCombo(Me.comBackupMethod)

        ' Labels the flag checkboxes for the PrinterFlags1 field, which SaveThisScreen and
        ' LoadRecord also read and write through FlagsControl1.Flag.
        Me.m_rstKVNetwork.InitFlagDescriptions("PrinterFlags1", Me.FlagsControl1)

    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        Dim bRet As Boolean

        ' Deletes every row whose KVNO equals the current offset, then drops the cached copy keyed
        ' by the offset's string form; the result reflects only the delete.
        bRet = m_rstKVNetwork.DeleteALL("KVNO = " & m_lCurrentOffset)
        m_rstKVNetwork.RemoveCacheRec(CStr(m_lCurrentOffset))

        Return bRet

    End Function
    ''' <summary>
    ''' Writes the controls to the row with KVNo = lOffset, editing it if found or adding it with
    ''' that key; SaveRecord passes the current offset and copy passes the new one, so a copy takes
    ''' the on-screen values. It returns True whatever the outcome.
    ''' </summary>
    Public Function SaveThisScreen(ByVal lOffset As Long) As Boolean

        If m_rstKVNetwork.Find("KVNo = " & lOffset, False) = True Then
            m_rstKVNetwork.Edit()
        Else
            m_rstKVNetwork.AddNew()
            m_rstKVNetwork.SetFields("KVNo", lOffset)
        End If

        m_rstKVNetwork.SetFields("Description", Me.txtDescription.Text)
        m_rstKVNetwork.SetFields("IPAddress", Me.txtIPAddress.Text)
        m_rstKVNetwork.SetFields("ModelNo", comPrintModel.SelectedItemData)
        m_rstKVNetwork.SetFields("CommsType", comCommsType.SelectedItemData)
        m_rstKVNetwork.SetFields("AttachedToECR", comOnEcr.SelectedItemData)
        m_rstKVNetwork.SetFields("CommPort", comCommPort.SelectedItemData)
        m_rstKVNetwork.SetFields("BaudRate", comBaudRate.SelectedItemData)
        m_rstKVNetwork.SetFields("PrinterFlags1", FlagsControl1.Flag)
        m_rstKVNetwork.SetFields("Timeout", txtTimeout.IntValue)
        ' The device list is cleared when the method is None, so nothing may be selected; 0 is
        ' then stored.
        If comBackupDevice.SelectedItemData IsNot Nothing Then
            m_rstKVNetwork.SetFields("BackupPrinterNo", comBackupDevice.SelectedItemData)
        Else
            m_rstKVNetwork.SetFields("BackupPrinterNo", 0)
        End If
        If comBackupMethod.SelectedItemData IsNot Nothing Then
            m_rstKVNetwork.SetFields("BackupMethod", comBackupMethod.SelectedItemData)
        Else
            m_rstKVNetwork.SetFields("BackupMethod", 0)
        End If

        ' Update commits the edit or the new row before the record is closed for the next caller.
        m_rstKVNetwork.Update()
        m_rstKVNetwork.Close()

        Return True
    End Function
    Public Overrides Function SaveRecord() As Boolean
        Return SaveThisScreen(Me.m_lCurrentOffset)
    End Function

    ''' <summary>
    ''' Fills the screen for lOffset. A found row enables copy and delete; otherwise defaults are
    ''' set, e.g. offset 5 gets description "KV 5", comms item 1 (TCP/IP), timeout 10 and the
    ''' MobiPrint3 model.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = Me.m_lCurrentOffset

        ' The find uses the same KVNo key as save and copy.
        If m_rstKVNetwork.Find("KVNo = " & m_lCurrentOffset, False) = True Then
            COPYButtonVisible = True
            DELETEButtonVisible = True
            Me.txtDescription.Text = m_rstKVNetwork.StringValue("Description")
            Me.txtIPAddress.Text = m_rstKVNetwork.StringValue("IPAddress")
            comPrintModel.SelectedItemData = m_rstKVNetwork.Fields("ModelNo")
            comCommsType.SelectedItemData = m_rstKVNetwork.Fields("CommsType")
            comOnEcr.SelectedItemData = m_rstKVNetwork.Fields("AttachedToECR")
            comCommPort.SelectedItemData = m_rstKVNetwork.Fields("CommPort")
            comBaudRate.SelectedItemData = m_rstKVNetwork.Fields("BaudRate")
            Me.FlagsControl1.Flag = m_rstKVNetwork.LongValue("PrinterFlags1")
            comBackupMethod.SelectedItemData = m_rstKVNetwork.Fields("BackupMethod")
            txtTimeout.Text = m_rstKVNetwork.IntValue("Timeout")
        Else
            ' Selecting the backup method raises comBackupMethod_SelectedIndexChanged, which
            ' rebuilds the list only while the record is closed.
            Me.comBackupMethod.SelectedItemData = cKitchenVideoRec.eKVBackupMethod.None
            Me.comCommsType.SelectedItemData = 1
            Me.txtTimeout.Text = "10"

            Me.txtDescription.Text = "KV " & m_lCurrentOffset
            Me.comPrintModel.SelectedItemData = cKitchenVideo.eNumKVModels.eMobiPrint3
            DELETEButtonVisible = False
        End If
        ' Called before Close so the backup list is built for the chosen method and can select the
        ' BackupPrinterNo read from the record.
        InitBackups()
        m_rstKVNetwork.Close()

        Return True

    End Function

    ''' <summary>
    ''' Asks for a target offset, proposing the highest KVNo plus one (highest 4 gives 5), and saves
    ''' the screen there only if the target is positive, differs from the current offset and matches
    ''' no row.
    ''' </summary>
    Private Sub frmKitchenVideoNetwork_OnCopyPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.OnCopyPressed
        Dim frmTmp As New frmEntry("Copy To", cMagCardConfig.eNumCardTypes.None, 12, False, False, String.Empty)
        Dim lNewOff As Long = 0
        Dim szField As String = "KVNo"
        Dim lSetOffSet As Long

        lSetOffSet = m_rstKVNetwork.MaxNo(szField, "") + 1

        frmTmp.SetValue(lSetOffSet.ToString)
        frmTmp.ShowDialog()
        If frmTmp.DialogResult = Windows.Forms.DialogResult.OK Then
            lNewOff = frmTmp.ReturnLong
        End If
        frmTmp.Dispose()
        frmTmp = Nothing

        If lNewOff > 0 Then
            If lNewOff <> m_lCurrentOffset Then
                Dim bCopy As Boolean = False
                ' bCopy stays False if the query cannot open, so a failed lookup is reported as an
                ' existing offset.
                If m_rstKVNetwork.Open("Select * From " & m_rstKVNetwork.TableName & " Where " & szField & "=" & lNewOff, False) = True Then
                    If m_rstKVNetwork.EOF Then bCopy = True
                End If
                m_rstKVNetwork.Close()
                If bCopy Then
                    SaveThisScreen(lNewOff)
                Else
                    ShowError("Error", "Offset Already Exists")
                End If
            Else
                ShowError("Error", "Cannot Copy To The Same Offset")
            End If
        End If
    End Sub

    Private Sub frmCID_OnDeletePressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Reads the method from the selected item; with no item or no ItemData it falls back to None,
    ''' which hides and empties the device list.
    ''' </summary>
    Private Sub InitBackups()
        Dim eMethod As cKitchenVideoRec.eKVBackupMethod = cKitchenVideoRec.eKVBackupMethod.None
        If comBackupMethod.SelectedItem IsNot Nothing Then
            Dim comboItem As CustomControl.ComboBoxExItem = CType(comBackupMethod.SelectedItem, CustomControl.ComboBoxExItem)
            If comboItem IsNot Nothing Then
                If comboItem.ItemData IsNot Nothing Then
                    eMethod = comboItem.ItemData
                End If
            End If
        End If

        Select Case eMethod
            Case cKitchenVideoRec.eKVBackupMethod.None
                comBackupDevice.Visible = False
                lblBackupDevice.Visible = False
                comBackupDevice.Items.Clear()
            Case cKitchenVideoRec.eKVBackupMethod.Local
                comBackupDevice.Visible = True
                lblBackupDevice.Visible = True
                ' Local backup lists kitchen video devices from the same table.
                m_rstKVNetwork.InitCombo(Me.comBackupDevice, -1, False)
            Case cKitchenVideoRec.eKVBackupMethod.Remote
                comBackupDevice.Visible = True
                lblBackupDevice.Visible = True
                m_rstPrinters.InitCombo(comBackupDevice, String.Empty)
        End Select
        ' Reselects the stored backup device after the list is rebuilt.
        Me.comBackupDevice.SelectedItemData = m_rstKVNetwork.Fields("BackupPrinterNo")

    End Sub
    Private Sub comBackupMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comBackupMethod.SelectedIndexChanged
        ' Skips the rebuild while the record is open, as during LoadRecord, which then calls
        ' InitBackups itself.
        If m_rstKVNetwork.IsOpen = False Then
            InitBackups()
        End If

    End Sub

    ''' <summary>
    ''' Builds a training and engineer document on track TEST for this KVNo, using the unsaved
    ''' control values, so settings can be tested before saving.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim lDOCNo As Long = cKVDocument.GetDOCID(gblOptions.cThisECR)
        Dim oKvDocument As cKVDocument = New cKVDocument(lDOCNo, Date.Now, gblOptions.cThisECR.PosLinkVersion, gblOptions.cThisECR.BusinessDate)
        oKvDocument.KVNo = m_lCurrentOffset
        oKvDocument.TransType = cTransaction.eTrackType.eKVNetwork
        oKvDocument.TransOffset = 1
        oKvDocument.TrackName = "TEST"
        oKvDocument.IsTraining = True
        oKvDocument.IsEngineer = True
        Dim eModelNo As cKitchenVideo.eNumKVModels = cKitchenVideo.eNumKVModels.None
        If Me.comPrintModel.SelectedItemData IsNot Nothing Then
            ' A missing model selection leaves the model as None.
            eModelNo = CType(comPrintModel.SelectedItemData, cKitchenVideo.eNumKVModels)
        End If
        Dim oKitchenVideo As New cKitchenVideoRec()
        oKitchenVideo.m_lKVNo = m_lCurrentOffset
        oKitchenVideo.m_eModelNo = eModelNo
        oKitchenVideo.m_eCommsType = comCommsType.SelectedItemData
        oKitchenVideo.m_iAttachedToEcr = comOnEcr.SelectedItemData
        oKitchenVideo.m_lBaudRate = comBaudRate.SelectedItemData
        oKitchenVideo.m_lCommPort = comCommPort.SelectedItemData
        oKitchenVideo.IPAddress = txtIPAddress.Text
        oKitchenVideo.Timeout = txtTimeout.IntValue
        ' Adds the test lines for this device before the document is sent.
        oKvDocument.AddTestPrintLines(gblOptions.cThisECR, oKitchenVideo)

        Dim oSendKixDocToKVResult As cKVDocument.cSendToKVResult = oKvDocument.SendToKV(gblOptions.szAppPath, gblOptions.cThisECR, False, False, oKvDocument.RouteTo1)
        ' On failure the dialog appends the error text on a new line when there is any; both
        ' dialogs close themselves after the global dialog timeout.
        If oSendKixDocToKVResult.m_bOK = False Then
            Dim szText As String = "Failed To Print"
            If oSendKixDocToKVResult.m_szError.Length > 0 Then
                szText += ControlChars.NewLine + oSendKixDocToKVResult.m_szError
            End If
            Dim frm As New frmMsgBox("Test Print", szText)
            frm.initOK()
            frm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            frm.ShowDialog()
            frm.Dispose()
        Else
            Dim frmInfo As New frmMsgBox("Test Print", "Test Print OK")
            frmInfo.initOK()
            frmInfo.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmInfo.ShowDialog()
            frmInfo.Dispose()
        End If
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' The IP selection dialog is given the address text box itself, along with the kitchen
        ' video test-print type.
        Dim frm As New frmIPSelect(txtIPAddress, 27000, frmIPSelect.eTestPrintType.eKV)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub
End Class
End Namespace
