Public Class cDietaryRequirementsRec

    Public m_bAppliesToAll As Boolean
    Public m_bInUse As Boolean
    Public m_lOffset As Long

End Class
