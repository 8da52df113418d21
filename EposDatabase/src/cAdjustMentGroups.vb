''' <summary>The adjustment groups (baskets): a number and a description each; their lines are in cAdjustMentGroupsDetail.</summary>
Public Class cAdjustMentGroups
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cAdjustMentGroupsRec)(Function() New cAdjustMentGroups, Function(objRec) objRec.m_lAdjustMentNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("AdjustMentGroups")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramAdjustmentGroups, .Description = "Adjustment Groups", .SetupForm = "frmAdjustmentGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "AdjustMentNo"
    End Sub

    Public Function FindCache(ByVal lAdjustMentNo As Long) As cAdjustMentGroupsRec
        Return m_objCache.Find(lAdjustMentNo)
    End Function

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The group's description, empty when there is no such group.</summary>
    Public Function GetDescription(ByVal lAdjustMentNo As Long) As String
        Dim objRec As cAdjustMentGroupsRec = FindCache(lAdjustMentNo)
        If objRec Is Nothing Then Return String.Empty
        Return objRec.Description
    End Function

    ''' <summary>Lists the groups after szNoneText (ItemData 0); ItemData is the group number.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cAdjustMentGroupsRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lAdjustMentNo)
        Next
    End Sub

    ''' <summary>Lists the groups as the table holds them now.</summary>
    Public Sub FillCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        m_objCache.Clear()
        InitCombo(objCombo, String.Empty)
    End Sub

End Class
