''' <summary>The printer record (cPrintersRec) under the name some callers give it.</summary>
Public Class cPrinterRec
    Inherits cPrintersRec
End Class
