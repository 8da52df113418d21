Public Class cSeatingAreaRestrictionsRec

    Public Enum eNumRestrictionTypes
        eMediaSeating
        ePromptGroups
        MediaSeatingAreaRestriction
        RCT_HAPPY_HOUR
    End Enum

End Class
