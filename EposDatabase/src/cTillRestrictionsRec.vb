Public Class cTillRestrictionsRec

    Public Enum eNumRestrictionTypes
        ePromptGroups
        m_kiImage
        RearImages
    End Enum

End Class
