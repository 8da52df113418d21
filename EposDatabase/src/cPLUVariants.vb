Public Class cPLUVariants
    Inherits cRecordset

    Public Class cPLUVariantsRec
    End Class

    Public Class PluVarientCacheRec
    End Class

End Class
