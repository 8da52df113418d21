Public Class cDateRestrictionsRec

    Public Enum eNumRestrictionTypes
        DATERESTRICT_HAPPYHOUR
        enumAdjustments
        enumRearImageCapture
        ePromptGroups
        RearImages
    End Enum

End Class
