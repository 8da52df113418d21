Public Class cFiscalisationClientID

    Public Class cFiscalisationClientIDRec
    End Class

End Class
