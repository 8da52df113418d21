Public Class cCIDTypes
End Class
