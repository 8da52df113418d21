Public Class cPluConsolidator

    Public Class cPluConsolidatedRec
    End Class

    Public Class cPluRec
    End Class

End Class
