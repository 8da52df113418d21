''' <summary>
''' Requests to the Givex gift-card and loyalty host, over the connections added to it.
''' </summary>
Partial Public Class cGivexComms

    ''' <summary>
    ''' The member's name is sent as the first param of every call, so English goes out as
    ''' "English".
    ''' </summary>
    Public Enum eLanguage
        English
    End Enum

    ''' <summary>
    ''' Each member's name is sent as the JSON-RPC method, so renaming one changes what the host is
    ''' asked. TypeDescription shows the name with underscores as spaces, and the three Points_
    ''' members make a request count as loyalty.
    ''' </summary>
    Public Enum eTransactionMessages
        Activation
        Balance
        Forced_Redemption
        Gift_Cancel
        Increment
        Points_Cancel
        Points_Issuance
        Points_Redemption
    End Enum

    Partial Public Class cGivexAddress
    End Class

    Partial Public Class cMakeRequestResult
    End Class

    Partial Public Class cGivexBase
    End Class

    Partial Public Class cActivationRequest : Inherits cGivexBase
    End Class

    Partial Public Class cBalanceEnquiry : Inherits cGivexBase
    End Class

    Partial Public Class cForcedRedemptionRequest : Inherits cGivexBase
    End Class

    Partial Public Class cGiftCardCancelRequest : Inherits cGivexBase
    End Class

    Partial Public Class cIncrementBalance : Inherits cGivexBase
    End Class

    Partial Public Class cIssuePointsRequest : Inherits cGivexBase
    End Class

    Partial Public Class cLoyaltyCancelRequest : Inherits cGivexBase
    End Class

    Partial Public Class cRedeemLoyaltyRequest : Inherits cGivexBase
    End Class

End Class
