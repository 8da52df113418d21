Public Class cFieldInfo
End Class
