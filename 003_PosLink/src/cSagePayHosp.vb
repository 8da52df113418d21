''' <summary>
''' The SagePay hospitality card-payment link.
''' </summary>
Public Class cSagePayHosp

    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

End Class
