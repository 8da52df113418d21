Public Class cDietarySuitability
End Class
