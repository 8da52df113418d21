Public Class cWebOrdersPayments
    Inherits cRecordset
End Class
