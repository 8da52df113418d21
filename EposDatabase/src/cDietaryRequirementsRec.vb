Public Class cDietaryRequirementsRec
End Class
