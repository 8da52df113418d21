Public Class cKeyboardDetCache
End Class
