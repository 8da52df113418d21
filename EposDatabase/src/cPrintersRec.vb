''' <summary>One printer of the site: a row of the Printers table.</summary>
Public Class cPrintersRec

    ' Bits of the PrinterFlags1 column (the second, third and fifth are read in this order by the test print).
    <Flags> Public Enum eNumFlags1
        ''' <summary>
        ''' Each member is one bit of PrinterFlags1, and InitFromDatabase tests each with And. A
        ''' stored 36 (32 + 4), for example, sets only DontSendGraphicLogo and CutAfterEachItem.
        ''' Bits with no member here are ignored.
        ''' </summary>
        AutoBackupRedirect = 2
        DontSendGraphicLogo = 4
        GetPrinterStatus = 16
        CutAfterEachItem = 32
        DisableKPRedirect = 64
        GroupedCondimentsOnLabel = 128
        PrintBarCodeOnLabel = 256
    End Enum

    Public m_bAutoBackupRedirect As Boolean
    Public m_bDontSendGraphicLogo As Boolean
    Public m_bGroupedCondimentsOnLabel As Boolean
    Public m_bPrintBarCodeOnLabel As Boolean
    Public GetPrinterStatus As Boolean
    Public CutAfterEachItem As Boolean
    Public DisableKPRedirect As Boolean
    ''' <summary>
    ''' Only a value above zero counts as attached, in PrinterLinksToECR; zero or less means the
    ''' printer is not attached to an ECR.
    ''' </summary>
    Public m_iAttachedToECR As Integer
    Public m_iBaudRate As Integer
    Public m_iCommPort As Integer
    Public m_iFeedLines As Integer
    Public m_iBackupPrinterNo As Integer
    Public m_lPrinterNo As Long
    Public m_eModelNo As cPrinters.eNumPrinterModels
    Public m_eCommsType As cPrinters.eNumCommsType
    Public m_eBackupMethod As cPrinters.eNumBackupMethod
    Public m_eCodePage As cPrinters.eCodePageOption
    Public m_eHandShakeMethod As cPrinters.eHandShake

    Public Property Description As String = String.Empty
    Public Property IPAddress As String = String.Empty
    Public Property OPOSPort As String = String.Empty
    Public Property WindowsPort As String = String.Empty
    Public Property USBPortNo As Integer
    Public Property TimeOutSeconds As Long
    Public Property LabelSize As eNumLabelSize
    Public Property PrinterType As eNumPrinterType

    ''' <summary>
    ''' Read from the LabelSize column by position: 0 is None, 1 is e1inchLabel and so on up to 5
    ''' for ZZSmall. Reordering these members changes what stored numbers mean.
    ''' </summary>
    Public Enum eNumLabelSize
        None
        e1inchLabel
        Small
        XTRASmall
        ZSmall
        ZZSmall
    End Enum

    ''' <summary>
    ''' The PrinterType column's number: 0 is None, 1 is FiscalPrinter.
    ''' </summary>
    Public Enum eNumPrinterType
        None
        FiscalPrinter
    End Enum

    ''' <summary>
    ''' Reads the row's columns by name into the fields and properties. The enum columns are cast
    ''' without a range check, so a stored number with no matching member is kept as that number.
    ''' </summary>
    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lPrinterNo = rst.LongValue("PrinterNo")
        Description = rst.StringValue("Description")
        m_eModelNo = CType(rst.IntValue("ModelNo"), cPrinters.eNumPrinterModels)
        m_eCommsType = CType(rst.IntValue("CommsType"), cPrinters.eNumCommsType)
        m_iAttachedToECR = rst.IntValue("AttachedToECR")
        m_iBaudRate = rst.IntValue("BaudRate")
        m_iCommPort = rst.IntValue("CommPort")
        m_iFeedLines = rst.IntValue("FeedLines")
        m_eBackupMethod = CType(rst.IntValue("BackupMethod"), cPrinters.eNumBackupMethod)
        m_iBackupPrinterNo = rst.IntValue("BackupPrinterNo")
        m_eCodePage = CType(rst.IntValue("CodePageOption"), cPrinters.eCodePageOption)
        m_eHandShakeMethod = CType(rst.IntValue("HandShake"), cPrinters.eHandShake)
        IPAddress = rst.StringValue("IPAddress")
        OPOSPort = rst.StringValue("OPOSPort")
        WindowsPort = rst.StringValue("WindowsPort")
        USBPortNo = rst.IntValue("USBPortNo")
        TimeOutSeconds = rst.LongValue("TimeOut")
        LabelSize = CType(rst.IntValue("LabelSize"), eNumLabelSize)
        PrinterType = CType(rst.IntValue("PrinterType"), eNumPrinterType)
        ' Every flag field is reassigned from this one column, so calling this again with another
        ' row keeps none of the earlier printer's flags.
        Dim lFlags As Long = rst.LongValue("PrinterFlags1")
        m_bAutoBackupRedirect = (lFlags And eNumFlags1.AutoBackupRedirect) <> 0
        m_bDontSendGraphicLogo = (lFlags And eNumFlags1.DontSendGraphicLogo) <> 0
        GetPrinterStatus = (lFlags And eNumFlags1.GetPrinterStatus) <> 0
        CutAfterEachItem = (lFlags And eNumFlags1.CutAfterEachItem) <> 0
        DisableKPRedirect = (lFlags And eNumFlags1.DisableKPRedirect) <> 0
        m_bGroupedCondimentsOnLabel = (lFlags And eNumFlags1.GroupedCondimentsOnLabel) <> 0
        m_bPrintBarCodeOnLabel = (lFlags And eNumFlags1.PrintBarCodeOnLabel) <> 0
    End Sub

    Public ReadOnly Property FormattedDescriptionWithNumber As String
        Get
            ' Printer 3 described as Kitchen gives "3 - Kitchen".
            Return m_lPrinterNo & " - " & Description
        End Get
    End Property

    ''' <summary>Whether the printer hangs off a terminal (printers attached to an ECR are reached through it).</summary>
    Public ReadOnly Property PrinterLinksToECR As Boolean
        Get
            Return m_iAttachedToECR > 0
        End Get
    End Property

    ''' <summary>The serial port's handshake for the printer's handshake method.</summary>
    Public ReadOnly Property PortHandShake As System.IO.Ports.Handshake
        Get
            ' Only RTS_CTS maps to a hardware handshake; every other handshake method, including a
            ' number with no member, gives None.
            If m_eHandShakeMethod = cPrinters.eHandShake.RTS_CTS Then Return System.IO.Ports.Handshake.RequestToSend
            Return System.IO.Ports.Handshake.None
        End Get
    End Property

End Class
