Public Class cRearDisplay
End Class
