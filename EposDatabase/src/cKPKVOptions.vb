Public Class cKPKVOptions
    Inherits cRecordset

    Public Class cKPKVOptionsRec

        Public Enum eFlags1
            eBannerCovers
            eClerkHasEcrBasedDefaultFloorPlan
            eConsolidateKV
            eNoW_NotAsWaiting
            eOverriddenGlobalVideo
            eSendIgnorePriority
            eWantKPCats
            KpCategory
            KpConsolidate
            KpPrintIfForced
            KpSeatsInSeatingNumberOrder
        End Enum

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
