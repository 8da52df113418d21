''' <summary>
''' A UserControl that holds the kinds of voucher field and ObjectClass, the settings of one field:
''' its kind, text, font style, justification, double height and width, and a Deleted flag.
''' </summary>
Public Class VoucherDesign
    Inherits UserControl
    Public Enum eFieldType
        Change
        ClerkName
        DateTime
        FooterText
        HeadingText
        ItemCount
        ItemDescription
        ItemQuantity
        ItemValue
        MediaDescription
        MediaValue
        ''' <summary>
        ''' None is 11, not 0, so a new ObjectClass starts with FieldType Change.
        ''' </summary>
        None
        SalesTotal
        TerminalDescription
        TransactionInfoText
        TransactionNo
        UserText
        VatDescription
        VatValue
    End Enum

    Public Class ObjectClass
        Public Property Deleted As Boolean
        Public Property DoubleHeight As Object
        Public Property DoubleWidth As Object
        Public Property FieldType As eFieldType
        Public Property FontStyle As Object
        Public Property Justification As Object
        Public Property Text As Object

        ''' <summary>A copy of the field as it is now (the values it holds, not the objects they point to).</summary>
        Public Function Clone() As Object
            Return Me.MemberwiseClone()
        End Function
    End Class
End Class
