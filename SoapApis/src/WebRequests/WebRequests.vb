Namespace WebRequests

    Public Class c5LoyaltyRequests

        Public Class cUserProfileResult
        End Class

    End Class

    Public Class cAtreemoRequests

        Public Class cUsePointsResult
        End Class

        Public Enum eMethod
            eBurn
        End Enum

    End Class

End Namespace
