Public Class cMembershipSchemes

    Public Class cMembershipSchemesRec
    End Class

End Class
