Public Class cTillRestrictionsRec

    Public m_iTerminalNo As Integer

    ''' <summary>The kind of item restricted; the rear images' terminals are RearImages (m_kiImage).</summary>
    Public Enum eNumRestrictionTypes
        ePromptGroups = 0
        RearImages = 2
        m_kiImage = RearImages
    End Enum

End Class
