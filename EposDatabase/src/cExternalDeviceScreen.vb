''' <summary>
''' The setup screen of one external device type (its offset is the device type): binds the
''' form's labels and controls to the device's settings, shows the controls its comms mode uses,
''' and builds and saves the record from them. Controls for settings the device record doesn't
''' hold (long and combo data, handshake, the proximity reader's keys) stay hidden.
''' </summary>
Public Class cExternalDeviceScreen

    ''' <summary>
    ''' Starts as an empty record so DeviceType can be read before InitControls. InitControls
    ''' replaces it, and so does each successful save.
    ''' </summary>
    Private m_objRec As New cExternalDevicesRec
    ''' <summary>
    ''' Indexed in the order of InitLabels's texts (0 Comms Mode, 1 Com Port ... 21 Sector);
    ''' ShowWith relies on these indexes.
    ''' </summary>
    Private m_arrLabels() As Label
    ''' <summary>
    ''' Set by InitControls; InitScreen and MakeDeviceRec do nothing with them while m_comCommsMode
    ''' is Nothing.
    ''' </summary>
    Private m_comCommsMode, m_comSerialPort, m_comBaudRate, m_comDataBits, m_comParity, m_comStopBits, m_comUSBPort, m_comCDPort, m_comOPOSPort As CustomControl.ComboBoxEx
    Private m_txtIPAddress, m_txtIPPort, m_txtStringData1 As CustomControl.InputBox
    Private m_chkDtrEnable, m_chkRTSEnable, m_chkCardTagAsHex As CheckBox
    Private m_btnTest As Control
    ''' <summary>The controls of settings the record has no place for.</summary>
    Private m_arrUnheld As New List(Of Control)

    ''' <summary>The device type the screen edits.</summary>
    Public ReadOnly Property DeviceType As cExternalDevicesRec.eDeviceType
        Get
            Return m_objRec.m_eDeviceType
        End Get
    End Property

    ''' <summary>The device type's name as words ("eRearDisplay" reads "Rear Display").</summary>
    Public Function GetDeviceDesc(ByVal iDeviceType As Integer) As String
        Dim szName As String = [Enum].GetName(GetType(cExternalDevicesRec.eDeviceType), iDeviceType)
        ' A value the enum does not define gives no name, so its number is shown instead.
        If szName Is Nothing Then Return CStr(iDeviceType)
        ' Strips a leading "enm" or "e" only when a capital follows: "eRearDisplay" becomes
        ' "RearDisplay", while a name with no prefix is left as it is.
        szName = Text.RegularExpressions.Regex.Replace(szName, "^(enm|e)(?=[A-Z])", "")
        ' Puts a space before a capital that follows a lower-case letter or digit, so
        ' "RearDisplay" becomes "Rear Display". Capitals that follow a capital get no space, so
        ' "USBPort" stays whole. The result is then passed to cUsrTxt.Txt.
        Return cUsrTxt.Txt(Text.RegularExpressions.Regex.Replace(szName, "(?<=[a-z0-9])(?=[A-Z])", " "))
    End Function

    ''' <summary>Takes the labels, in the order the controls of InitControls come, and names them.</summary>
    Public Sub InitLabels(ByVal ParamArray arrLabels() As Label)
        m_arrLabels = arrLabels
        Dim arrTexts() As String = {"Comms Mode", "Com Port", "Baud Rate", "Data Bits", "Parity", "Stop Bits", "IP Address", "IP Port", "USB Port",
                                    "Long Data", "Combo Data", "String Data", "Cash Drawer Port", "Handshake", "OPOS Device",
                                    "Authentication Key", "Key Type", "Key Number", "Read Block", "Read Start", "Read Length", "Sector"}
        ' Handles label arrays that are shorter or longer than the 22 texts; extra labels keep
        ' their text and Nothing entries are skipped.
        For iLabel As Integer = 0 To Math.Min(arrLabels.Length, arrTexts.Length) - 1
            If arrLabels(iLabel) IsNot Nothing Then arrLabels(iLabel).Text = cUsrTxt.Txt(arrTexts(iLabel))
        Next
    End Sub

    ''' <summary>Reads the device type's settings and shows them on the form's controls.</summary>
    Public Sub InitControls(ByVal iDeviceType As Integer, ByVal comCommsMode As CustomControl.ComboBoxEx, ByVal comSerialPort As CustomControl.ComboBoxEx,
                            ByVal comBaudRate As CustomControl.ComboBoxEx, ByVal comDataBits As CustomControl.ComboBoxEx, ByVal comParity As CustomControl.ComboBoxEx,
                            ByVal comStopBits As CustomControl.ComboBoxEx, ByVal txtIPAddress As CustomControl.InputBox, ByVal txtIPPort As CustomControl.InputBox,
                            ByVal comUSBPort As CustomControl.ComboBoxEx, ByVal txtLongData1 As Control, ByVal comComboData1 As Control,
                            ByVal txtStringData1 As CustomControl.InputBox, ByVal comCDPort As CustomControl.ComboBoxEx, ByVal comHandShake As Control,
                            ByVal chkDtrEnable As CheckBox, ByVal chkRTSEnable As CheckBox, ByVal comOPOSPort As CustomControl.ComboBoxEx, ByVal btnTest As Control,
                            ByVal chkCardTagAsHex As CheckBox, ByVal ParamArray arrProximity() As Control)
        ' Loads the saved settings for the type; this becomes the base that MakeDeviceRec starts
        ' from.
        m_objRec = (New cExternalDevices).GetDeviceRec(CType(iDeviceType, cExternalDevicesRec.eDeviceType))
        m_comCommsMode = comCommsMode : m_comSerialPort = comSerialPort : m_comBaudRate = comBaudRate : m_comDataBits = comDataBits
        m_comParity = comParity : m_comStopBits = comStopBits : m_txtIPAddress = txtIPAddress : m_txtIPPort = txtIPPort
        m_comUSBPort = comUSBPort : m_txtStringData1 = txtStringData1 : m_comCDPort = comCDPort : m_chkDtrEnable = chkDtrEnable
        m_chkRTSEnable = chkRTSEnable : m_comOPOSPort = comOPOSPort : m_btnTest = btnTest : m_chkCardTagAsHex = chkCardTagAsHex
        ' Nothing entries are allowed here; InitScreen skips them.
        m_arrUnheld = New List(Of Control) From {txtLongData1, comComboData1, comHandShake}
        m_arrUnheld.AddRange(arrProximity)

        ' The lists are filled before any value is selected, since each value below is chosen by
        ' its item data among these items.
        cUtilities.InitEnumCombo(comCommsMode, GetType(cExternalDevicesRec.eCommsMode))
        comSerialPort.InitComPorts(cUsrTxt.Txt("None"))
        comBaudRate.InitBaudRates()
        comDataBits.InitDataBits()
        comParity.InitParity()
        comStopBits.InitStopBits()
        comCDPort.InitComPorts(cUsrTxt.Txt("None"))
        comUSBPort.Items.Clear()
        comUSBPort.Items.Add(New CustomControl.ComboBoxExItem(cUsrTxt.Txt("None"), 0))
        ' Offers USB1 to USB8 with item data 1 to 8, after None with item data 0.
        For iPort As Integer = 1 To 8
            comUSBPort.Items.Add(New CustomControl.ComboBoxExItem("USB" & iPort, iPort))
        Next
        comOPOSPort.Items.Clear()
        ' The union adds the saved OPOS name even when it is not installed on this machine, so the
        ' saved choice can still be selected. It also drops duplicates, and empty names are
        ' removed.
        For Each szName As String In OposDeviceNames().Union({m_objRec.OPOSPort}).Where(Function(sz) sz.Length > 0)
            comOPOSPort.Items.Add(New CustomControl.ComboBoxExItem(szName, szName))
        Next

        comCommsMode.SelectedItemData = CInt(m_objRec.m_eCommsMode)
        comSerialPort.SelectedItemData = m_objRec.m_iComPort
        ' A saved baud rate of 0 shows as 9600, and a data-bits value of 0 shows as 8 on the next
        ' line, so saving without changes writes those values.
        comBaudRate.SelectedItemData = If(m_objRec.m_iBaudRate > 0, m_objRec.m_iBaudRate, 9600)
        comDataBits.SelectedItemData = If(m_objRec.m_iDataBits > 0, m_objRec.m_iDataBits, 8)
        comParity.SelectedItemData = CInt(m_objRec.m_eParity)
        comStopBits.SelectedItemData = CInt(m_objRec.m_eStopBits)
        txtIPAddress.Text = m_objRec.m_szIPAddress
        txtIPPort.Text = CStr(m_objRec.m_iIPPort)
        comUSBPort.SelectedItemData = m_objRec.m_iUSBPort
        txtStringData1.Text = m_objRec.StringData1
        comCDPort.SelectedItemData = m_objRec.m_iCDPort
        chkDtrEnable.Checked = m_objRec.m_bDTREnable
        chkRTSEnable.Checked = m_objRec.m_bRTSEnable
        chkCardTagAsHex.Checked = m_objRec.m_bCardTagAsHex
        ' Selects an OPOS device only when one is saved; otherwise the combo keeps its default.
        If m_objRec.OPOSPort.Length > 0 Then comOPOSPort.SelectedItemData = m_objRec.OPOSPort
    End Sub

    ''' <summary>The OPOS logical device names set up on this machine (Windows registry), none elsewhere.</summary>
    Private Shared Function OposDeviceNames() As List(Of String)
        Dim arrNames As New List(Of String)
        ' Off Windows NT there is no registry to read, so the list is empty.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return arrNames
        Try
            ' Each class key under ServiceOPOS holds one subkey per device, so for example
            ' ServiceOPOS\POSPrinter\Printer1 yields "Printer1".
            Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\OLEforRetail\ServiceOPOS")
                If objKey Is Nothing Then Return arrNames
                For Each szClass As String In objKey.GetSubKeyNames
                    Using objClass As Microsoft.Win32.RegistryKey = objKey.OpenSubKey(szClass)
                        If objClass IsNot Nothing Then arrNames.AddRange(objClass.GetSubKeyNames)
                    End Using
                Next
            End Using
        Catch ex As Exception
        End Try
        ' If reading the registry throws, the names gathered before the error are still returned.
        Return arrNames
    End Function

    Private ReadOnly Property SelectedMode As cExternalDevicesRec.eCommsMode
        Get
            ' No selection reads as mode 0.
            Return CType(CInt(If(m_comCommsMode.SelectedItemData, 0)), cExternalDevicesRec.eCommsMode)
        End Get
    End Property

    ''' <summary>Shows the controls the chosen comms mode uses (and their labels), hides the rest.</summary>
    Public Sub InitScreen()
        ' Before InitControls there are no controls to show or hide.
        If m_comCommsMode Is Nothing Then Return
        Dim eMode As cExternalDevicesRec.eCommsMode = SelectedMode
        Dim bSerial As Boolean = {cExternalDevicesRec.eCommsMode.eSerial, cExternalDevicesRec.eCommsMode.eSerialPort, cExternalDevicesRec.eCommsMode.SERIAL,
                                  cExternalDevicesRec.eCommsMode.RS232, cExternalDevicesRec.eCommsMode.Zonal_700u_RS232, cExternalDevicesRec.eCommsMode.Verifone}.Contains(eMode)
        Dim bIP As Boolean = eMode = cExternalDevicesRec.eCommsMode.eTCPIP OrElse eMode = cExternalDevicesRec.eCommsMode.eEthernet
        Dim bUSB As Boolean = {cExternalDevicesRec.eCommsMode.UsbPort, cExternalDevicesRec.eCommsMode.HID, cExternalDevicesRec.eCommsMode.Hidkeys, cExternalDevicesRec.eCommsMode.VerifoneUSB}.Contains(eMode)
        Dim bOPOS As Boolean = eMode = cExternalDevicesRec.eCommsMode.OPOS
        ' Any mode outside this disabled or unset list counts as in use.
        Dim bInUse As Boolean = Not {cExternalDevicesRec.eCommsMode.eNone, cExternalDevicesRec.eCommsMode.DeviceDisabled, cExternalDevicesRec.eCommsMode.Disabled,
                                     cExternalDevicesRec.eCommsMode.eDeviceNotUsed, cExternalDevicesRec.eCommsMode.NotUsed, cExternalDevicesRec.eCommsMode.eNotSetUp}.Contains(eMode)
        ' Each index is the control's label in InitLabels's order; for example, 6 is "IP Address".
        ShowWith(1, m_comSerialPort, bSerial)
        ShowWith(2, m_comBaudRate, bSerial)
        ShowWith(3, m_comDataBits, bSerial)
        ShowWith(4, m_comParity, bSerial)
        ShowWith(5, m_comStopBits, bSerial)
        m_chkDtrEnable.Visible = bSerial
        m_chkRTSEnable.Visible = bSerial
        ShowWith(6, m_txtIPAddress, bIP)
        ShowWith(7, m_txtIPPort, bIP)
        ShowWith(8, m_comUSBPort, bUSB)
        ' String data, cash drawer port, the card tag check box and the test button show for any
        ' mode in use, whatever its kind.
        ShowWith(11, m_txtStringData1, bInUse)
        ShowWith(12, m_comCDPort, bInUse)
        ShowWith(14, m_comOPOSPort, bOPOS)
        m_chkCardTagAsHex.Visible = bInUse
        m_btnTest.Visible = bInUse
        ' These controls stay hidden whatever the mode.
        For Each objControl As Control In m_arrUnheld.Where(Function(o) o IsNot Nothing)
            objControl.Visible = False
        Next
        ' Hides the labels of those controls: 9 Long Data, 10 Combo Data, 13 Handshake and 15 to
        ' 21, the proximity reader's keys. Label 0 is never hidden.
        For Each iLabel As Integer In {9, 10, 13, 15, 16, 17, 18, 19, 20, 21}
            ShowWith(iLabel, Nothing, False)
        Next
    End Sub

    Private Sub ShowWith(ByVal iLabel As Integer, ByVal objControl As Control, ByVal bVisible As Boolean)
        If objControl IsNot Nothing Then objControl.Visible = bVisible
        ' The bounds check lets a shorter label array, or no labels at all, pass without error.
        If m_arrLabels IsNot Nothing AndAlso iLabel < m_arrLabels.Length AndAlso m_arrLabels(iLabel) IsNot Nothing Then m_arrLabels(iLabel).Visible = bVisible
    End Sub

    ''' <summary>The device's settings as the controls now show them.</summary>
    Public Function MakeDeviceRec() As cExternalDevicesRec
        Dim objRec As New cExternalDevicesRec
        ' Starts from the loaded record through CopyFromRec, then overwrites only the settings
        ' this screen edits.
        objRec.CopyFromRec(m_objRec)
        ' Before InitControls, the base record is returned unchanged.
        If m_comCommsMode Is Nothing Then Return objRec
        ' Every control is read whether or not it is shown, so settings for other modes, such as
        ' the IP address while in serial mode, are saved as they stand.
        objRec.m_eCommsMode = SelectedMode
        objRec.m_iComPort = CInt(If(m_comSerialPort.SelectedItemData, 0))
        objRec.m_iBaudRate = CInt(If(m_comBaudRate.SelectedItemData, 0))
        objRec.m_iDataBits = CInt(If(m_comDataBits.SelectedItemData, 0))
        ' An empty selection gives 0 (Parity.None), and on the next line stop bits default to 1
        ' (StopBits.One).
        objRec.m_eParity = CType(CInt(If(m_comParity.SelectedItemData, 0)), IO.Ports.Parity)
        objRec.m_eStopBits = CType(CInt(If(m_comStopBits.SelectedItemData, 1)), IO.Ports.StopBits)
        objRec.m_szIPAddress = m_txtIPAddress.Text.Trim
        objRec.m_iIPPort = cUtilities.StringToInt(m_txtIPPort.Text)
        objRec.m_iUSBPort = CInt(If(m_comUSBPort.SelectedItemData, 0))
        objRec.StringData1 = m_txtStringData1.Text
        objRec.m_iCDPort = CInt(If(m_comCDPort.SelectedItemData, 0))
        objRec.m_bDTREnable = m_chkDtrEnable.Checked
        objRec.m_bRTSEnable = m_chkRTSEnable.Checked
        objRec.m_bCardTagAsHex = m_chkCardTagAsHex.Checked
        ' No OPOS selection saves an empty name.
        objRec.OPOSPort = CStr(If(m_comOPOSPort.SelectedItemData, String.Empty))
        Return objRec
    End Function

    Public Function SaveRecord() As Boolean
        Dim objRec As cExternalDevicesRec = MakeDeviceRec()
        ' On failure m_objRec keeps its old values, so the next MakeDeviceRec still starts from
        ' the last saved record.
        If Not objRec.UpdateDatabase() Then Return False
        ' The saved record becomes the base for later edits and for DeviceType.
        m_objRec = objRec
        Return True
    End Function

End Class
