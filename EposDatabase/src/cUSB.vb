Public Class cUSB

    Public Class cDeviceInfo

        Public Enum eNumDeviceType
            Unknown
            All
            CashDrawer
            Dallas
            eByString
            eCashDrawer
            eEpsonReceiptPrinter
            ePrinter
            MagCard
            Printer
            Scanner
        End Enum

    End Class

    Public Class cMSRData
    End Class

    Public Class InputReport
    End Class

End Class
