Public Class cPrintSpooler
End Class
