Public Class cKPKVOptions

    Public Class cKPKVOptionsRec
    End Class

    Public Enum ePrinterRecType
        eInvoicePrinters
        eKitchen
        eKitchenVideo
        eKP
        eKpPrinter
        eKV
        eKVM2
        eOption_Kitchen_Printer
        eOption_KitchenVideo
        eOrderPrinters
        ePrinter
        eprtKP
        eprtKV
        eReceipt
        Kitchen1
        Kitchen_Printer
        Kitchen_Video
        KP
        KV
        ReceiptPrinter
    End Enum

End Class
