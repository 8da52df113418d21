Public Class cDateRestrictionsRec

    Public m_dtFromDate As Date
    Public m_dtToDate As Date

    Public Enum eNumRestrictionTypes
        DATERESTRICT_HAPPYHOUR
        enumAdjustments
        enumRearImageCapture
        ePromptGroups
        RearImages
    End Enum

End Class
