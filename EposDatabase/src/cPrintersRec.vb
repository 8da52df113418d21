Public Class cPrintersRec

    Public m_bAutoBackupRedirect As Boolean
    Public m_bDontSendGraphicLogo As Boolean
    Public m_bGroupedCondimentsOnLabel As Boolean
    Public m_bPrintBarCodeOnLabel As Boolean
    Public m_iAttachedToECR As Integer
    Public m_iBaudRate As Integer
    Public m_iCommPort As Integer
    Public m_iFeedLines As Integer
    Public m_lPrinterNo As Long

    Public Enum eNumLabelSize
        None
        e1inchLabel
        Small
        XTRASmall
        ZSmall
        ZZSmall
    End Enum

    Public Enum eNumPrinterType
        FiscalPrinter
    End Enum

End Class
