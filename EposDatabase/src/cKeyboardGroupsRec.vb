Public Class cKeyboardGroupsRec
End Class
