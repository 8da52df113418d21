Public Class cIntervalAreas
    Inherits cRecordset
End Class
