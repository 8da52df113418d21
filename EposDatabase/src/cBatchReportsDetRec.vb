Public Class cBatchReportsDetRec

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eCustomOperator
        None
    End Enum

End Class
