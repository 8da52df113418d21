Public Class cPLUDietarySuitability

    Public Class cPLUDietarySuitabilityRec
    End Class

End Class
