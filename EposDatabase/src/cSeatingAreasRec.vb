Public Class cSeatingAreasRec

    Public Enum eTransactionReceiptPrint
        ePrintAlways
        ePrintNever
        ePrintOnStore
        ePrintPrompt
    End Enum

End Class
