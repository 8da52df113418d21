Public Class cExternalDevicesRec

    Public m_bCardTagAsHex As Boolean
    Public m_bDTREnable As Boolean
    Public m_bRTSEnable As Boolean
    Public m_iBaudRate As Integer
    Public m_iCDPort As Integer
    Public m_iComPort As Integer
    Public m_iDataBits As Integer
    Public m_iUSBPort As Integer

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
        enumCommsMode2
        ePortIo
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
        PortIO
        Printer
        PTCashDrawerDriver
        RS232
        SAMSUNG_REGISTER_DLL_OTHER_V1
        SAMSUNG_REGISTER_WEB_CASHDRAWER_DLL
        SERIAL
        SharpXSeriesDriver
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

    Public Enum eDeviceType
        eNone
        CashDrawer1
        CashDrawer2
        cctv
        Dallas
        eBackPrinter
        eBioMetric
        eBioMetrics
        eCashDrawer
        eCashDrawer2
        eCentaCCTV
        eCompriseKeyboard
        eCRCMK1000
        eDeviceForeign1
        eDeviceForeign2
        eHMFD
        eHoneyWell
        enmCashDrawerSecondarySerial
        enmCashDrawerSerial
        enmCashDrawerUSB
        enmRearDisplay
        ePinPad
        ePULLERPX
        eRearDisplay
        eRearPoleDisplay
        eRFIDScanner
        eScale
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
        RearDisplay
        ScalesPort
        Scanner
        Scanner2
    End Enum

End Class
