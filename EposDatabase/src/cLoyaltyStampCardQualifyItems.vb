''' <summary>The items that earn stamps on each stamp card (Offset, ItemType, ItemOffset).</summary>
Public Class cLoyaltyStampCardQualifyItems
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableListCache(Of cLoyaltyStampCardQualifyItemsRec)(Function() New cLoyaltyStampCardQualifyItems, Function(objRec) objRec.m_lOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("LoyaltyStampCardQualifyItems")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramLoyaltyStampCards, .Description = "Loyalty Stamp Card Qualifying Items", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The items that earn stamps on the stamp card.</summary>
    Public Function FindCache(ByVal lOffset As Long) As List(Of cLoyaltyStampCardQualifyItemsRec)
        Return m_objCache.Find(lOffset)
    End Function

    ''' <summary>Marks the cached items changed (the stamp card's rows are being written).</summary>
    Public Sub ClearCache(ByVal lOffset As Long)
        m_objCache.Clear()
    End Sub

    ''' <summary>Lists the item types a stamp card can qualify by (ItemData the type).</summary>
    Public Sub initItemTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        For Each eType As cLoyaltyStampCardQualifyItemsRec.eNumItemType In New cLoyaltyStampCardQualifyItemsRec.eNumItemType() {
                cLoyaltyStampCardQualifyItemsRec.eNumItemType.itPlu, cLoyaltyStampCardQualifyItemsRec.eNumItemType.itSalesGroup,
                cLoyaltyStampCardQualifyItemsRec.eNumItemType.itMajorGroup, cLoyaltyStampCardQualifyItemsRec.eNumItemType.itPrimaryGroup}
            AddComboItem(objCombo.Items, cLoyaltyStampCardQualifyItemsRec.TypeString(eType), CInt(eType))
        Next
    End Sub

End Class
