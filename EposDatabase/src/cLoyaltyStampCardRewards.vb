Public Class cLoyaltyStampCardRewards
    Inherits cRecordset
End Class
