Public Class cPrompGroupsHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PromptGroupsHead")
    End Sub

    Public Class cPrompGroupsHeadRec

        Public m_lPromptGroupNo As Long
        Public m_szPrompt As String

    End Class

End Class
