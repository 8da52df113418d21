Public Class cKeyboardDetRec
End Class
