''' <summary>The modifiers (sizes and portions) an item can be sold with.</summary>
Public Class cModifiers
    Inherits cRecordset

    ''' <summary>
    ''' One cache shared by every cModifiers instance, keyed by ModifierNo. Its rows are loaded
    ''' through a new cModifiers and cModifiersRec.InitFromDatabase.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cModifiersRec)(Function() New cModifiers, Function(objRec) objRec.ModifierNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("Modifiers")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramModifiers, .Description = "Modifiers", .SetupForm = "frmModifers", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "ModifierNo"
    End Sub

    ''' <summary>
    ''' Ignores the key and clears the whole shared cache.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>
    ''' Looks up the shared cache by modifier number instead of querying the table.
    ''' </summary>
    Public Function FindCache(ByVal iModifierNo As Integer) As cModifiersRec
        Return m_objCache.Find(iModifierNo)
    End Function

    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        ' Adds the cached records in the cache's own order, after StartCombo's none entry.
        ' SortedCache gives them sorted.
        For Each objRec As cModifiersRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.ModifierNo)
        Next
    End Sub

    ''' <summary>Lists the modifiers (number, description) in a ListView or ListBoxEx.</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        For Each objRec As cModifiersRec In m_objCache.Items.Values
            AddListItem(objList, objRec.ModifierNo, objRec.Description)
        Next
    End Sub

End Class
