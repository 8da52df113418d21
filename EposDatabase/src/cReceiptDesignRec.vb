''' <summary>One field of a receipt template: a row of ReceiptDesignDet (its place, size, style and what it prints).</summary>
Public Class cReceiptDesignRec

    Public m_bDblHeight As Boolean
    Public m_bDblWidth As Boolean
    Public m_lCol As Long
    Public m_lRow As Long
    Public m_lWidth As Long
    Public m_eFieldType As CustomControl.ReceiptDesign.eFieldType
    Public m_eLineType As CustomControl.ReceiptDesign.eLineType
    Public m_eFontStyle As FontStyle
    Public m_eJustification As StringAlignment
    ''' <summary>The zone the field's row belongs to (0 none).</summary>
    Public m_iZone As Integer
    ''' <summary>The text a text field prints.</summary>
    Public m_szText As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lRow = objRs.LongValue("ObjectRow")
        ' The designer counts columns from 1; the print pads a field out to its column from 0.
        m_lCol = objRs.LongValue("ObjectCol") - 1
        m_lWidth = objRs.LongValue("ObjectWidth")
        m_bDblHeight = objRs.BoolValue("DoubleHeight")
        m_bDblWidth = objRs.BoolValue("DoubleWidth")
        m_eFieldType = CType(objRs.IntValue("FieldType"), CustomControl.ReceiptDesign.eFieldType)
        m_eLineType = CType(objRs.IntValue("LineType"), CustomControl.ReceiptDesign.eLineType)
        m_eFontStyle = CType(objRs.IntValue("FontStyle"), FontStyle)
        m_eJustification = CType(objRs.IntValue("Justification"), StringAlignment)
        m_iZone = objRs.IntValue("Zone")
        m_szText = objRs.StringValue("ObjectText")
    End Sub

End Class
