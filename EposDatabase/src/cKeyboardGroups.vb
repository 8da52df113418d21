Public Class cKeyboardGroups
    Inherits cRecordset
End Class
