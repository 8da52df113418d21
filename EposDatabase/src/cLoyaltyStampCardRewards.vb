Public Class cLoyaltyStampCardRewards
End Class
