''' <summary>The primary groups (PrimaryGroups table) and their cache.</summary>
Public Class cPrimaryGroups
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPrimaryGroupsRec)(Function() New cPrimaryGroups, Function(objRec) objRec.m_lPrimaryGroup, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("PrimaryGroups")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPrimaryGroups, .Description = "Primary Groups", .SetupForm = "frmPrimaryGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PrimaryGroupNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lPrimaryGroup As Long) As cPrimaryGroupsRec
        Return m_objCache.Find(lPrimaryGroup)
    End Function

    ''' <summary>The primary groups by number.</summary>
    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    ''' <summary>Lists the primary groups (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cPrimaryGroupsRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lPrimaryGroup)
        Next
    End Sub

    ''' <summary>Lists the primary groups, after szAllText (ItemData 0) when it is given, by number or by description.</summary>
    Public Sub InitListView(ByVal objList As Object, ByVal szAllText As String, ByVal bSortByDescription As Boolean)
        Dim arrRecs As New List(Of cPrimaryGroupsRec)
        For Each objRec As cPrimaryGroupsRec In m_objCache.Items.Values
            arrRecs.Add(objRec)
        Next
        If bSortByDescription Then arrRecs.Sort(Function(objA, objB) String.Compare(objA.Description, objB.Description, StringComparison.CurrentCultureIgnoreCase))
        StartList(objList, True)
        If Not String.IsNullOrEmpty(szAllText) Then AddListItem(objList, 0, szAllText)
        For Each objRec As cPrimaryGroupsRec In arrRecs
            AddListItem(objList, objRec.m_lPrimaryGroup, objRec.Description)
        Next
    End Sub

    ''' <summary>Names the bits of a primary group's Flags1; none is read by the till, so none is named.</summary>
    Public Sub InitFlagDescriptions(ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, New String() {})
    End Sub

End Class
