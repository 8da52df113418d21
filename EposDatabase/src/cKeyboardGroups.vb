''' <summary>The keyboard groups (number, description, colours, theme and font of their keys).</summary>
Public Class cKeyboardGroups
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cKeyboardGroupsRec)(Function() New cKeyboardGroups, Function(objRec) objRec.m_lGroupNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("KeyboardGroups")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramKeyboardGroups, .Description = "Keyboard Groups", .SetupForm = "frmKeyboardGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "GroupNo"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lGroupNo As Long) As cKeyboardGroupsRec
        Return m_objCache.Find(lGroupNo)
    End Function

    ''' <summary>Lists the groups (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cKeyboardGroupsRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lGroupNo)
        Next
    End Sub

    ''' <summary>Lists the groups (number, description) in a ListView or ListBoxEx.</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        For Each objRec As cKeyboardGroupsRec In m_objCache.Items.Values
            AddListItem(objList, objRec.m_lGroupNo, objRec.Description)
        Next
    End Sub

End Class
