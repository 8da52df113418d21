Public Class cPLUVariants

    Public Class cPLUVariantsRec
    End Class

End Class
