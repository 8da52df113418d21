Public Class cMajorGroups
End Class
