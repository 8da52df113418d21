Public Class cBarcodes

    Public Class cPriceFromBarCodeResult
    End Class

End Class
