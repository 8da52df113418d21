Public Class cDietaryRequirements
End Class
