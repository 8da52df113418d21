Public Class cMajorGroupRec
End Class
