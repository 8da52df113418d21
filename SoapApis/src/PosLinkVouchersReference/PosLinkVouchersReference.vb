Namespace PosLinkVouchersReference

    Public Class cOnIssueMultiVoucherResult
    End Class

    Public Class cOnIssueVoucherResult
    End Class

    Public Class cOnIssueVoucherResult2
    End Class

    Public Class cOnUseVoucherResult
    End Class

    Public Class cServiceTestResult
    End Class

    Public Class cSetUpdateDateResult
    End Class

    Public Enum eNumErrorStatus
        NoError
        WebServiceCallFailed
    End Enum

    Public Enum eVoucherOffsetType
        eAdjustment
        eMedia
        ePLU
    End Enum

End Namespace
