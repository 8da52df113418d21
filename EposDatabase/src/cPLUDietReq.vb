Public Class cPLUDietReq

    Public Class cPluDietReqHead
    End Class

End Class
