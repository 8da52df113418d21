Public Class cExternalDevicesRec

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

End Class
