''' <summary>An item that earns a stamp on a stamp card (Offset): a PLU, sales group, major group or primary group (ItemOffset).</summary>
Public Class cLoyaltyStampCardQualifyItemsRec

    Public m_lItemOffset As Long
    Public m_lOffset As Long
    Public m_eItemType As eNumItemType

    ''' <summary>
    ''' ItemType is stored as this enum's integer value, with None as 0, so reordering or inserting
    ''' members would change what rows already saved mean.
    ''' </summary>
    Public Enum eNumItemType
        None
        itMajorGroup
        itPlu
        itPrimaryGroup
        itSalesGroup
    End Enum

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lOffset = objRs.LongValue("Offset")
        ' CType does no range check, so a stored number outside the enum is kept as is; TypeString
        ' then gives "None" and GetItemDesc gives "".
        m_eItemType = CType(objRs.IntValue("ItemType"), eNumItemType)
        m_lItemOffset = objRs.LongValue("ItemOffset")
    End Sub

    ''' <summary>An item type in words.</summary>
    Public Shared Function TypeString(ByVal eType As eNumItemType) As String
        ' None and any value not listed here fall through to the "None" text below.
        Select Case eType
            Case eNumItemType.itPlu : Return cUsrTxt.Txt("PLU")
            Case eNumItemType.itSalesGroup : Return cUsrTxt.Txt("Sales Group")
            Case eNumItemType.itMajorGroup : Return cUsrTxt.Txt("Major Group")
            Case eNumItemType.itPrimaryGroup : Return cUsrTxt.Txt("Primary Group")
        End Select
        Return cUsrTxt.Txt("None")
    End Function

    Public ReadOnly Property ItemTypeString() As String
        Get
            Return TypeString(m_eItemType)
        End Get
    End Property

    ''' <summary>The description of the PLU or group ("" when there is none).</summary>
    Public Function GetItemDesc() As String
        ' m_lItemOffset is looked up in the table that m_eItemType names, so the same offset can
        ' describe different items under different types.
        Select Case m_eItemType
            Case eNumItemType.itPlu
                Return New cPlu().GetDescription(m_lItemOffset)
            Case eNumItemType.itSalesGroup
                Return New cSalesGroups().GetDescription(m_lItemOffset)
            Case eNumItemType.itMajorGroup
                Return New cMajorGroups().GetDescription(m_lItemOffset)
            Case eNumItemType.itPrimaryGroup
                ' A primary group is read from its cache, and a missing group falls through to "".
                Dim objGroup As cPrimaryGroupsRec = New cPrimaryGroups().FindCache(m_lItemOffset)
                If objGroup IsNot Nothing Then Return objGroup.Description
        End Select
        Return String.Empty
    End Function

End Class
