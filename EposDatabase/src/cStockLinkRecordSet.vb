Public Class cStockLinkRecordSet
    Inherits cRecordset

    Public Enum enumControlType
        ControlAccountRef
        eBillRef
        eInvoice
    End Enum

End Class
