Public Class cFiscalisationVatId

    Public Class cFiscalisationVatIdRec
    End Class

End Class
