Public Class cLoyaltyStampCardHeader
    Inherits cRecordset
End Class
