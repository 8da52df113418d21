Public Class cFiscalisationErrors

    Public Class cFiscalisationErrorsRec
    End Class

End Class
