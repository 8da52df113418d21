Public Class ReceiptDesign
    Inherits UserControl
    Public Enum eFieldType
        eChangeField
        eClerkField
        eDateField
        eHeaderInfo
        eItemCount
        eLine
        eTotalField
        eTillDesc
        eTransNo
        eText
        eTransInfo
        eQty
        eDescription
        eValue
        eTaxCurrAmount
        eTaxTotalAmount
        ePayDesc
        ePayTotalAmount
        Change
        ClerkText
        DateTime
        FooterText
        HeadingText
        ItemCount
        ItemDescrip
        ItemQty
        ItemValue
        MediaDescrip
        MediaValue
        None
        SalesTotal
        TerminalText
        TransInfoText
        TransNo
        UserText
        VatDescrip
        VatValue
    End Enum

    Public Enum eLineType
        eHeaderLine
        eTransactionInfoLine
        eItems
        eTax
        ePayments
        eFooterLine
    End Enum

    Public Class ObjectClass
        ''' <summary>The alignments a field offers, as the StringAlignment stored in Justification.</summary>
        Public Enum eJustification
            Left = StringAlignment.Near
            Centre = StringAlignment.Center
            Right = StringAlignment.Far
        End Enum

        Public Property Col As Object
        Public Property DataBaseID As Object
        Public Property Deleted As Boolean
        Public Property DoubleHeight As Object
        Public Property DoubleWidth As Object
        Public Property FieldType As Object
        Public Property FontStyle As Object
        Public Property Justification As StringAlignment
        Public Property LineType As Object
        Public Property MaxWidth As Object
        Public Property Orintation As Object
        Public Property Row As Object
        Public Property Text As Object
        Public Property Zone As Object

        ''' <summary>A copy of the field as it is now (the values it holds, not the objects they point to).</summary>
        Public Function Clone() As ObjectClass
            Return CType(Me.MemberwiseClone(), ObjectClass)
        End Function
    End Class

    Public Class ReceiptDesignEventArgs
        Inherits EventArgs
        Public Property Item As ObjectClass
        Public Property Cols As Integer
        Public Property Rows As Integer
    End Class

    Public Class SepBars
        Public Property Row As Integer
        Public Property Height As Integer
    End Class

    Public Event OnItemEdit(ByVal sender As Object, ByVal e As ReceiptDesignEventArgs)
    Public Event RowColsChanged(ByVal sender As Object, ByVal e As ReceiptDesignEventArgs)

    Public Property Cols As Integer
    Public Property GridSpacing As Integer
    Public Property Rows As Integer
End Class
