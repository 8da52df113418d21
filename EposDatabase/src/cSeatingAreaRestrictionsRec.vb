Public Class cSeatingAreaRestrictionsRec

    ''' <summary>The kind of item restricted; a media's areas are saved as MediaSeatingAreaRestriction and checked as eMediaSeating.</summary>
    Public Enum eNumRestrictionTypes
        ePromptGroups = 1
        MediaSeatingAreaRestriction = 2
        eMediaSeating = MediaSeatingAreaRestriction
        RCT_HAPPY_HOUR = 3
    End Enum

End Class
