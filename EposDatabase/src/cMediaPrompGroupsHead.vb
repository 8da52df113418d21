Public Class cMediaPrompGroupsHead
    Inherits cRecordset

    Public Class cMediaPrompGroupsHeadRec

        Public m_lPromptGroupNo As Long
        Public m_szPrompt As String

    End Class

End Class
