Public Class cPLUDietReq
    Inherits cRecordset

    Public Class cPluDietReqHead
    End Class

End Class
