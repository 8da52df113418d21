''' <summary>The buttons of the media prompt groups, by group and line: what each does and its text.</summary>
Public Class cMediaPrompGroupsDetail
    Inherits cRecordset

    Public Class cMediaPrompGroupsDetailRec

        Public m_lOffset As Long
        Public m_szButtonText As String = String.Empty
        Public m_lPromptGroupNo As Long
        Public m_lLineNum As Long
        Public m_ePromptType As ePromptType

        ''' <summary>
        ''' The ButtonType column fills m_ePromptType and the ButtonOffset column fills m_lOffset;
        ''' CType lets through a stored number that names no member.
        ''' </summary>
        Public Sub initFromDatabase(ByVal objRs As cRecordset)
            m_lPromptGroupNo = objRs.LongValue("PromptGroupNo")
            m_lLineNum = objRs.LongValue("LineNum")
            m_ePromptType = CType(objRs.IntValue("ButtonType"), ePromptType)
            m_lOffset = objRs.LongValue("ButtonOffset")
            m_szButtonText = objRs.StringValue("ButtonText")
        End Sub

        Public ReadOnly Property PromptTypeDesc() As String
            Get
                Return EnumText(m_ePromptType)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Stored as integers, Cancel 0 through eAMOUNT_PLUS 3, so reordering members changes the
    ''' meaning of saved buttons.
    ''' </summary>
    Public Enum ePromptType
        Cancel
        Disallow
        eAMOUNT_MINUS
        eAMOUNT_PLUS
    End Enum

    Public Sub New()
        MyBase.New("MediaPromptGroupsDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMediaPromptGroups, .Description = "Media Prompt Group Buttons", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        ' Rows are offset by prompt group number, the same field the head table uses, so a group's
        ' buttons share its number.
        m_szOffsetField = "PromptGroupNo"
    End Sub

    ''' <summary>
    ''' The combo starts with an empty none entry, followed by the prompt types.
    ''' </summary>
    Public Sub InitPromptTypesCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(ePromptType))
    End Sub

End Class
