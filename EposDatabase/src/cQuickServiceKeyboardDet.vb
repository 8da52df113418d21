Public Class cQuickServiceKeyboardDet
    Inherits cRecordset
End Class
