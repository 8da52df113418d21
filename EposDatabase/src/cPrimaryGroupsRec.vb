Public Class cPrimaryGroupsRec
End Class
