Public Class cUSBPortMappings
    Inherits cRecordset
End Class
