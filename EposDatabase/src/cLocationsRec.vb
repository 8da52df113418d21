Public Class cLocationsRec
End Class
