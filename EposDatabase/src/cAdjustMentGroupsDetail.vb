Public Class cAdjustMentGroupsDetail
    Inherits cRecordset
End Class
