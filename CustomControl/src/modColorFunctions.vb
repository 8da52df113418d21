Public Module modColorFunctions
    Public Structure MeasureStringExtend_Struct
    End Structure
End Module
