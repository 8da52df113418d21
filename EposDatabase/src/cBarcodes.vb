Public Class cBarcodes
    Inherits cRecordset

    Public Class cPriceFromBarCodeResult
    End Class

End Class
