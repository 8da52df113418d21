Public Class cMembershipSchemes
    Inherits cRecordset

    Public Class cMembershipSchemesRec
    End Class

End Class
