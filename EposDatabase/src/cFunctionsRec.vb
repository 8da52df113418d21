Public Class cFunctionsRec
End Class
