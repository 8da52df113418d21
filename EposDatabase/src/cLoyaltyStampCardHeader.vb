Public Class cLoyaltyStampCardHeader
End Class
