Public Class cBarcodeRec

    Public m_lID As Long
    Public m_lPluNo As Long
    Public m_szBarCode As String

End Class
