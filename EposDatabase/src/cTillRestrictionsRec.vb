Public Class cTillRestrictionsRec

    Public m_iTerminalNo As Integer

    Public Enum eNumRestrictionTypes
        ePromptGroups
        m_kiImage
        RearImages
    End Enum

End Class
