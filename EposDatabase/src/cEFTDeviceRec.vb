Public Class cEFTDeviceRec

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
