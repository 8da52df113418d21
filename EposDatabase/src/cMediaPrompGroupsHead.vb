Public Class cMediaPrompGroupsHead
    Inherits cRecordset

    Public Class cMediaPrompGroupsHeadRec
    End Class

End Class
