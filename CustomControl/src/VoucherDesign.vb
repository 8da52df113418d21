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
        Public Property FontStyle As Object
        Public Property Justification As Object
        Public Property Text As Object
    End Class
End Class
