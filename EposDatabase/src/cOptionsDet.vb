Public Class cOptionsDet
End Class
