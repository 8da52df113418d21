Public Class cPrimaryGroups
End Class
