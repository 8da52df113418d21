Public Class cClerk
    Inherits cRecordset
End Class
