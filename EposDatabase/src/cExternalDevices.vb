Public Class cExternalDevices
End Class
