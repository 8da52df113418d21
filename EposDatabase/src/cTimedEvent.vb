Public Class cTimedEvent
    Inherits cRecordset
End Class
