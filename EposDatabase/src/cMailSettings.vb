Public Class cMailSettings
End Class
