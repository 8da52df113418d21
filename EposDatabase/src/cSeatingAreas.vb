Public Class cSeatingAreas
    Inherits cRecordset
End Class
