Public Class cDateRestrictionsRec

    Public m_dtFromDate As Date
    Public m_dtToDate As Date
    Public m_Enabled As Boolean = True

    ''' <summary>The kind of item restricted; the adjustments' dates are DATERESTRICT_HAPPYHOUR (enumAdjustments), the rear images' RearImages (enumRearImageCapture).</summary>
    Public Enum eNumRestrictionTypes
        DATERESTRICT_HAPPYHOUR = 0
        enumAdjustments = DATERESTRICT_HAPPYHOUR
        ePromptGroups = 3
        RearImages = 4
        enumRearImageCapture = RearImages
    End Enum

End Class
