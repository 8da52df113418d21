''' <summary>The fields the receipt designer offers, with examples from this terminal and the site's options.</summary>
Public Class cReceiptFields

    ''' <summary>
    ''' Terminal whose description and number make the Terminal and Transaction No examples; when it
    ''' is Nothing they become "Till 1" and "1".
    ''' </summary>
    Private ReadOnly m_objThisEcr As cECRRec
    ''' <summary>
    ''' Called on every GetFields, so the header example follows the options as they are at that
    ''' moment; the function or its result may be Nothing.
    ''' </summary>
    Private ReadOnly m_fnOptions As Func(Of cOptionsRec)

    ''' <summary>
    ''' Either argument may be Nothing; GetFields then uses fixed examples.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal fnOptions As Func(Of cOptionsRec))
        m_objThisEcr = objThisEcr
        m_fnOptions = fnOptions
    End Sub

    ''' <summary>A field as wide as iWidth, or as its example where that is longer.</summary>
    Private Shared Function Field(ByVal eLine As CustomControl.ReceiptDesign.eLineType, ByVal eField As CustomControl.ReceiptDesign.eFieldType, ByVal szDesc As String,
                                  ByVal szExample As String, ByVal eJustify As StringAlignment, Optional ByVal iWidth As Integer = 1) As cReceiptFieldsRec
        ' m_szColWidth holds the width as text, the larger of iWidth and the example's length:
        ' "Item Description" at iWidth 34 gives "34", and "Header" at the default 1 gives "6". A
        ' longer example always widens the field.
        Return New cReceiptFieldsRec With {.m_eLineType = eLine, .m_eFieldType = eField, .m_szDesc = cUsrTxt.Txt(szDesc), .m_szExampleText = szExample,
                                          .m_szColWidth = CStr(Math.Max(iWidth, szExample.Length)), .m_eJustfiy = eJustify}
    End Function

    Public Function GetFields() As List(Of cReceiptFieldsRec)
        ' With no options the location is empty, and the header example falls back to "Header".
        Dim objOptions As cOptionsRec = If(m_fnOptions Is Nothing, Nothing, m_fnOptions())
        Dim szLocation As String = If(objOptions Is Nothing, String.Empty, objOptions.LocationCode)
        Dim szTill As String = If(m_objThisEcr Is Nothing, "Till 1", m_objThisEcr.Description)
        Dim szTillNo As String = If(m_objThisEcr Is Nothing, "1", CStr(m_objThisEcr.EcrNo))
        ' The one-letter names stand for the receipt section each field goes on: header,
        ' transaction info, items, tax, payments and footer.
        Dim eNear As StringAlignment = StringAlignment.Near, eFar As StringAlignment = StringAlignment.Far, eCentre As StringAlignment = StringAlignment.Center
        Dim L = CustomControl.ReceiptDesign.eLineType.eHeaderLine, T = CustomControl.ReceiptDesign.eLineType.eTransactionInfoLine
        Dim I = CustomControl.ReceiptDesign.eLineType.eItems, X = CustomControl.ReceiptDesign.eLineType.eTax
        Dim P = CustomControl.ReceiptDesign.eLineType.ePayments, F = CustomControl.ReceiptDesign.eLineType.eFooterLine
        ' An item or tax field is as wide as its column on the plain receipt's item and tax lines across the designer's 47
        ' columns (quantity 4, amount 9, description the rest), so the template prints whole what that receipt prints; on a
        ' narrower printer the print cuts the description where the next field on its line starts.
        Dim iQty As Integer = 4, iAmount As Integer = 9, iDesc As Integer = 47 - iQty - iAmount
        ' Fields come section by section from header to footer. Examples are built at the time of
        ' the call, so the date is the current time in 14 characters as dd/MM/yy HH:mm, and
        ' Transaction No is the till number followed by "0001", so till 3 gives "30001".
        Return New List(Of cReceiptFieldsRec) From {
            Field(L, CustomControl.ReceiptDesign.eFieldType.eHeaderInfo, "Header Line", If(szLocation.Length > 0, szLocation, "Header"), eCentre),
            Field(L, CustomControl.ReceiptDesign.eFieldType.eText, "Text", "Text", eNear),
            Field(L, CustomControl.ReceiptDesign.eFieldType.eLine, "Line", "----------", eNear),
            Field(T, CustomControl.ReceiptDesign.eFieldType.eDateField, "Date And Time", DateTime.Now.ToString("dd/MM/yy HH:mm"), eNear),
            Field(T, CustomControl.ReceiptDesign.eFieldType.eClerkField, "Clerk", "Clerk", eNear),
            Field(T, CustomControl.ReceiptDesign.eFieldType.eTillDesc, "Terminal", szTill, eNear),
            Field(T, CustomControl.ReceiptDesign.eFieldType.eTransNo, "Transaction No", szTillNo & "0001", eFar),
            Field(T, CustomControl.ReceiptDesign.eFieldType.eTransInfo, "Transaction Info", "Table 1", eNear),
            Field(T, CustomControl.ReceiptDesign.eFieldType.eItemCount, "Item Count", "3", eFar),
            Field(I, CustomControl.ReceiptDesign.eFieldType.eQty, "Quantity", "1", eNear, iQty),
            Field(I, CustomControl.ReceiptDesign.eFieldType.eDescription, "Description", "Item Description", eNear, iDesc),
            Field(I, CustomControl.ReceiptDesign.eFieldType.eValue, "Value", "10.00", eFar, iAmount),
            Field(X, CustomControl.ReceiptDesign.eFieldType.eTaxCurrAmount, "Tax Description", "VAT", eNear, iDesc),
            Field(X, CustomControl.ReceiptDesign.eFieldType.eTaxTotalAmount, "Tax Amount", "1.67", eFar, iAmount),
            Field(P, CustomControl.ReceiptDesign.eFieldType.ePayDesc, "Payment", "Cash", eNear),
            Field(P, CustomControl.ReceiptDesign.eFieldType.ePayTotalAmount, "Payment Amount", "20.00", eFar),
            Field(P, CustomControl.ReceiptDesign.eFieldType.eTotalField, "Total", "10.00", eFar),
            Field(P, CustomControl.ReceiptDesign.eFieldType.eChangeField, "Change", "10.00", eFar),
            Field(F, CustomControl.ReceiptDesign.eFieldType.eText, "Text", "Thank You", eCentre),
            Field(F, CustomControl.ReceiptDesign.eFieldType.eLine, "Line", "----------", eNear)}
    End Function

End Class
