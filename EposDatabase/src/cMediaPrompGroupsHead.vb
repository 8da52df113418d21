Public Class cMediaPrompGroupsHead

    Public Class cMediaPrompGroupsHeadRec
    End Class

End Class
