''' <summary>
''' Wraps the enumeration of restriction kinds that PriceLevelRestrictions rows use.
''' </summary>
Public Class cPriceLevelRestrictionsRec

    Public Enum eNumRestrictionTypes
        ePromptGroups
        eResTypeAdjust
        ONLY_FOR_OTHER
    End Enum

End Class
