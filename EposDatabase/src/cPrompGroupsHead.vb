Public Class cPrompGroupsHead

    Public Class cPrompGroupsHeadRec
    End Class

End Class
