Public Class cLoyaltyStampCardQualifyItems
    Inherits cRecordset
End Class
