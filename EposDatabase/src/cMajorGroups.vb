''' <summary>The major groups the sales groups roll up to (number, description, primary group, printer flags, room charge code).</summary>
Public Class cMajorGroups
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cMajorGroupRec)(Function() New cMajorGroups, Function(objRec) objRec.m_iMajorGroup, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("MajorGroups")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMajorGroups, .Description = "Major Groups", .SetupForm = "frmMajorGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "MajorGroupNo"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lMajorGroup As Long) As cMajorGroupRec
        Return m_objCache.Find(lMajorGroup)
    End Function

    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    ''' <summary>The group's description, empty when there is no such group.</summary>
    Public Function GetDescription(ByVal lMajorGroup As Long) As String
        Dim objRec As cMajorGroupRec = FindCache(lMajorGroup)
        If objRec Is Nothing Then Return String.Empty
        Return objRec.Description
    End Function

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cMajorGroupRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, CLng(objRec.m_iMajorGroup))
        Next
    End Sub

    ''' <summary>Lists the groups (number, description), after szAllText (0) when it is given, by number or description.</summary>
    Public Sub InitListView(ByVal objList As Object, ByVal szAllText As String, ByVal bSortByDescription As Boolean)
        Dim arrRecs As List(Of cMajorGroupRec) = m_objCache.Items.Values.Cast(Of cMajorGroupRec).ToList()
        If bSortByDescription Then arrRecs.Sort(Function(objA, objB) String.Compare(objA.Description, objB.Description, StringComparison.CurrentCultureIgnoreCase))
        StartList(objList, True)
        If Not String.IsNullOrEmpty(szAllText) Then AddListItem(objList, 0, szAllText)
        For Each objRec As cMajorGroupRec In arrRecs
            AddListItem(objList, objRec.m_iMajorGroup, objRec.Description)
        Next
    End Sub

    ''' <summary>Adds a line for each major group under a tax group links tree's major group header.</summary>
    Public Sub InitTree(ByVal objTree As CustomControl.TriStateTreeViewEx, ByVal objNodes As TreeNodeCollection, ByVal eState As CustomControl.CheckBoxState)
        For Each objRec As cMajorGroupRec In m_objCache.Items.Values
            objTree.AddTreeNode(objNodes, objRec.m_iMajorGroup & ": " & objRec.Description, 0, eState, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_LINE, cTaxGroupLinks.eLinkType.MajorGroupNode, -1, -1, 0, objRec.m_iMajorGroup))
        Next
    End Sub

    ''' <summary>Names the bits of Flags1; no bit of it is read by the till, so none is named.</summary>
    Public Sub InitFlagDescriptions(ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, New String() {})
    End Sub

End Class
