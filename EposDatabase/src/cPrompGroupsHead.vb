Public Class cPrompGroupsHead
    Inherits cRecordset

    Public Class cPrompGroupsHeadRec
    End Class

End Class
