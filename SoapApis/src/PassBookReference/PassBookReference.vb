Namespace PassBookReference

    Public Class cVoucherResult
    End Class

End Namespace
