Public Class cLocations
End Class
