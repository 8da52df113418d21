Public Class cExternalDevices
    Inherits cRecordset
End Class
