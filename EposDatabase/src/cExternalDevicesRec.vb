''' <summary>
''' Holds one device type's comms settings as public fields, read from and written to that type's
''' row of ExternalDevices, keyed by the DeviceType number. InitFromDatabase fills the fields from a
''' positioned recordset, and UpdateDatabase writes them back, editing the row found by device type
''' or adding one. PortKey turns whichever port setting is present into one text, so devices on the
''' same port compare equal. IsDifferent and CopyFromRec compare and copy every instance field by
''' reflection, so a field added later is covered by both.
''' </summary>
Public Class cExternalDevicesRec

    Public m_bCardTagAsHex As Boolean
    Public m_bDTREnable As Boolean
    Public m_bRTSEnable As Boolean
    Public m_iBaudRate As Integer
    Public m_iCDPort As Integer
    Public m_iComPort As Integer
    Public m_iDataBits As Integer
    Public m_iUSBPort As Integer
    Public m_eDeviceType As eDeviceType
    Public m_eCommsMode As eCommsMode
    Public m_eParity As IO.Ports.Parity
    ''' <summary>
    ''' Starts at One rather than the enum's zero value None, so a record for a device with no row
    ''' still carries one stop bit.
    ''' </summary>
    Public m_eStopBits As IO.Ports.StopBits = IO.Ports.StopBits.One
    ''' <summary>
    ''' Starts empty rather than Nothing, so PortKey can read its Length on a record that was never
    ''' loaded.
    ''' </summary>
    Public m_szIPAddress As String = String.Empty
    Public m_iIPPort As Integer
    Public Property OPOSPort As String = String.Empty
    Public Property StringData1 As String = String.Empty

    ''' <summary>Reads the device's row of the ExternalDevices table (one row a device type).</summary>
    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_eDeviceType = CType(objRs.IntValue("DeviceType"), eDeviceType)
        ' A stored number is cast without a check; a number outside eCommsMode stays as an unnamed
        ' value rather than failing.
        m_eCommsMode = CType(objRs.IntValue("CommsMode"), eCommsMode)
        m_iComPort = objRs.IntValue("ComPort")
        m_iBaudRate = objRs.IntValue("BaudRate")
        m_iDataBits = objRs.IntValue("DataBits")
        m_eParity = CType(objRs.IntValue("Parity"), IO.Ports.Parity)
        m_eStopBits = CType(objRs.IntValue("StopBits"), IO.Ports.StopBits)
        m_bDTREnable = objRs.BoolValue("DtrEnable")
        m_bRTSEnable = objRs.BoolValue("RTSEnable")
        m_iCDPort = objRs.IntValue("CDPort")
        m_iUSBPort = objRs.IntValue("USBPort")
        m_szIPAddress = objRs.StringValue("IPAddress")
        m_iIPPort = objRs.IntValue("IPPort")
        m_bCardTagAsHex = objRs.BoolValue("CardTagAsHex")
        OPOSPort = objRs.StringValue("OPOSPort")
        StringData1 = objRs.StringValue("StringData1")
    End Sub

    ''' <summary>The device's network address (m_szIPAddress).</summary>
    Public Property IPAddress As String
        Get
            Return m_szIPAddress
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string, so PortKey's Length test never meets a null through
            ' this setter.
            m_szIPAddress = If(value, String.Empty)
        End Set
    End Property

    ''' <summary>Writes the settings to the device type's row of ExternalDevices (adding the row when there is none).</summary>
    Public Function UpdateDatabase() As Boolean
        Dim objRs As New cExternalDevices
        If MoveToRow(objRs, "DeviceType", CInt(m_eDeviceType)) Then
            objRs.Edit()
        Else
            objRs.AddNew()
            ' Only a new row needs its key; an existing row was found by this same DeviceType.
            objRs.SetFields("DeviceType", m_eDeviceType)
        End If
        objRs.SetFields("CommsMode", m_eCommsMode)
        objRs.SetFields("ComPort", m_iComPort)
        objRs.SetFields("BaudRate", m_iBaudRate)
        objRs.SetFields("DataBits", m_iDataBits)
        objRs.SetFields("Parity", m_eParity)
        objRs.SetFields("StopBits", m_eStopBits)
        objRs.SetFields("DtrEnable", m_bDTREnable)
        objRs.SetFields("RTSEnable", m_bRTSEnable)
        objRs.SetFields("CDPort", m_iCDPort)
        objRs.SetFields("USBPort", m_iUSBPort)
        objRs.SetFields("IPAddress", m_szIPAddress)
        objRs.SetFields("IPPort", m_iIPPort)
        objRs.SetFields("CardTagAsHex", m_bCardTagAsHex)
        objRs.SetFields("OPOSPort", OPOSPort)
        objRs.SetFields("StringData1", StringData1)
        Dim bResult As Boolean = objRs.Update()
        objRs.Close()
        Return bResult
    End Function

    ''' <summary>The port the device is on, the same text for two devices on one port: "COM3", "USB1", "192.168.1.5:9100" or the OPOS name.</summary>
    Public ReadOnly Property PortKey() As String
        Get
            ' The first setting present wins: OPOS name, then IP address, then a USB port above 0,
            ' else the COM port. For example, OPOSPort "Drawer" gives "OPOS:Drawer" whatever the
            ' IP is, and no OPOS name, no IP, USB 0 and ComPort 3 give "COM3".
            If OPOSPort.Length > 0 Then Return "OPOS:" & OPOSPort
            If m_szIPAddress.Length > 0 Then Return m_szIPAddress & ":" & m_iIPPort
            If m_iUSBPort > 0 Then Return "USB" & m_iUSBPort
            Return "COM" & m_iComPort
        End Get
    End Property

    ''' <summary>
    ''' Public and private instance fields, which in VB include the hidden backing fields of the
    ''' auto-properties OPOSPort and StringData1; IPAddress adds none, since it stores in
    ''' m_szIPAddress.
    ''' </summary>
    Private Shared Function AllFields() As Reflection.FieldInfo()
        Return GetType(cExternalDevicesRec).GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
    End Function

    ''' <summary>True when any setting of objRec differs from this device's (Nothing always differs).</summary>
    Public Function IsDifferent(ByVal objRec As cExternalDevicesRec) As Boolean
        If objRec Is Nothing Then Return True
        ' Object.Equals compares the boxed values, so numbers and enums match by value and strings
        ' by exact, case-sensitive content.
        Return AllFields().Any(Function(objField) Not Object.Equals(objField.GetValue(Me), objField.GetValue(objRec)))
    End Function

    ''' <summary>Takes every setting of objRec.</summary>
    Public Sub CopyFromRec(ByVal objRec As cExternalDevicesRec)
        If objRec Is Nothing Then Return
        For Each objField As Reflection.FieldInfo In AllFields()
            ' m_eDeviceType is copied too, so a later UpdateDatabase writes to objRec's device
            ' row, not this record's old one.
            objField.SetValue(Me, objField.GetValue(objRec))
        Next
    End Sub

    Public Enum eCommsMode
        eNone
        ASRockDriver
        DataVanDriver
        DeviceDisabled
        Disabled
        eBioMetricV1
        eBioMetricV2
        eCom_OPOSDIOPULLER
        eComm_PULLERUPX500
        eDeviceNotUsed
        eEthernet
        eNotSetUp
        ' The scale's mode the Edit Terminal Config dialog shows as on for the option eScaleLink.
        enumCommsMode2 = eSerialPort
        ''' <summary>
        ''' Members before this take their position, 0 to 11; PortIO, SERIAL and enumCommsMode2 are
        ''' aliases of the values 13, 15 and 16.
        ''' </summary>
        ePortIo = 13
        eSagem
        eSerial
        eSerialPort
        eTCPIP
        HID
        Hidkeys
        HoneyWell
        Keyboard
        MICROS_WS6
        MicrosWS6Driver
        None_0
        NotUsed
        OPOS
        PortIO = ePortIo
        Printer = 28
        PTCashDrawerDriver
        RS232
        SAMSUNG_REGISTER_DLL_OTHER_V1
        SAMSUNG_REGISTER_WEB_CASHDRAWER_DLL
        SERIAL = eSerial
        SharpXSeriesDriver = 34
        SpecificDriverExe
        TIMEX
        UPV5500
        UPX500
        UsbPort
        Verifone
        VerifoneUSB
        VPOS700Driver
        Zonal_700u_RS232
    End Enum

    ''' <summary>
    ''' Device types are row keys, so names sharing a value share one row: eBioMetric, eBioMetrics
    ''' and eRFIDScanner are all 7. Likewise eRearDisplay, RearDisplay and enmRearDisplay are all
    ''' 23, because eRearDisplay follows ePinPad 21 and ePULLERPX 22.
    ''' </summary>
    Public Enum eDeviceType
        eNone
        CashDrawer1
        CashDrawer2
        cctv
        Dallas
        eBackPrinter
        eBioMetric = 7
        eBioMetrics = 7
        eCashDrawer = CashDrawer1
        eCashDrawer2 = CashDrawer2
        eCentaCCTV = 10
        eCompriseKeyboard
        eCRCMK1000
        eDeviceForeign1
        eDeviceForeign2
        eHMFD
        eHoneyWell
        enmCashDrawerSecondarySerial
        enmCashDrawerSerial
        enmCashDrawerUSB
        enmRearDisplay = 23
        ePinPad = 21
        ePULLERPX
        eRearDisplay
        eRearPoleDisplay
        eRFIDScanner = eBioMetrics
        eScale = 26
        eScanner
        eSerialCashDr1
        eSerialCashDr2
        eSnappy
        eTill
        eTouchScreen
        eWavetec
        eWebCams
        LoyTek
        MagSwipe
        Proximity
        RearDisplay = eRearDisplay
        ScalesPort = 39
        Scanner = eScanner
        Scanner2 = 41
    End Enum

End Class
