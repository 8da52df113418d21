' Fills m_CollModelConfig with one cPrinterConfig for each supported printer model, and for the
' Epson TM-L90 with one entry per label size, but only while that field is still Nothing. A few
' byte sequences are built first as local arrays and then handed to the entries that use them as
' cutter, label-advance, margin or font-size bytes. Each entry goes through the same steps: the
' cPrinterConfig constructor, then its width, character, cutter, barcode and transport properties,
' then the SetUp helper for its column count, and last AddItem under its Key.
Imports EposDatabase
Partial Public Class cPrintDocument


    ''' <summary>
    ''' Builds the whole model table in one pass. It takes no arguments and returns nothing; its
    ''' only result is the filled m_CollModelConfig field.
    ''' </summary>
    Private Sub InitPrinterConfigs()

        ' The whole body sits inside this test, so the table is built on the first call and later
        ' calls return at once. Setting m_CollModelConfig back to Nothing is the only way to make
        ' this method build it again.
        If m_CollModelConfig Is Nothing Then

            'labelprinters
            Dim NextLabelBytes(6) As Byte
            'Retract further
            NextLabelBytes(0) = 28
            ' Seven bytes, indices 0 to 6. They are given as RollNextLabelBytes to each of the
            ' five TM-L90 entries at the end, and to no other entry.
            NextLabelBytes(1) = 40
            NextLabelBytes(2) = 76
            NextLabelBytes(3) = 2
            NextLabelBytes(4) = 0
            NextLabelBytes(5) = 65
            NextLabelBytes(6) = 49

            Dim LeftMarginBytes(3) As Byte
            ' Four bytes, used only as LeftMarginBytes on the five TM-L90 label entries.
            LeftMarginBytes(0) = 29
            LeftMarginBytes(1) = 76
            LeftMarginBytes(2) = 0
            LeftMarginBytes(3) = 0

            Dim RightMarginBytes(3) As Byte
            RightMarginBytes(0) = 29
            RightMarginBytes(1) = 87
            RightMarginBytes(2) = 160
            RightMarginBytes(3) = 0

            Dim NormalTextBytes(2) As Byte
            ' Three bytes, used only as the FontSize of the TM-L90 XTRASmall entry.
            NormalTextBytes(0) = 27
            NormalTextBytes(1) = 77
            NormalTextBytes(2) = 1

            Dim PartialCutterBytes(3) As Byte
            ' Four bytes. Every entry that takes this array as its partial cut also takes
            ' LabelTotalCutter as its total cut, so the two always travel as a pair.
            PartialCutterBytes(0) = 29
            PartialCutterBytes(1) = 86
            PartialCutterBytes(2) = 66
            PartialCutterBytes(3) = 0

            Dim TotalCutterBytes(4) As Byte
            ' Five bytes. Only the two Star entries use this local, and they use it for both their
            ' partial and their total cutter. It is a different array from the
            ' PrinterConfig.TotalCutterBytes property that shares its name.
            TotalCutterBytes(0) = 10
            TotalCutterBytes(1) = 10
            TotalCutterBytes(2) = 27
            TotalCutterBytes(3) = 100
            TotalCutterBytes(4) = 3


            Dim LabelTotalCutter(3) As Byte
            ' Four bytes. In spite of the Label prefix, none of the entries flagged LabelPrinter
            ' use it. It is the total-cut sequence for the receipt entries that pair it with
            ' PartialCutterBytes.
            LabelTotalCutter(0) = 29
            LabelTotalCutter(1) = 86
            LabelTotalCutter(2) = 65
            LabelTotalCutter(3) = 0

            Dim LabelCutBytes(9) As Byte
            ' Ten bytes. Only the Zebra TTP 2030 entry uses it, as both its partial and its total
            ' cutter.
            LabelCutBytes(0) = 10
            LabelCutBytes(1) = 10
            LabelCutBytes(2) = 27
            LabelCutBytes(3) = 74
            LabelCutBytes(4) = 16
            LabelCutBytes(5) = 27
            LabelCutBytes(6) = 30
            LabelCutBytes(7) = 27
            LabelCutBytes(8) = 12
            LabelCutBytes(9) = 50

            ' The field is assigned before any entry is added. If the constructor, a helper or
            ' AddItem throws part way through, the field is left holding a partly filled
            ' collection, and the Is Nothing guard stops later calls from rebuilding it.
            m_CollModelConfig = New EposDatabase.cCollection

            ' One variable is reused for every entry. Each New gives it a fresh object, and the
            ' previous object stays reachable only through the collection it was added to.
            Dim PrinterConfig As cPrinterConfig

            'Text File probably just for testing
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.TextFile, "TextFile", False, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' MaxWidth is the column count, and here it matches the SetUp47WidthPrinter call
            ' below. MaxHeight is 0 on every entry except the five TM-L90 label entries, which use
            ' 6 or 7.
            PrinterConfig.MaxWidth = 47
            PrinterConfig.MaxHeight = 0
            ' Chr turns values from 128 to 255 into characters through the current ANSI code page,
            ' so the exact character stored in PoundChar and EuroChar depends on the machine's
            ' code page setting.
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = False
            ' No cut sequences for this entry. Garlarex, Journal, the DPP, terminal and label entries
            ' also leave both cutter arrays as Nothing, so code reading them from a config has to
            ' allow for that.
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            ' With SupportsBarcode False, all three barcode values are zeroed. The Journal entry
            ' is the only other entry with BarCodeWidth 0.
            PrinterConfig.SupportsBarcode = False
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 0

            ' Each SetUp helper is called only after all the properties above are set. Any
            ' property the helper assigns therefore overrides the value given here.
            SetUp47WidthPrinter(PrinterConfig)
            ' Every entry is stored under its own Key rather than its model enum. This matters
            ' because the five TM-L90 entries share one model value and differ only in the third
            ' and fourth constructor arguments.
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            ' Uses the Unknown model with an empty display string, and like TextFile passes False
            ' as the third argument. Unlike TextFile, it gets the receipt cutter pair and has
            ' barcodes enabled.
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.Unknown, String.Empty, False, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 47
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = False
            ' The shared receipt cutter pair. Later receipt entries assign the same two locals in
            ' the same order.
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2


            SetUp47WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            ' Differs from the Unknown entry in its model, its name, the True flag, logo support
            ' and its barcode placement values. It also sets a PrinterDelay.
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.CBM1000, "CBM 1000", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 47
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            ' BarCodeStartPos is 45 on the CBM 1000, Garlarex, Star, TM-T88II and CT-S2000 entries. It
            ' is 20 on most 42- and 40-column receipt entries and 0 on the rest.
            PrinterConfig.BarCodeStartPos = 45
            ' BarCodeHeight is 100 here and on the Garlarex and Star entries, and 90 on Sam 4S and the
            ' two TM-T70 entries. Every other entry uses 0.
            PrinterConfig.BarCodeHeight = 100
            ' PrinterDelay is set on ten entries: 10 here and on Garlarex, both Star models and
            ' Sam 4S; 20 on both TM-T70 models; 250 on Tm-P80; and 500 on both DPP belt printers.
            ' Every other entry keeps the default from cPrinterConfig.
            PrinterConfig.PrinterDelay = 10
            PrinterConfig.BarCodeWidth = 2

            SetUp47WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Garlarex Label Printer
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.GARLAREX4452, "Garlarex 4452", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' The first 42-column entry. Most receipt models from here on use 42 columns and
            ' SetUp42WidthPrinter.
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = False
            ' Both cutter arrays are Nothing, so any cut step driven by these properties has no
            ' bytes to send for this model.
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            ' SupportsBarcode is False here, but the barcode start, height and width are still
            ' filled in. Code that checks the flag first never reads them.
            PrinterConfig.SupportsBarcode = False
            PrinterConfig.BarCodeStartPos = 45
            PrinterConfig.BarCodeHeight = 100
            PrinterConfig.PrinterDelay = 10
            PrinterConfig.BarCodeWidth = 2
            ' PrintType is set only for the Garlarex, Star and Zebra KR403 entries. All others keep
            ' the default from cPrinterConfig.
            PrinterConfig.PrintType = cPrinterConfig.ePrintType.eGARLAREXLabel

            ' Called after PrintType is set, so the helper sees the Garlarex print type.
            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Star Transact SP700
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.STARSP700, "Star SP700", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = False
            ' Both cutter properties receive the same five-byte local, so a partial and a total
            ' cut send identical bytes on the SP700 and the TSP650.
            PrinterConfig.PartialCutterBytes = TotalCutterBytes
            PrinterConfig.TotalCutterBytes = TotalCutterBytes
            PrinterConfig.SupportsBarcode = False
            PrinterConfig.BarCodeStartPos = 45
            PrinterConfig.BarCodeHeight = 100
            PrinterConfig.PrinterDelay = 10
            PrinterConfig.BarCodeWidth = 2
            PrinterConfig.PrintType = cPrinterConfig.ePrintType.eStar

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Star Transact TSP650
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.STARTSP650, "Star TSP650", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            ' Logo support is the only setting that differs between the SP700 and the TSP650
            ' entries; every other property is the same.
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = TotalCutterBytes
            PrinterConfig.TotalCutterBytes = TotalCutterBytes
            PrinterConfig.SupportsBarcode = False
            PrinterConfig.BarCodeStartPos = 45
            PrinterConfig.BarCodeHeight = 100
            PrinterConfig.PrinterDelay = 10
            PrinterConfig.BarCodeWidth = 2
            PrinterConfig.PrintType = cPrinterConfig.ePrintType.eStar

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson TmT88ii
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTMT88II, "Epson Tm-T88II", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' This entry is kept at 47 columns with barcode start 45. The TM-T88IV entry that
            ' follows drops to 42 columns and start 20.
            PrinterConfig.MaxWidth = 47
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 45
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp47WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson TmT88IV
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTMT88IV, "Epson Tm-T88IV", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' The template most 42-column receipt entries repeat: logo on, the shared cutter pair,
            ' barcodes on at start 20, height 0, width 2.
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2


            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Custompos kp80b-use
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.CustomKP80BUSE, "KP80B-USE", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' Same settings as the TM-T88IV entry apart from the model and its name.
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2


            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'XPrinter E260M
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.XPrinterE260M, "XPrinter E260M", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' Also a copy of the TM-T88IV settings, with only the model and name changed.
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2


            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson Tm-P80
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTMP80, "Epson Tm-P80", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2
            ' Tm-P80 is the TM-T88IV template plus transport settings: a 250 delay,
            ' SendWholePacket and a 512 SendBufferSize. The DPP 250 and DPP 350 are the only other
            ' entries that set SendWholePacket.
            PrinterConfig.PrinterDelay = 250
            PrinterConfig.SendWholePacket = True
            PrinterConfig.SendBufferSize = 512

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Orient BTP-R580 II 80mm thermal Printer
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.OrientBTPR580II, "Orient BTP-R580 II", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' Same as the TM-T88IV template apart from the model and name.
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson Tm-TA88IV 57mm same as T88IV but 35 chars
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTMT88IV57mm, "Epson Tm-T88IV 57mm", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' The 57 mm variant. Its only difference from the TM-T88IV template is 35 columns, and
            ' it is the only entry that calls SetUp35WidthPrinter.
            PrinterConfig.MaxWidth = 35
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp35WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'sam 4s
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.Sam4S, "Sam 4S", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 90
            ' SupportsStatus is set only on Sam 4S and the two TM-T70 entries. These same three
            ' are the ones with BarCodeHeight 90.
            PrinterConfig.SupportsStatus = True
            PrinterConfig.PrinterDelay = 10
            PrinterConfig.BarCodeWidth = 2

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson TM-70II
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTMT70II, "Epson TM-T70II", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 90
            PrinterConfig.SupportsStatus = True
            ' The TM-T70II and TM-T70 entries are identical apart from their model and name, and
            ' both use a delay of 20.
            PrinterConfig.PrinterDelay = 20
            PrinterConfig.BarCodeWidth = 2

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson TM-70
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTMT70, "Epson TM-T70", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 90
            PrinterConfig.SupportsStatus = True
            PrinterConfig.PrinterDelay = 20
            PrinterConfig.BarCodeWidth = 2

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Hypercom
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonPrinterH6000, "Epson H6000 Receipt", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' Another copy of the TM-T88IV template. The slip entry for the same hardware comes
            ' later with different flags.
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Zebra
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.ZebraTTP2030, "Zebra TTP 2030", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' 40 columns, with the Zebra-only LabelCutBytes on both cutters. Its PoundChar and
            ' EuroChar codes are shared only with the two DPP belt entries.
            PrinterConfig.MaxWidth = 40
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(163)
            PrinterConfig.EuroChar = Chr(128)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = LabelCutBytes
            PrinterConfig.TotalCutterBytes = LabelCutBytes
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp40WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)


            '2" = 20c = 30dpi
            '3" = 40c = 40dpi

            'Zebra
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.ZebraKR403, "Zebra KR403", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' The ZPL entry. Its cutter bytes come from the ^CP0 string below rather than from one
            ' of the local arrays.
            PrinterConfig.MaxWidth = 40
            PrinterConfig.MaxHeight = 0
            ' These are multi-character strings, unlike the single characters on every other
            ' entry. Code that substitutes PoundChar or EuroChar into a line must not assume a
            ' length of one.
            PrinterConfig.PoundChar = "_9C"
            PrinterConfig.EuroChar = "_15"
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2
            PrinterConfig.PrintType = cPrinterConfig.ePrintType.eZPL
            ' CharHeight and CharWidth are set only on this entry, and they match the figures in
            ' the note just above the Zebra entries.
            PrinterConfig.CharHeight = 30
            PrinterConfig.CharWidth = 20

            ' The ^CP0 text is converted with cUtilities.StringToByteArray and passed to
            ' AddToArray once for each cutter property. Both properties were set to Nothing a few
            ' lines up, so what they end up holding depends on how AddToArray treats a Nothing
            ' target.
            Dim seCP0 As Byte() = cUtilities.StringToByteArray("^CP0")
            AddToArray(seCP0, PrinterConfig.PartialCutterBytes)
            AddToArray(seCP0, PrinterConfig.TotalCutterBytes)

            SetUp40WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'displaypos PinPad tempremental
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.PartnerTeqPinpadBuiltIn, "PartnerTeq Built In", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            ' The TM-T88IV template plus a 300 SendBufferSize. SendBufferSize is set on only five
            ' entries: 512, 300, 997, and 255 on both DPP belts.
            PrinterConfig.SendBufferSize = 300
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            ' Passes False as the third argument, as TextFile, Unknown and the four sized TM-L90
            ' entries do. It has no cutters, 40 columns and barcode width 0.
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.Journal, "Journal", False, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 40
            PrinterConfig.MaxHeight = 0
            ' A literal character rather than a Chr value, so it does not go through the code page
            ' conversion the other entries' Chr calls use.
            PrinterConfig.PoundChar = "£"
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 0

            SetUp40WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)


            'Hypercom
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonPrinterH6000Slip, "Epson H6000 Slip", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            ' SlipPrinter is set on this entry only. It also turns logo support off, which the
            ' H6000 Receipt entry leaves on.
            PrinterConfig.SlipPrinter = True
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.ODP200H_II, "ODP 200 H-II", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' Same as the TM-T88IV template apart from the model and name.
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 20
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Old Printer
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTMU220b, "Epson U220b - 33 Width", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' 33 columns with no logo and barcode start 0. The Bixolon entry below repeats these
            ' settings exactly.
            PrinterConfig.MaxWidth = 33
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp33WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Bixolon KP
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.BIXOLONKPenang, "BIXOLON KP", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' Identical to the U220b entry apart from the model and its name.
            PrinterConfig.MaxWidth = 33
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp33WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'CustomTG2480 80mm Printer
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.CustomTG2480, "Custom TG2480 80mm", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.BarCodeWidth = 2

            ' ReDim gives this entry its own five-byte arrays instead of one of the shared locals.
            ' The partial and total sequences built here are identical.
            ReDim PrinterConfig.PartialCutterBytes(4)
            PrinterConfig.PartialCutterBytes(0) = 10
            PrinterConfig.PartialCutterBytes(1) = 10
            PrinterConfig.PartialCutterBytes(2) = 10
            PrinterConfig.PartialCutterBytes(3) = 27
            PrinterConfig.PartialCutterBytes(4) = 105

            ReDim PrinterConfig.TotalCutterBytes(4)
            PrinterConfig.TotalCutterBytes(0) = 10
            PrinterConfig.TotalCutterBytes(1) = 10
            PrinterConfig.TotalCutterBytes(2) = 10
            PrinterConfig.TotalCutterBytes(3) = 27
            PrinterConfig.TotalCutterBytes(4) = 105

            PrinterConfig.SupportsBarcode = True
            ' BarCodeStartPos and BarCodeHeight are set only after the cutter arrays, but the
            ' order makes no difference because they are independent properties.
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0

            SetUp42WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'IBM
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.IBMSureMark4610, "IBM SureMark 4610", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 38
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.BarCodeWidth = 2

            ' The IBM entry builds its own arrays as well. Its partial and total sequences differ
            ' only in the last element.
            ReDim PrinterConfig.PartialCutterBytes(4)
            PrinterConfig.PartialCutterBytes(0) = 10
            PrinterConfig.PartialCutterBytes(1) = 10
            PrinterConfig.PartialCutterBytes(2) = 10
            PrinterConfig.PartialCutterBytes(3) = 27
            PrinterConfig.PartialCutterBytes(4) = 109

            ReDim PrinterConfig.TotalCutterBytes(4)
            PrinterConfig.TotalCutterBytes(0) = 10
            PrinterConfig.TotalCutterBytes(1) = 10
            PrinterConfig.TotalCutterBytes(2) = 10
            PrinterConfig.TotalCutterBytes(3) = 27
            PrinterConfig.TotalCutterBytes(4) = 105
            ' SendBufferSize 997 is the largest buffer any entry sets.
            PrinterConfig.SendBufferSize = 997
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0

            ' SetUp38WidthPrinter is also used by the TM-L90 ZZSmall label entry, which likewise
            ' has 38 columns.
            SetUp38WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            ' 32 columns with no cutters. It is the only entry that calls SetUp32WidthPrinter.
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.DPP250, "DPP 250 Belt", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 32
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(163)
            PrinterConfig.EuroChar = Chr(128)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            ' The largest delay, 500, is combined with SendWholePacket and a 255-byte buffer. The
            ' DPP 350 entry uses the same three values.
            PrinterConfig.PrinterDelay = 500
            PrinterConfig.SendWholePacket = True
            PrinterConfig.SendBufferSize = 255
            PrinterConfig.BarCodeWidth = 2

            SetUp32WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'DPP350
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.DPP350, "DPP 350 Belt", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' Same as the DPP 250 entry except for 47 columns and the matching 47-column helper.
            PrinterConfig.MaxWidth = 47
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(163)
            PrinterConfig.EuroChar = Chr(128)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.PrinterDelay = 500
            PrinterConfig.SendWholePacket = True
            PrinterConfig.SendBufferSize = 255
            PrinterConfig.BarCodeWidth = 2

            SetUp47WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            ' Pairs a PoundChar of Chr(156) with a EuroChar of Chr(128). Ingenico and Verifone use
            ' the same pair.
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.VX670, "Vx670", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            PrinterConfig.MaxWidth = 42
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(128)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = False
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            ' The only entry whose SetUp helper is not named after its MaxWidth: it has 42 columns
            ' but calls SetUpStdWidthPrinter.
            SetUpStdWidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.IngenicoIWL250, "Ingenico iwl250", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' 24 columns with logo, barcodes and cutters all off. The TM-L90 roll entry also calls
            ' SetUp24WidthPrinter.
            PrinterConfig.MaxWidth = 24
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(128)
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = False
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp24WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.VeriFoneT650p, "Verifone T650p", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' 27 columns, otherwise the same as the Ingenico entry. It is the only caller of
            ' SetUp27WidthPrinter.
            PrinterConfig.MaxWidth = 27
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(128)
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = False
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp27WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson 48 Text Character width + CT-S2000
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.CT_S2000, "CT-S2000", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            'so that each font character is same width
            PrinterConfig.MaxWidth = 48
            ' At 48 columns this is the widest entry, and the only one that calls
            ' SetUp48WidthPrinter.
            PrinterConfig.MaxHeight = 0
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.SupportsGraphicLogo = True
            PrinterConfig.PartialCutterBytes = PartialCutterBytes
            PrinterConfig.TotalCutterBytes = LabelTotalCutter
            PrinterConfig.SupportsBarcode = True
            ' Barcode start 45, shared with the CBM 1000 and TM-T88II entries, on an otherwise
            ' standard receipt template.
            PrinterConfig.BarCodeStartPos = 45
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 2

            SetUp48WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'label printers

            'Epson 2.5 inch roll
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTML90, "Epson TM-L90", True, EposDatabase.cPrintersRec.eNumLabelSize.None)
            ' The roll entry passes True and label size None. The four sized TM-L90 entries below
            ' pass False with a real label size, and so are told apart from this one only by those
            ' two arguments.
            PrinterConfig.MaxWidth = 24
            PrinterConfig.MaxHeight = 6
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            ' LabelPrinter is set only on the five TM-L90 entries. They are also the only ones
            ' given RollNextLabelBytes and LeftMarginBytes.
            PrinterConfig.LabelPrinter = True
            PrinterConfig.RollNextLabelBytes = NextLabelBytes
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            ' The label entries use barcode width 1; every receipt entry with barcodes uses 2.
            PrinterConfig.BarCodeWidth = 1
            PrinterConfig.LeftMarginBytes = LeftMarginBytes

            SetUp24WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson 1.99 x 1.4
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTML90, "Epson TM-L90", False, EposDatabase.cPrintersRec.eNumLabelSize.Small)
            ' Small label: 23 columns by 6 lines. It is the only caller of SetUp23WidthPrinter.
            PrinterConfig.MaxWidth = 23
            PrinterConfig.MaxHeight = 6
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.LabelPrinter = True
            PrinterConfig.RollNextLabelBytes = NextLabelBytes
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 1
            PrinterConfig.LeftMarginBytes = LeftMarginBytes

            SetUp23WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson 1.99 x 1.9
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTML90, "Epson TM-L90", False, EposDatabase.cPrintersRec.eNumLabelSize.ZSmall)
            ' ZSmall label: 30 columns by 7 lines, with the 30-column helper.
            PrinterConfig.MaxWidth = 30
            PrinterConfig.MaxHeight = 7
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.LabelPrinter = True
            PrinterConfig.RollNextLabelBytes = NextLabelBytes
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 1
            PrinterConfig.LeftMarginBytes = LeftMarginBytes

            SetUp30WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson 1.99 x 2.3
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTML90, "Epson TM-L90", False, EposDatabase.cPrintersRec.eNumLabelSize.ZZSmall)
            ' ZZSmall label: 38 columns by 7 lines, which reuses the same 38-column helper as the
            ' IBM entry.
            PrinterConfig.MaxWidth = 38
            PrinterConfig.MaxHeight = 7
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.LabelPrinter = True
            PrinterConfig.RollNextLabelBytes = NextLabelBytes
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 1
            PrinterConfig.LeftMarginBytes = LeftMarginBytes


            SetUp38WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

            'Epson 1.3 x 1.0
            PrinterConfig = New cPrinterConfig(cPrinters.eNumPrinterModels.EpsonTML90, "Epson TM-L90", False, EposDatabase.cPrintersRec.eNumLabelSize.XTRASmall)
            ' XTRASmall label: 22 columns by 7 lines, the narrowest entry in the table.
            PrinterConfig.MaxWidth = 22
            PrinterConfig.MaxHeight = 7
            PrinterConfig.PoundChar = Chr(156)
            PrinterConfig.EuroChar = Chr(213)
            PrinterConfig.LabelPrinter = True
            PrinterConfig.RollNextLabelBytes = NextLabelBytes
            PrinterConfig.SupportsGraphicLogo = False
            PrinterConfig.PartialCutterBytes = Nothing
            PrinterConfig.TotalCutterBytes = Nothing
            PrinterConfig.SupportsBarcode = True
            PrinterConfig.BarCodeStartPos = 0
            PrinterConfig.BarCodeHeight = 0
            PrinterConfig.BarCodeWidth = 1
            PrinterConfig.LeftMarginBytes = LeftMarginBytes
            ' FontSize is assigned only here. Every other entry keeps whatever default
            ' cPrinterConfig gives it.
            PrinterConfig.FontSize = NormalTextBytes

            ' The last entry added. After this the table is complete and the Is Nothing guard
            ' skips the whole block on later calls.
            SetUp22WidthPrinter(PrinterConfig)
            m_CollModelConfig.AddItem(PrinterConfig.Key, PrinterConfig)

        End If

    End Sub

End Class
