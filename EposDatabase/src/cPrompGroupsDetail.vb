''' <summary>The buttons of the prompt groups (PromptGroupsDetail table).</summary>
Public Class cPrompGroupsDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PromptGroupsDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPromptGroups, .Description = "Prompt Group Buttons", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "PromptGroupNo"
    End Sub

    ''' <summary>A button of a prompt group: a row of PromptGroupsDetail.</summary>
    Public Class cPrompGroupsDetailRec

        Public m_lOffset As Long
        Public m_szButtonText As String = String.Empty
        Public m_ePromptType As ePromptType
        Public m_iLineNum As Integer

        Public Sub initFromDatabase(ByVal objRs As cRecordset)
            m_iLineNum = objRs.IntValue("LineNum")
            m_ePromptType = CType(objRs.IntValue("ButtonType"), ePromptType)
            m_lOffset = objRs.LongValue("ButtonOffset")
            m_szButtonText = objRs.StringValue("ButtonText")
        End Sub

        Public ReadOnly Property PromptTypeDesc As String
            Get
                Return EnumText(m_ePromptType)
            End Get
        End Property

    End Class

    ' What a prompt group button does; the names of one kind share its value (the numbers some names end in are theirs).
    ' A PLU button is an up-sell: the PLU its offset names is looked up and sold after the item.
    Public Enum ePromptType
        eNone = 0
        PromptUpsell_1 = 1
        UpSell = 1
        PromptUpgrade_2 = 2
        PLU = 1
        ePLU = 1
        eItemPlu = 1
        PROMPT_PLU_NO = 1
        Modifier = 4
        eModifier = 4
        PriceLevel = 5
        eOpenPriceLevel = 5
        SetDeptart_6 = 6
        QuickService_7 = 7
        eQuikeyKeyBoard = 7
        SetDependanttotallisted_8 = 8
        eMainKeyBoard = 9
        LinkToMainKeyboardGrp = 9
        eCONDIMENT = 10
        LinkToCondimentGrp = 10
        eNOTE_LINE = 11
        eItemIngredient = 12
        eItemNumber = 13
        PricedModifier = 14
        StockItem = 15
        NoPopup = 16
        RelayPluGrp = 17
        PROMPT_PLU_CATEGORY = 18
        VoucherUpsell = 19
    End Enum

    ''' <summary>Lists what a button can do (one entry a kind).</summary>
    Public Sub InitPromptTypesCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        Dim arrDone As New List(Of Integer)
        For Each eType As ePromptType In [Enum].GetValues(GetType(ePromptType))
            If arrDone.Contains(CInt(eType)) Then Continue For
            arrDone.Add(CInt(eType))
            AddComboItem(objCombo.Items, EnumText(eType), CInt(eType))
        Next
    End Sub

End Class
