Public Class cPrinters
    Inherits cRecordset

    Public Class cCodePageRec

        Public m_iPCCodePageID As Integer
        Public m_szDescription As String

    End Class

    Public Class cCustomEncoding
    End Class

    Public Class cPrinterRec
    End Class

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eCodePageOption
        None
    End Enum

    Public Enum eHandShake
        eNone
        AutoSense
        CTS
        DSR
        eCTSRTS
        enum_Hardware
        enum_RTSCTS
        RTS_CTS
    End Enum

    Public Enum eNumBackupMethod
        None
        eBackupToReceiptPrinter
        eBackupToSpecificPrinter
        eNoBackupPrinter
    End Enum

    Public Enum eNumCommsType
        eComm_Com
        eComm_USB
        eCommsTypeLPT
        eCommsTypeNone
        eCommsTypeOPOS
        eCommsTypeSerial
        eCommsTypeTCPIP
        eCommsTypeUSB
        eCommsTypeWindows
        eTypeComPort
        eTypeGlobalPrinter
        eTypeNetwork
        eTypeOPOSPort
        eTypeUSB
        eTypeWindowsPrinter
        eUSSerial
        eWebSocket
        iPrinterKitchenVision
        LAN
        LPT
        OPOS
        Serial
        TCPIP
        USB
        WINDOWS
    End Enum

    Public Enum eNumPrinterModels
        eNone
        eUnknown
        Unknown
        ANKER_K80
        BIXOLONKPenang
        CBM1000
        CT_S2000
        CustomKP80BUSE
        CustomTG2480
        DPP250
        DPP350
        eANSI
        eCDP610
        eDefault
        eEFTTerminal
        eH3000
        eIBMFRP
        eICS8000
        eICSAdvanced
        eJournal
        eNoAutoSetting
        eNT32D
        ePC436
        EposStrip
        EpsonPrinterH6000
        EpsonPrinterH6000Slip
        EpsonTML90
        EpsonTMP80
        EpsonTMT70
        EpsonTMT70II
        EpsonTMT88II
        EpsonTMT88IV
        EpsonTMT88IV57mm
        EpsonTMU220b
        eRD600
        eSTAR_TSP800
        eSTAR_TSP_E30
        eSTD_View
        eUnknownPrinter
        eZT410
        FiscalBixolon_SRP_275_N
        FPP7
        GARLAREX4452
        HP_JETLABEL_430
        IBMSureMark4610
        IER200
        IMAGEFORMS_TP200
        IngenicoIWL250
        Journal
        ODP200H_II
        OrientBTPR580II
        PartnerTeqPinpadBuiltIn
        PITMAN_4610
        RXXXX
        Sam4S
        SCO
        SII_LabelPrinter
        STAR_RECEIPT_TSP847
        STARSP700
        STARTSP650
        TEC_SRP_350
        TextFile
        VeriFoneT650p
        Vx520BT
        VX670
        XPrinterE260M
        ZEBRA_ZD420
        ZebraKR403
        ZebraTTP2030
    End Enum

    Public Enum ePrinters
        eReceiptPrinter
    End Enum

End Class
