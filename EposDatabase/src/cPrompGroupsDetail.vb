Public Class cPrompGroupsDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PromptGroupsDetail")
    End Sub

    Public Class cPrompGroupsDetailRec

        Public m_lOffset As Long
        Public m_szButtonText As String

    End Class

    Public Enum ePromptType
        eNone
        eCONDIMENT
        eItemIngredient
        eItemNumber
        eItemPlu
        eMainKeyBoard
        eModifier
        eNOTE_LINE
        eOpenPriceLevel
        ePLU
        eQuikeyKeyBoard
        LinkToCondimentGrp
        LinkToMainKeyboardGrp
        Modifier
        NoPopup
        PLU
        PricedModifier
        PriceLevel
        PROMPT_PLU_CATEGORY
        PROMPT_PLU_NO
        PromptUpgrade_2
        PromptUpsell_1
        QuickService_7
        RelayPluGrp
        SetDependanttotallisted_8
        SetDeptart_6
        StockItem
        UpSell
        VoucherUpsell
    End Enum

End Class
