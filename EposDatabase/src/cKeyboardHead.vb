Public Class cKeyboardHead
End Class
