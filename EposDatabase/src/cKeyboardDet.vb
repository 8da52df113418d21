Public Class cKeyboardDet
End Class
