''' <summary>
''' The SagePay hospitality card-payment link.
''' </summary>
Public Class cSagePayHosp

    Public Class cStartServerResult
    End Class

End Class
