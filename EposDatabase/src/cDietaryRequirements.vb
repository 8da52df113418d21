Public Class cDietaryRequirements
    Inherits cRecordset
End Class
