Public Class cKeyboardGroups
End Class
