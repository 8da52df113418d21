Public Class cAdjustmentsItem

    Public Enum eDiscountUsingType
        DISCOUNTUSING_ADJUSTMENT
        DISCOUNTUSING_REQUIREMENT
        Quantity
    End Enum

End Class
