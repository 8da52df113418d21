' Field-only message shapes for a loyalty host exchange, with no behaviour of their own.
' BopzyHostResult nests LoyaltyItem rows, a Points value and a Balance, and Balance in turn nests
' Voucher rows, EMoney, Points and ProductOffers. SignedTerminalIdentity wraps a TerminalIdentity
' with a signature and a time stamp. Array fields start as Nothing rather than empty, so readers
' must check them before looping.
Namespace BopzyWebService2

    Public Class AvailableServicesResponse
        Public AvailableServicesResult As BopzyServices()
    End Class

    Public Class Balance
        Public AvailableVouchers As Voucher()
        Public CardRegistered As Boolean
        Public EMoneyBalance As EMoney
        Public PointsBalance As Points
        Public ProductOffers As ProductOffers
    End Class

    Public Class Basket
        Public Items As Item()
    End Class

    Public Class BopzyHostResponse
        Public RRN As String
    End Class

    Public Class BopzyHostResult
        Public AllItems As LoyaltyItem()
        Public Balance As Balance
        ''' <summary>
        ''' DiscountedAmount, SuppliedAmount and TotalDiscount are 32-bit Integers that top out at
        ''' 2,147,483,647. Visual Basic's default overflow checking throws OverflowException when a
        ''' larger result is assigned to them.
        ''' </summary>
        Public DiscountedAmount As Integer
        Public PointsEarned As Points
        Public ReceiptText As String
        Public SuppliedAmount As Integer
        Public TotalDiscount As Integer
        Public TransactionId As Long
    End Class

    Public Class BopzyServices

        Public ServiceName As String
        Public ServiceStatus As String
    End Class

    ''' <summary>
    ''' Every member has an explicit value, so a field of this type left unset, such as
    ''' LoyaltyItem.DiscountType, reads as None (0).
    ''' </summary>
    Public Enum DiscountType
        None = 0
        DiscountPercentage = 1
        Free = 2
    End Enum

    Public Class EMoney
        Public CurrencyCode As String
        Public CurrencyCodeSpecified As Boolean
        Public MinorUnit As Integer
        Public Value As Integer
    End Class

    Public Class Identity
        Public IdentityType As Integer
        Public Token As String
    End Class

    Public Class Item
        Public Code As String
        Public Description As String
        Public Group As String
        Public ItemType As ItemType
        Public Price As Integer
        Public Quantity As Integer
    End Class

    ''' <summary>
    ''' Only None (0) is named. Any other number cast to ItemType is still stored, but ToString
    ''' shows it as its digits.
    ''' </summary>
    Public Enum ItemType
        None = 0
    End Enum

    Public Class LoyaltyItem

        Public Code As String
        Public Description As String
        Public DiscountQuantity As Integer
        Public DiscountType As DiscountType
        Public DiscountValue As Integer
        Public ItemType As ItemType
        Public Price As Integer
    End Class

    Public Class Points
        Public ActualValue As EMoney
        Public ConversionRatio As Double
        Public MinorUnit As Integer
        Public Value As Integer
    End Class

    Public Class Product
        Public Description As String
    End Class

    Public Class ProductOffers
        Public Product As Product()
    End Class

    Public Class SignedTerminalIdentity
        Public Signature As String
        Public TerminalIdentity As TerminalIdentity
        ''' <summary>
        ''' Date is a value type, so an unset TimeStamp holds Date.MinValue rather than Nothing.
        ''' </summary>
        Public TimeStamp As Date
    End Class

    Public Class TerminalIdentity

        Public MID As String
        ''' <summary>
        ''' TransactionId is a Long that defaults to 0 when unset, so a 0 alone does not show
        ''' whether a value was given.
        ''' </summary>
        Public SATN As Long
        Public TID As String
        Public TransactionId As Long
        Public TransactionIdSpecified As Boolean
    End Class

    Public Class Voucher
        Public Code As String
        Public Description As String
        Public Group As String
        Public ItemType As ItemType
        Public Price As Integer
    End Class

End Namespace
