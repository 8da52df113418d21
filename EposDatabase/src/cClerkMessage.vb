Public Class cClerkMessage
    Inherits cRecordset
End Class
