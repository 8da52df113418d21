Public Class cBarcodes
    Inherits cRecordset

    Public Class cPriceFromBarCodeResult

        Public m_dPrice As Double

    End Class

End Class
