' Editor form for one EFT device record, identified by EFTNo, which is the current offset held by
' the base program form. The constructor fills the option combo boxes and creates the cEFTDevices
' record set shared by every other method. LoadRecord finds the row for an offset and copies its
' fields into the controls, or fills defaults for a new number. SaveRecord writes the same fields
' back, and DeleteRecord removes the row; the base form's OK and Delete events route to these two
' methods. Integration settings can be pulled from cCommideaUtils, silently during load or on
' request from a button.
Imports EposDatabase

Public Class frmEFTDevices
    Inherits frmProgramBase

    ''' <summary>
    ''' Record set reused for each load, save and delete; LoadRecord and SaveRecord call Close when
    ''' they finish, and every method starts with a fresh Find or DeleteALL.
    ''' </summary>
    Private m_rstEFTDevices As cEFTDevices

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        comEFTBaudRate.InitBaudRates()
        comEFTComPort.InitComPorts("NONE")
        ' Created after the baud rate and port combos are filled, and given several of the form's
        ' controls plus Flags1 directly.
        m_rstEFTDevices = New cEFTDevices(comLogoffMode, comEFTSystem, comEFTPrinting, comPaySenseTerminal, 1, Flags1, comCommsType, comEftMode)

        ' Add any initialization after the InitializeComponent() call.
        m_bDoesNotBroadcast = True

        ' Each item pairs its display text with the value saved in the record. Value 0 means "Not
        ' Set", so 1 to 8 are real choices. LoadRecord treats any stored value below 1 as unset
        ' and tries to fill it in.
        comIntegrationVersion.AddCol(1, 400)
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("Not Set", 0))
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("1", 1))
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("2", 2))
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("3", 3))
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("4", 4))
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("5", 5))
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("6", 6))
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("7", 7))
        comIntegrationVersion.Items.Add(New CustomControl.ComboBoxExItem("8", 8))

        ' Saved as RegisterAccountOnFile: 0 is unset, 1 is do not register and 2 is register.
        comAccountOnFile.AddCol(1, 400)
        comAccountOnFile.Items.Add(New CustomControl.ComboBoxExItem("Not Set", 0))
        comAccountOnFile.Items.Add(New CustomControl.ComboBoxExItem("Do Not Register", 1))
        comAccountOnFile.Items.Add(New CustomControl.ComboBoxExItem("Register", 2))

        ' Only values 0 and 1 exist. A new record selects the first item, which is 0.
        comWorldPayType.AddCol(1, 400)
        comWorldPayType.Items.Add(New CustomControl.ComboBoxExItem("Pay@Counter", 0))
        comWorldPayType.Items.Add(New CustomControl.ComboBoxExItem("Pay@Table PayNow", 1))
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' Returns DeleteALL's result for every row matching the current number. The cache entry,
        ' keyed by the number as text (offset 3 gives "3"), is removed whether or not the delete
        ' succeeded.
        DeleteRecord = m_rstEFTDevices.DeleteALL("EFTNo = " & m_lCurrentOffset)
        m_rstEFTDevices.RemoveCacheRec(CStr(m_lCurrentOffset))
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' An existing row is edited in place. Otherwise a new row is added and given the key, so
        ' saving the same number twice updates the row rather than adding a second one.
        If m_rstEFTDevices.Find("EFTNo = " & m_lCurrentOffset, False) = True Then
            m_rstEFTDevices.Edit()
        Else
            m_rstEFTDevices.AddNew()
            m_rstEFTDevices.SetFields("EFTNo", m_lCurrentOffset)
        End If

        ' The same fields are written on both paths, so each save fully overwrites the row from
        ' the current control values.
        m_rstEFTDevices.SetFields("Description", txtDescription.Text)
        m_rstEFTDevices.SetFields("IPAddress", txtIPAddress.Text)
        m_rstEFTDevices.SetFields("EFTSystem", comEFTSystem.SelectedItemData)
        m_rstEFTDevices.SetFields("LogoffType", comLogoffMode.SelectedItemData)
        m_rstEFTDevices.SetFields("EFTPrinting", comEFTPrinting.SelectedItemData)
        m_rstEFTDevices.SetFields("ComPort", comEFTComPort.SelectedItemData)
        m_rstEFTDevices.SetFields("BaudRate", comEFTBaudRate.SelectedItemData)
        ' Flags1 holds several options combined into one value, which is stored as a single field.
        m_rstEFTDevices.SetFields("Flags1", Flags1.Flag)
        m_rstEFTDevices.SetFields("DontShowInDeviceSelection", chkDontShowInDeviceSelection.Checked)
        m_rstEFTDevices.SetFields("IntegrationVersion", comIntegrationVersion.SelectedItemData)
        m_rstEFTDevices.SetFields("RegisterAccountOnFile", comAccountOnFile.SelectedItemData)
        m_rstEFTDevices.SetFields("WorldPayType", comWorldPayType.SelectedItemData)
        m_rstEFTDevices.SetFields("UserID", txtUserID.Text)
        m_rstEFTDevices.SetFields("MgrPin", txtMgrPin.Text)
        m_rstEFTDevices.SetFields("TerminalID", txtTerminalID.Text)
        m_rstEFTDevices.SetFields("UserPin", txtUserPin.Text)
        m_rstEFTDevices.SetFields("PrinterPickupFolder", txtPrinterPickupFolder.Text)
        m_rstEFTDevices.SetFields("PaySenseTerminal", comPaySenseTerminal.SelectedItemData)
        m_rstEFTDevices.SetFields("CommsType", comCommsType.SelectedItemData)
        ' Numeric text boxes are saved through IntValue rather than as raw text.
        m_rstEFTDevices.SetFields("PortNo", txtIPPort.IntValue)
        m_rstEFTDevices.SetFields("DeviceLocked", chkDeviceLocked.Checked)
        m_rstEFTDevices.SetFields("WorldPayInstanceNo", txtWorldPayInstanceNo.IntValue)
        m_rstEFTDevices.SetFields("EftMode", comEftMode.SelectedItemData)

        ' Update commits the row and Close releases the record set. The function returns True
        ' whatever happens here, so callers get no failure signal.
        m_rstEFTDevices.Update()
        m_rstEFTDevices.Close()

        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Dim lIntegration As Long = 0
        ' The offset becomes the current key that SaveRecord and DeleteRecord later use.
        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        If m_rstEFTDevices.Find("EFTNo = " & m_lCurrentOffset, False) = True Then
            ' Read first and kept in lIntegration, because the later settings lookup depends on
            ' it.
            lIntegration = m_rstEFTDevices.LongValue("IntegrationVersion")

            txtDescription.Text = m_rstEFTDevices.StringValue("Description")
            txtIPAddress.Text = m_rstEFTDevices.StringValue("IPAddress")
            comEFTSystem.SelectedItemData = m_rstEFTDevices.IntValue("EFTSystem")
            comLogoffMode.SelectedItemData = m_rstEFTDevices.IntValue("LogoffType")
            comEFTPrinting.SelectedItemData = m_rstEFTDevices.IntValue("EFTPrinting")
            ' Port and baud rate are assigned from the raw field values, not through the typed
            ' accessors the other fields use.
            comEFTComPort.SelectedItemData = m_rstEFTDevices.Fields("ComPort")
            comEFTBaudRate.SelectedItemData = m_rstEFTDevices.Fields("BaudRate")
            Flags1.Flag = m_rstEFTDevices.Fields("Flags1")
            chkDontShowInDeviceSelection.Checked = m_rstEFTDevices.BoolValue("DontShowInDeviceSelection")
            comIntegrationVersion.SelectedItemData = lIntegration
            comAccountOnFile.SelectedItemData = m_rstEFTDevices.LongValue("RegisterAccountOnFile")
            comWorldPayType.SelectedItemData = m_rstEFTDevices.IntValue("WorldPayType")
            comPaySenseTerminal.SelectedItemData = m_rstEFTDevices.IntValue("PaySenseTerminal")
            txtUserID.Text = m_rstEFTDevices.StringValue("UserID")
            txtTerminalID.Text = m_rstEFTDevices.StringValue("TerminalID")
            txtUserPin.Text = m_rstEFTDevices.StringValue("UserPin")
            txtPrinterPickupFolder.Text = m_rstEFTDevices.StringValue("PrinterPickupFolder")
            txtMgrPin.Text = m_rstEFTDevices.StringValue("MgrPin")
            comCommsType.SelectedItemData = m_rstEFTDevices.IntValue("CommsType")
            comEftMode.SelectedItemData = m_rstEFTDevices.IntValue("EftMode")
            txtIPPort.Text = m_rstEFTDevices.IntValue("PortNo")
            txtWorldPayInstanceNo.Text = m_rstEFTDevices.IntValue("WorldPayInstanceNo")
            chkDeviceLocked.Checked = m_rstEFTDevices.BoolValue("DeviceLocked")
        Else
            ' Defaults for a number with no row. Offset 5, for example, gives the description
            ' "EFTNo 5". The delete button is hidden, comms type is 2, port is "0" and the mode is
            ' PC.
            comPaySenseTerminal.SelectedItemData = 0
            txtTerminalID.Text = String.Empty
            txtDescription.Text = "EFTNo " & m_lCurrentOffset
            txtIPAddress.Text = String.Empty
            Flags1.Flag = 0
            DELETEButtonVisible = False
            comIntegrationVersion.SelectFirstItem()
            comAccountOnFile.SelectFirstItem()
            comWorldPayType.SelectFirstItem()
            txtPrinterPickupFolder.Text = "C:\"
            comCommsType.SelectedItemData = 2
            txtIPPort.Text = "0"
            comEftMode.SelectedItemData = cEFTDevices.eEftMode.PC
        End If

        ' Runs on both branches, so the record set is closed before the settings lookup.
        m_rstEFTDevices.Close()

        ' An empty stored folder is replaced with "C:\", so this field is never blank after a
        ' load.
        If txtPrinterPickupFolder.Text.Length = 0 Then
            txtPrinterPickupFolder.Text = "C:\"
        End If

        ' Only an unset version triggers the lookup. A stored 0, or a new record, queries
        ' cCommideaUtils, while a stored 3 is kept. Any exception is swallowed, and a missing or
        ' failed result leaves the combo as set above.
        If lIntegration < 1 Then
            Dim iType As Integer = 0

            If comEFTSystem.SelectedItemData Is Nothing = False Then
                iType = comEFTSystem.SelectedItemData
            End If

            Dim com As New cCommideaUtils
            Dim result As cCommideaUtils.cGetIntegrationVersionResult = Nothing

            Try
                result = com.GetVerifoneSettings(String.Empty)
            Catch ex As Exception

            End Try

            If result Is Nothing = False Then
                If result.m_bOK Then
                    comIntegrationVersion.SelectedItemData = result.m_dIntegrationVersion
                End If
            End If
        End If

        Return True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' The return value of DeleteRecord is not used here.
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As System.Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        ' Pressing OK always saves the form to the current number.
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Unlike the lookup in LoadRecord, this call has no Try, so any exception leaves this handler.
    ''' A Nothing result reports failure. A successful result fills the version, pickup folder and
    ''' manager PIN and names the file used, shown through ShowError. Otherwise the result's error
    ''' text is shown.
    ''' </summary>
    Private Sub btnGetVerifoneSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetVerifoneSettings.Click

        Dim iType As Integer = 0

        If comEFTSystem.SelectedItemData Is Nothing = False Then
            iType = comEFTSystem.SelectedItemData
        End If

        Dim com As New cCommideaUtils
        Dim result As cCommideaUtils.cGetIntegrationVersionResult

        result = com.GetVerifoneSettings(String.Empty)

        If result Is Nothing Then
            ShowError("Error", "Failed To Get Settings")
        Else
            If result.m_bOK Then
                ShowError("Settings", "Got Settings From File: " & result.m_szFileUsed)
                comIntegrationVersion.SelectedItemData = result.LongIntegrationVer
                txtPrinterPickupFolder.Text = result.m_szMerchantReceiptPath
                txtMgrPin.Text = result.m_szManagerPIN
            Else
                ShowError("Error", result.m_szError)
            End If
        End If
    End Sub
End Class
