Public Class cPLUCountDownGroupsDet
End Class
