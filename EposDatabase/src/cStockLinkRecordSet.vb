Public Class cStockLinkRecordSet

    Public Enum enumControlType
        ControlAccountRef
        eBillRef
        eInvoice
    End Enum

End Class
