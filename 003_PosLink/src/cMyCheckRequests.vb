''' <summary>
''' The till's client of the MyCheck pay-at-table service: opening tables, table status and payments.
''' </summary>
Public Class cMyCheckRequests

    Public Class cPaymentResult

        Public Class cMyCheckItem
        End Class

        Public Class cMyCheckDiscount
        End Class

    End Class

    Public Class cTableOpenTableResult
    End Class

    Public Class cTableUpdateStatusResult
    End Class

End Class
