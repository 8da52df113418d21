Public Class cAdjustmentsItem

    Public Enum eAutoApplyMethod
        DontApplyClickOnAdjKeyOnly
        HideReverseOnScreen
        Manual_ClickOnAdjKeyOnly
    End Enum

    Public Enum eDiscountUsingType
        DISCOUNTUSING_ADJUSTMENT
        DISCOUNTUSING_REQUIREMENT
        Quantity
    End Enum

End Class
