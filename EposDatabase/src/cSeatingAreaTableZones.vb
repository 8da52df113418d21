Public Class cSeatingAreaTableZones
    Inherits cRecordset
End Class
