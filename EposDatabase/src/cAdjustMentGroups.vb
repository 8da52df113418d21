Public Class cAdjustMentGroups
End Class
