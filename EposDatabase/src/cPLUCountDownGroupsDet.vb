Public Class cPLUCountDownGroupsDet
    Inherits cRecordset
End Class
