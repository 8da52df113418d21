Public Class cPrintSpooler
    Inherits cRecordset
End Class
