Public Class cMembershipSchemesAdjustments
    Inherits cRecordset

    Public Class cMembershipSchemesAdjustmentsRec
    End Class

End Class
