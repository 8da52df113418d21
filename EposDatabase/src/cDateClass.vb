Public Class cDateClass
End Class
