Public Class cIntervalAreas
End Class
