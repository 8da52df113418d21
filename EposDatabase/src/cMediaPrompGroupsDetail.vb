Public Class cMediaPrompGroupsDetail
    Inherits cRecordset

    Public Class cMediaPrompGroupsDetailRec

        Public m_lOffset As Long
        Public m_szButtonText As String

    End Class

    Public Enum ePromptType
        Cancel
        Disallow
        eAMOUNT_MINUS
        eAMOUNT_PLUS
    End Enum

End Class
