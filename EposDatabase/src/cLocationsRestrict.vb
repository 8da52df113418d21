Public Class cLocationsRestrict
End Class
