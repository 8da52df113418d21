''' <summary>The sales groups (SalesGroups table) and their cache.</summary>
Public Class cSalesGroups
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cSalesGroupRec)(Function() New cSalesGroups, Function(objRec) objRec.m_iSalesGroup, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("SalesGroups")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramSalesGroups, .Description = "Sales Groups", .SetupForm = "frmSalesGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "SalesGroupNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal iSalesGroup As Integer) As cSalesGroupRec
        Return m_objCache.Find(iSalesGroup)
    End Function

    ''' <summary>The group's description, or "" when there is no such group.</summary>
    Public Function GetDescription(ByVal lSalesGroup As Long) As String
        Dim objRec As cSalesGroupRec = m_objCache.Find(lSalesGroup)
        If objRec Is Nothing Then Return String.Empty
        Return objRec.Description
    End Function

    ''' <summary>Lists the sales groups (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cSalesGroupRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_iSalesGroup)
        Next
    End Sub

    ''' <summary>Lists the sales groups, after szAllText (ItemData 0) when it is given, by number or by description.</summary>
    Public Sub InitListView(ByVal objList As Object, ByVal szAllText As String, ByVal bSortByDescription As Boolean)
        Dim arrRecs As New List(Of cSalesGroupRec)
        For Each objRec As cSalesGroupRec In m_objCache.Items.Values
            arrRecs.Add(objRec)
        Next
        If bSortByDescription Then arrRecs.Sort(Function(objA, objB) String.Compare(objA.Description, objB.Description, StringComparison.CurrentCultureIgnoreCase))
        StartList(objList, True)
        If Not String.IsNullOrEmpty(szAllText) Then AddListItem(objList, 0, szAllText)
        For Each objRec As cSalesGroupRec In arrRecs
            AddListItem(objList, objRec.m_iSalesGroup, objRec.Description)
        Next
    End Sub

    ''' <summary>Adds a line for each sales group under a tax group links tree's sales group header.</summary>
    Public Sub InitTree(ByVal objTree As CustomControl.TriStateTreeViewEx, ByVal objNodes As TreeNodeCollection, ByVal eState As CustomControl.CheckBoxState)
        For Each objRec As cSalesGroupRec In m_objCache.Items.Values
            objTree.AddTreeNode(objNodes, objRec.m_iSalesGroup & ": " & objRec.Description, 0, eState, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_LINE, cTaxGroupLinks.eLinkType.SalesGroupNode, -1, -1, 0, objRec.m_iSalesGroup))
        Next
    End Sub

    ''' <summary>Names the bits of a sales group flags column; no bit of Flags1 is read by the till, so none is named.</summary>
    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, New String() {})
    End Sub

End Class
