Public Class cReasonCodesRec
End Class
