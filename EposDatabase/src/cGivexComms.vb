''' <summary>
''' Requests to the Givex gift-card and loyalty host, over the connections added to it.
''' </summary>
Public Class cGivexComms

    Public Enum eLanguage
        English
    End Enum

    Public Enum eTransactionMessages
        Points_Redemption
    End Enum

    Public Class cGivexAddress
    End Class

    Public Class cMakeRequestResult
    End Class

    Public Class cGivexBase
    End Class

    Public Class cActivationRequest : Inherits cGivexBase
    End Class

    Public Class cBalanceEnquiry : Inherits cGivexBase
    End Class

    Public Class cForcedRedemptionRequest : Inherits cGivexBase
    End Class

    Public Class cGiftCardCancelRequest : Inherits cGivexBase
    End Class

    Public Class cIncrementBalance : Inherits cGivexBase
    End Class

    Public Class cIssuePointsRequest : Inherits cGivexBase
    End Class

    Public Class cLoyaltyCancelRequest : Inherits cGivexBase
    End Class

    Public Class cRedeemLoyaltyRequest : Inherits cGivexBase
    End Class

End Class
