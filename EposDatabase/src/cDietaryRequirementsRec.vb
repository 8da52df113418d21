''' <summary>
''' A dietary requirement, filled either from a DietaryRequirements row by InitFromDatabase or from
''' an allergen record by InitFromAllergenRec; m_lOffset is its key in the shared cache.
''' </summary>
Public Class cDietaryRequirementsRec

    Public m_bAppliesToAll As Boolean
    Public m_bInUse As Boolean
    Public m_lOffset As Long
    Public Property Description As String = String.Empty
    Public Property ImageFileName As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lOffset = objRs.LongValue("Offset")
        Description = objRs.StringValue("Description")
        ImageFileName = objRs.StringValue("ImageFileName")
        m_bInUse = objRs.BoolValue("InUse")
        m_bAppliesToAll = objRs.BoolValue("AppliesToAll")
    End Sub

    ''' <summary>Takes an allergen as a dietary requirement in use, its thumbnail as the image.</summary>
    Public Sub InitFromAllergenRec(ByVal objAllergen As cAllergens.cAllergenRec)
        m_lOffset = objAllergen.m_lOffset
        Description = objAllergen.Description
        ImageFileName = objAllergen.ThumbURL
        ' An allergen always counts as in use and never as applying to all items, whatever its own
        ' record holds.
        m_bInUse = True
        m_bAppliesToAll = False
    End Sub

End Class
