Public Class cAdjustMentGroups
    Inherits cRecordset
End Class
