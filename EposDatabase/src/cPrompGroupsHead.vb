Public Class cPrompGroupsHead
    Inherits cRecordset

    Public Class cPrompGroupsHeadRec

        Public m_lPromptGroupNo As Long
        Public m_szPrompt As String

    End Class

End Class
