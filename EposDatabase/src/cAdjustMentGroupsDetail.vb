Public Class cAdjustMentGroupsDetail
End Class
