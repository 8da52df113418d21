Public Class cEFTDeviceRec

    Public m_bPromptForCustomerPresent As Boolean
    Public m_bPromptForGratuityOnPED As Boolean
    Public m_bPromptForGratuityOnPOS As Boolean
    Public m_dIntegrationVersion As Double
    Public m_iBaudRate As Integer
    Public m_iComPort As Integer

    Public Enum eEFTPrinting
        eBuffered
        ePOSPrinter
        ePrintOnPED
        eUsePosPrinter
        ieNone
    End Enum

    Public Enum eWorldPayType
        ePayAtTable
        ePayPoint
        eTerminal
    End Enum

End Class
