Public Class cPLUDietarySuitability
    Inherits cRecordset

    Public Class cPLUDietarySuitabilityRec
    End Class

End Class
