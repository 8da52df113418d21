Public Class cMacroDet
End Class
