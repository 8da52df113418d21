Public Class cMembershipSchemesAdjustments

    Public Class cMembershipSchemesAdjustmentsRec
    End Class

End Class
