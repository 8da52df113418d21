Public Class cLocations
    Inherits cRecordset
End Class
