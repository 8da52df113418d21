Public Class cDietarySuitability
    Inherits cRecordset
End Class
