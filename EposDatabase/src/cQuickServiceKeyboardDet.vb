Public Class cQuickServiceKeyboardDet
End Class
