Public Class cAdjustmentsItem

    Public m_bPrintBold As Boolean
    Public m_bPrintDBLHeight As Boolean
    Public m_bServiceCharge As Boolean
    Public m_lAdjustMentNo As Long
    Public m_lPriority As Long
    Public m_lReasonCode As Long
    Public m_lRoomChargeCode As Long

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
