Public Class cAdjustMentGroupsRec
End Class
