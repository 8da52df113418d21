''' <summary>The printers of the site (Printers table), their cache, and the lists of printers, models and settings the programming screens show.</summary>
Public Class cPrinters
    Inherits cRecordset

    ' The code pages a printer can be set to: Windows code page, ESC/POS "ESC t" table, Star "ESC GS t" table.
    Private Shared ReadOnly m_arrCodePages() As cCodePageRec = {
        New cCodePageRec(eCodePageOption.PC437, "PC437 USA", 437, 0, 1),
        New cCodePageRec(eCodePageOption.PC858, "PC858 Multilingual Euro", 858, 19, 4),
        New cCodePageRec(eCodePageOption.PC866, "PC866 Cyrillic", 866, 17, 10),
        New cCodePageRec(eCodePageOption.WPC1252, "WPC1252 Windows Latin", 1252, 16, 32)}

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPrinterRec)(Function() New cPrinters, Function(objRec) objRec.m_lPrinterNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("Printers")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Printers, .Description = "Printers", .SetupForm = "frmPrinterNetwork", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PrinterNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal iPrinterNo As Integer) As cPrintersRec
        Return m_objCache.Find(iPrinterNo)
    End Function

    ''' <summary>The printers by number.</summary>
    Public Function GetCache() As Hashtable
        Return m_objCache.ToHashtable()
    End Function

    ''' <summary>A code page's record, or Nothing when the printer has none set.</summary>
    Public Shared Function GetCodePageRec(ByVal eCodePage As eCodePageOption) As cCodePageRec
        For Each objRec As cCodePageRec In m_arrCodePages
            If objRec.m_eCodePage = eCodePage Then Return objRec
        Next
        Return Nothing
    End Function

    ''' <summary>What a KP slot maps to by default: its printer's number and name.</summary>
    Public Function GetKPMappingDesc(ByVal lPrinterNo As Long) As String
        If lPrinterNo <= 0 Then Return cUsrTxt.Txt("Not Mapped")
        Dim objRec As cPrintersRec = FindCache(CInt(lPrinterNo))
        If objRec Is Nothing Then Return cUsrTxt.Txt("Printer") & " " & lPrinterNo
        Return objRec.FormattedDescriptionWithNumber
    End Function

    ''' <summary>Lists the printers (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cPrintersRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.FormattedDescriptionWithNumber, objRec.m_lPrinterNo)
        Next
    End Sub

    ''' <summary>Lists the printers a KP slot can map to by default, after "Not Mapped" (ItemData 0).</summary>
    Public Sub InitKPMappingsCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        InitCombo(objCombo, cUsrTxt.Txt("Not Mapped"))
    End Sub

    ''' <summary>Lists the printers a bill manager may print on, after the terminal's own receipt printer (ItemData 0).</summary>
    Public Sub InitComboForBillManager(ByVal objCombo As CustomControl.ComboBoxEx)
        InitCombo(objCombo, cUsrTxt.Txt("<<DEFAULT>>"))
    End Sub

    ''' <summary>Fills each KP slot's combo: szDefaultText (ItemData -1, the slot's own mapping), szNotMappedText (0), then the printers.</summary>
    Public Sub InitPrinterCombos(ByVal ParamArray arrArgs() As Object)
        Dim szNotMapped As String = CStr(arrArgs(arrArgs.Length - 2))
        Dim szDefault As String = CStr(arrArgs(arrArgs.Length - 1))
        For iCombo As Integer = 0 To arrArgs.Length - 3
            Dim objCombo As CustomControl.ComboBoxEx = CType(arrArgs(iCombo), CustomControl.ComboBoxEx)
            StartCombo(objCombo.Items, String.Empty)
            AddComboItem(objCombo.Items, szDefault, -1L)
            AddComboItem(objCombo.Items, szNotMapped, 0L)
            For Each objRec As cPrintersRec In m_objCache.Items.Values
                AddComboItem(objCombo.Items, objRec.FormattedDescriptionWithNumber, objRec.m_lPrinterNo)
            Next
        Next
    End Sub

    Public Sub InitPrinterModels(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eNumPrinterModels))
    End Sub

    Public Sub InitPrinterTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cPrintersRec.eNumPrinterType))
    End Sub

    Public Sub InitCodePageCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, cUsrTxt.Txt("Not Set"))
        For Each objRec As cCodePageRec In m_arrCodePages
            AddComboItem(objCombo.Items, objRec.m_szDescription, CInt(objRec.m_eCodePage))
        Next
    End Sub

    Public Sub InitHandshakeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        For Each eValue As eHandShake In New eHandShake() {eHandShake.eNone, eHandShake.CTS, eHandShake.DSR, eHandShake.RTS_CTS, eHandShake.AutoSense}
            AddComboItem(objCombo.Items, EnumText(eValue), CInt(eValue))
        Next
    End Sub

    Public Shared Sub InitCommsType(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        For Each eValue As eNumCommsType In New eNumCommsType() {eNumCommsType.eCommsTypeNone, eNumCommsType.Serial, eNumCommsType.USB, eNumCommsType.TCPIP, eNumCommsType.LPT, eNumCommsType.OPOS,
                                                                eNumCommsType.WINDOWS, eNumCommsType.eTypeGlobalPrinter, eNumCommsType.eUSSerial, eNumCommsType.eWebSocket, eNumCommsType.iPrinterKitchenVision}
            AddComboItem(objCombo.Items, EnumText(eValue), CInt(eValue))
        Next
    End Sub

    Public Shared Sub InitBackupType(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        For Each eValue As eNumBackupMethod In New eNumBackupMethod() {eNumBackupMethod.eNoBackupPrinter, eNumBackupMethod.eBackupToReceiptPrinter, eNumBackupMethod.eBackupToSpecificPrinter}
            AddComboItem(objCombo.Items, EnumText(eValue), CInt(eValue))
        Next
    End Sub

    Public Shared Sub InitLabelSize(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cPrintersRec.eNumLabelSize))
    End Sub

    ''' <summary>Names the bits of PrinterFlags1.</summary>
    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, New String() {String.Empty, "Auto Backup Redirect", "Dont Send Graphic Logo", String.Empty, "Get Printer Status",
                                             "Cut After Each Item", "Disable KP Redirect", "Grouped Condiments On Label", "Print Bar Code On Label"})
    End Sub
    ''' <summary>A code page a printer can be set to: its Windows code page and the commands that select it on the printer.</summary>
    Public Class cCodePageRec

        Public m_eCodePage As eCodePageOption
        Public m_iPCCodePageID As Integer
        Public m_szDescription As String
        Public PrinterSendArray As Byte()
        Public PrinterSendArray_Star As Byte()

        Public Sub New(ByVal eCodePage As eCodePageOption, ByVal szDescription As String, ByVal iPCCodePageID As Integer, ByVal iEscPosTable As Integer, ByVal iStarTable As Integer)
            m_eCodePage = eCodePage
            m_szDescription = szDescription
            m_iPCCodePageID = iPCCodePageID
            PrinterSendArray = New Byte() {27, 116, CByte(iEscPosTable)}
            PrinterSendArray_Star = New Byte() {27, 29, 116, CByte(iStarTable)}
        End Sub

    End Class

    ''' <summary>Maps characters to code page 437 bytes where the platform has no such encoding.</summary>
    Public Class cCustomEncoding

        ' The characters of bytes 128 to 254 of code page 437 (255 is a no-break space).
        Private Const CP437_HIGH As String = "ÇüéâäàåçêëèïîìÄÅÉæÆôöòûùÿÖÜ¢£¥₧ƒáíóúñÑªº¿⌐¬½¼¡«»░▒▓│┤╡╢╖╕╣║╗╝╜╛┐└┴┬├─┼╞╟╚╔╩╦╠═╬╧╨╤╥╙╘╒╓╫╪┘┌█▄▌▐▀αßΓπΣσµτΦΘΩδ∞φε∩≡±≥≤⌠⌡÷≈°∙·√ⁿ²■"

        Private m_szAppPath As String
        Private m_iCodePage As Integer
        Private m_colMap As Dictionary(Of Char, Byte)

        Public Sub New(ByVal szAppPath As String, ByVal iCodePage As Integer)
            m_szAppPath = szAppPath
            m_iCodePage = iCodePage
        End Sub

        ''' <summary>Builds the character map; False for a code page it has none for.</summary>
        Public Function LoadEncoding() As Boolean
            If m_iCodePage <> 437 Then Return False
            m_colMap = New Dictionary(Of Char, Byte)
            For iPos As Integer = 0 To CP437_HIGH.Length - 1
                m_colMap(CP437_HIGH(iPos)) = CByte(128 + iPos)
            Next
            m_colMap(ChrW(160)) = 255
            Return True
        End Function

        ''' <summary>The byte for a character: itself below 128, its code page byte, else "?".</summary>
        Public Function GetASCII(ByVal chData As Char) As Byte
            If AscW(chData) < 128 Then Return CByte(AscW(chData))
            Dim bytValue As Byte
            If m_colMap IsNot Nothing AndAlso m_colMap.TryGetValue(chData, bytValue) Then Return bytValue
            Return CByte(AscW("?"c))
        End Function

    End Class

    ''' <summary>The printer record under the name some callers give it: the records the cache holds are of this class.</summary>
    Public Class cPrinterRec
        Inherits EposDatabase.cPrinterRec
    End Class

    Public Enum eCodePageOption
        None
        PC437
        PC858
        PC866
        WPC1252
    End Enum

    ' The serial handshake: CTS and DSR are waited for before sending; the RTS/CTS names are the port's hardware handshake.
    Public Enum eHandShake
        eNone = 0
        CTS = 1
        DSR = 2
        RTS_CTS = 3
        eCTSRTS = 3
        enum_RTSCTS = 3
        enum_Hardware = 3
        AutoSense = 4
    End Enum

    Public Enum eNumBackupMethod
        None = 0
        eNoBackupPrinter = 0
        eBackupToReceiptPrinter = 1
        eBackupToSpecificPrinter = 2
    End Enum

    ' How a printer is reached; the names of one way share its value.
    Public Enum eNumCommsType
        eCommsTypeNone = 0
        eCommsTypeSerial = 1
        eComm_Com = 1
        Serial = 1
        eTypeComPort = 1
        eCommsTypeUSB = 2
        eComm_USB = 2
        USB = 2
        eTypeUSB = 2
        eCommsTypeTCPIP = 3
        TCPIP = 3
        LAN = 3
        eTypeNetwork = 3
        eCommsTypeLPT = 4
        LPT = 4
        eCommsTypeOPOS = 5
        OPOS = 5
        eTypeOPOSPort = 5
        eCommsTypeWindows = 6
        WINDOWS = 6
        eTypeWindowsPrinter = 6
        eTypeGlobalPrinter = 7
        eUSSerial = 8
        eWebSocket = 9
        iPrinterKitchenVision = 10
    End Enum

    Public Enum eNumPrinterModels
        eNone
        eUnknown
        Unknown = eUnknown
        ANKER_K80 = 3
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
        Journal = eJournal
        ODP200H_II = 49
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
