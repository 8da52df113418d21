Public Class cMembershipSchemesAdjustments
    Inherits cRecordset

    Public Class cMembershipSchemesAdjustmentsRec

        Public m_lAdjustmentNo As Long
        Public m_lOffset As Long

    End Class

End Class
