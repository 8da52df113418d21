''' <summary>The prompt groups (PromptGroupsHead table) and their cache; their buttons are cPrompGroupsDetail's.</summary>
Public Class cPrompGroupsHead
    Inherits cRecordset

    ''' <summary>A prompt group: a row of PromptGroupsHead.</summary>
    Public Class cPrompGroupsHeadRec

        Public m_lPromptGroupNo As Long
        Public m_szPrompt As String = String.Empty
        Public Property Description As String = String.Empty

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lPromptGroupNo = objRs.LongValue("PromptGroupNo")
            Description = objRs.StringValue("Description")
            m_szPrompt = objRs.StringValue("DialogPrompt")
        End Sub

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPrompGroupsHeadRec)(Function() New cPrompGroupsHead, Function(objRec) objRec.m_lPromptGroupNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("PromptGroupsHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPromptGroups, .Description = "Prompt Groups", .SetupForm = "frmPromptGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PromptGroupNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The prompt group of that number, or Nothing.</summary>
    Public Function FindCache(ByVal lPromptGroupNo As Long) As cPrompGroupsHeadRec
        Return m_objCache.Find(lPromptGroupNo)
    End Function

    ''' <summary>Lists the prompt groups (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cPrompGroupsHeadRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lPromptGroupNo)
        Next
    End Sub

    ''' <summary>Names the bits of a prompt group's Flags1; none is read by the till, so none is named.</summary>
    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, New String() {})
    End Sub

End Class
