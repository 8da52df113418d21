''' <summary>
''' The till's client of the Logic Group loyalty host: members, sales, rewards and vouchers.
''' </summary>
Public Class cLogicGroupLoyalty

    Public Class cInitHostResult
    End Class

    Public Class cGetMemberV1Result
    End Class

    Public Class cOnSaleResult
    End Class

    Public Class cCancelSaleResult
    End Class

    Public Class cRedeemVoucherResult
    End Class

    Public Class Reward
    End Class

End Class
