Public Class cLocationsRestrictRec
End Class
