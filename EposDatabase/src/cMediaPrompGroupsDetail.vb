Public Class cMediaPrompGroupsDetail
    Inherits cRecordset

    Public Class cMediaPrompGroupsDetailRec
    End Class

    Public Enum ePromptType
        Cancel
        Disallow
        eAMOUNT_MINUS
        eAMOUNT_PLUS
    End Enum

End Class
