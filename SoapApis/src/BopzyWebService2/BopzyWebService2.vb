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
        DiscountPercentage
        Free
        None
    End Enum

    Public Class EMoney
    End Class

    Public Class Identity
    End Class

    Public Class Item
    End Class

    Public Enum ItemType
        None
    End Enum

    Public Class LoyaltyItem
    End Class

    Public Class Points
    End Class

    Public Class Product
    End Class

    Public Class SignedTerminalIdentity
    End Class

    Public Class TerminalIdentity
    End Class

    Public Class Voucher
    End Class

End Namespace
