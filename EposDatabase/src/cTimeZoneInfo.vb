Public Class cTimeZoneInfo
End Class
