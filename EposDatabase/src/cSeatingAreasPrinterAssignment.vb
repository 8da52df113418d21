Public Class cSeatingAreasPrinterAssignment
    Inherits cRecordset
End Class
