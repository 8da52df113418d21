Public Class cMembershipSchemes
End Class
