''' <summary>An allergen's state on a transaction: whether it was chosen, and whether it applies to every item.</summary>
Public Class cAllergenRec

    Public m_lOffset As Long
    Public Desctiption As String = String.Empty
    Public m_bApplysToAll As Boolean
    Public m_bSelected As Boolean

End Class
