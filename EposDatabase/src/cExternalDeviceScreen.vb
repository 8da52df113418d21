Public Class cExternalDeviceScreen
End Class
