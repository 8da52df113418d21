''' <summary>
''' The web-orders service as the engine polls it and sends stock and PLU allocations to it.
''' </summary>
Public Class cWebOrdersAPI

    Public Class cCalcCookingMinsResult
        Public m_dtTime As Date
    End Class

    Public Class cSendAllocatePLU
    End Class

    Public Class cSendPluStock
    End Class

End Class
