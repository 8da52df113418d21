''' <summary>The media prompt groups: a dialog of buttons a media asks before it is taken (number, description, prompt).</summary>
Public Class cMediaPrompGroupsHead
    Inherits cRecordset

    Public Class cMediaPrompGroupsHeadRec

        Public m_lPromptGroupNo As Long
        Public m_szPrompt As String = String.Empty
        Public m_szDescription As String = String.Empty

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lPromptGroupNo = objRs.LongValue("PromptGroupNo")
            m_szDescription = objRs.StringValue("Description")
            m_szPrompt = objRs.StringValue("DialogPrompt")
        End Sub

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cMediaPrompGroupsHeadRec)(Function() New cMediaPrompGroupsHead, Function(objRec) objRec.m_lPromptGroupNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("MediaPromptGroupsHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMediaPromptGroups, .Description = "Media Prompt Groups", .SetupForm = "frmMediaPromptGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PromptGroupNo"
    End Sub

    ''' <summary>The prompt group (Nothing when there is none).</summary>
    Public Function FindCache(ByVal lPromptGroupNo As Long) As cMediaPrompGroupsHeadRec
        Return m_objCache.Find(lPromptGroupNo)
    End Function

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cMediaPrompGroupsHeadRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.m_szDescription, objRec.m_lPromptGroupNo)
        Next
    End Sub

    ''' <summary>Names the bits of Flags1; no bit of it is read by the till, so none is named.</summary>
    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, New String() {})
    End Sub

End Class
