Namespace BopzyWebService2

    Public Class AvailableServicesResponse
    End Class

    Public Class Balance
    End Class

    Public Class Basket
    End Class

    Public Class BopzyHostResponse
    End Class

    Public Class BopzyHostResult
    End Class

    Public Class BopzyServices
    End Class

    Public Enum DiscountType
        None = 0
        DiscountPercentage = 1
        Free = 2
    End Enum

    Public Class EMoney

        Public CurrencyCodeSpecified As Boolean
    End Class

    Public Class Identity

        Public Token As String
    End Class

    Public Class Item

        Public Code As String
        Public Description As String
        Public Group As String
        Public Price As Integer
        Public Quantity As Integer
    End Class

    Public Enum ItemType
        None = 0
    End Enum

    Public Class LoyaltyItem
    End Class

    Public Class Points

        Public ActualValue As EMoney
        Public ConversionRatio As Double
    End Class

    Public Class Product
    End Class

    Public Class SignedTerminalIdentity

        Public TimeStamp As Date
    End Class

    Public Class TerminalIdentity
    End Class

    Public Class Voucher
    End Class

End Namespace
