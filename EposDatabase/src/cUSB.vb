''' <summary>
''' Declares the device-type enum of cDeviceInfo, where eCashDrawer equals CashDrawer (2) and
''' Printer equals ePrinter (7), so each pair is one value.
''' </summary>
Public Class cUSB

    Public Class cDeviceInfo

        Public Enum eNumDeviceType
            Unknown
            All
            CashDrawer
            Dallas
            eByString
            eCashDrawer = CashDrawer
            eEpsonReceiptPrinter = 6
            ePrinter
            MagCard
            Printer = ePrinter
            Scanner = 10
        End Enum

    End Class

    Public Class cMSRData
    End Class

    Public Class InputReport
    End Class

End Class
