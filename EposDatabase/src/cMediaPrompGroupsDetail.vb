Public Class cMediaPrompGroupsDetail

    Public Class cMediaPrompGroupsDetailRec
    End Class

End Class
