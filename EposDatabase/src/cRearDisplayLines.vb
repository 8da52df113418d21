Public Class cRearDisplayLines
End Class
