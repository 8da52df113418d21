''' <summary>
''' One Barcodes row: its ID, the PLU number it belongs to and the barcode text, read from the
''' current row.
''' </summary>
Public Class cBarcodeRec

    Public m_lID As Long
    Public m_lPluNo As Long
    Public m_szBarCode As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lID = objRs.LongValue("ID")
        m_lPluNo = objRs.LongValue("PluNo")
        m_szBarCode = objRs.StringValue("Barcode")
    End Sub

End Class
