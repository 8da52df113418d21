Public Class cPLUVariants

    Public Class cPLUVariantsRec
    End Class

    Public Class PluVarientCacheRec
    End Class

End Class
