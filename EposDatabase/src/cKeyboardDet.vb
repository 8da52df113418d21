Public Class cKeyboardDet
    Inherits cRecordset
End Class
