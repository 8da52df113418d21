Public Class cIRCFile
End Class
