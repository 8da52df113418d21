Public Class cPLUVariants
    Inherits cRecordset

    Public Class cPLUVariantsRec

        Public m_lPluNo As Long
        Public m_lVariantPlu As Long

    End Class

    Public Class PluVarientCacheRec
    End Class

End Class
