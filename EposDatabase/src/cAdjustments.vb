''' <summary>
''' The Adjustments table: the discounts and service charges the till may apply, kept in memory by
''' number.
''' </summary>
Public Class cAdjustments
    Inherits cRecordset

    ''' <summary>
    ''' Shared cache of cAdjustmentsItem keyed by m_lAdjustMentNo. Rows are read through new
    ''' cAdjustments recordsets and each row's InitFromDatabase. The lookups, sorted lists, combos
    ''' and list view all read from it, and RemoveCacheRec empties it.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cAdjustmentsItem)(Function() New cAdjustments, Function(objRec) objRec.m_lAdjustMentNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Class cAdjustmentSort

        Public Enum eSortOrder
            Priority
        End Enum

    End Class

    Public Enum enumBOGOFTriggerSource
        eSSTAddCardPoints
    End Enum

    Public Sub New()
        MyBase.New("Adjustments")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramAdjustments, .Description = "Adjustments", .SetupForm = "frmAdjustments", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "AdjustMentNo"
    End Sub

    Public Function FindCache(ByVal lAdjustMentNo As Long) As cAdjustmentsItem
        Return m_objCache.Find(lAdjustMentNo)
    End Function

    ' An adjustment by its name (a membership type names the adjustment it earns).
    Public Function FindCacheByDescription(ByVal szDescription As String) As cAdjustmentsItem
        ' A linear scan of the cache using a case-insensitive ordinal match on the plain name, not
        ' the receipt name. If two adjustments share a name, the first in the dictionary's
        ' enumeration order wins. Returns Nothing when nothing matches.
        For Each objRec As cAdjustmentsItem In m_objCache.Items.Values
            If String.Equals(objRec.Description, szDescription, StringComparison.OrdinalIgnoreCase) Then Return objRec
        Next
        Return Nothing
    End Function

    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    ' The adjustments, highest priority first (by number within a priority).
    Public Function SortedPriorityCache(ByVal eOrder As cAdjustmentSort.eSortOrder) As ArrayList
        ' Builds a new ArrayList on each call that holds the cached objects themselves. For
        ' example, adjustment 3 (priority 5), 1 (priority 5) and 2 (priority 9) come out as 2, 1,
        ' 3.
        Return New ArrayList(m_objCache.Items.Values.Cast(Of cAdjustmentsItem).OrderByDescending(Function(o) o.m_lPriority).ThenBy(Function(o) o.m_lAdjustMentNo).ToList)
    End Function

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' Whatever key is passed, the whole adjustments cache is cleared.
        m_objCache.Clear()
    End Sub

    ''' <summary>
    ''' Both overloads hand only their Items list to FillCombo, so the two combo types get identical
    ''' contents.
    ''' </summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        FillCombo(objCombo.Items, szNoneText)
    End Sub

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx2, ByVal szNoneText As String)
        FillCombo(objCombo.Items, szNoneText)
    End Sub

    Private Sub FillCombo(ByVal colItems As IList, ByVal szNoneText As String)
        StartCombo(colItems, szNoneText)
        ' Each entry's data is the adjustment number. Entries follow the cache's enumeration
        ' order, not number or priority.
        For Each objRec As cAdjustmentsItem In m_objCache.Items.Values
            AddComboItem(colItems, objRec.Description, objRec.m_lAdjustMentNo)
        Next
    End Sub

    Public Sub InitApplyCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cAdjustmentsItem.eAutoApplyMethod))
    End Sub

    ''' <summary>
    ''' The combo lists cTaxRatesRec.eRoundMethod, although cAdjustmentsItem stores m_eRoundMethod
    ''' as a plain Integer.
    ''' </summary>
    Public Sub InitRoundMethodCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cTaxRatesRec.eRoundMethod))
    End Sub

    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        ' The field name is compared upper-cased, so "flags1" matches too. The FLAGS1 texts are in
        ' the order of eFlags1's bits 1, 2, 4, 8 and 16, and the PRINTFLAG texts follow
        ' ePrintFlags' bits 1 and 2. Any other field gets no texts.
        Select Case szField.ToUpper
            Case "FLAGS1" : SetFlagTexts(objFlags, {"Service Charge", "Prompt For Reason", "Reason Code Compulsory", "Ignore In Tax Calculations", "Dont Remove SubTotal Adjustments In Payment"})
            Case "PRINTFLAG" : SetFlagTexts(objFlags, {"Print Bold", "Print Double Height"})
            Case Else : SetFlagTexts(objFlags, New String() {})
        End Select
    End Sub

    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        ' Rows are added in the cache's enumeration order, keyed by adjustment number.
        For Each objRec As cAdjustmentsItem In m_objCache.Items.Values
            AddListItem(objList, objRec.m_lAdjustMentNo, objRec.Description)
        Next
    End Sub

End Class
