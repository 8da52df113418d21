Public Class cIntervalAreasRec
End Class
