' A dialog for editing one prompt-group detail record: its button text, an offset and a prompt
' type. The caller passes the record, the group number and whether the record is new. The
' constructor copies the record's fields into the controls, and the OK handler writes the edited
' values back into m_objRec. Choosing a type in the combo hides the offset field for types that
' take none. An enquiry on the offset opens a lookup list that matches the chosen type.
Imports EposDatabase

Public Class frmChangePromptGroupButton

    Private m_rstPromptGroupDet As New cPrompGroupsDetail
    Private m_objRec As cPrompGroupsDetail.cPrompGroupsDetailRec
    ''' <summary>
    ''' Decides whether the Delete button is offered.
    ''' </summary>
    Private m_bNewRecord As Boolean = False
    Private m_lPromptGroupNo As Long = 0

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        m_rstPromptGroupDet.InitPromptTypesCombo(comButtonType)
    End Sub

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lPromptGroupNo As Long, _
    ByRef objRec As cPrompGroupsDetail.cPrompGroupsDetailRec)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_rstPromptGroupDet.InitPromptTypesCombo(comButtonType)

        Me.m_bDoesNotBroadcast = True
        Me.m_objRec = objRec
        Me.m_bNewRecord = bNewRecord
        Me.m_lPromptGroupNo = lPromptGroupNo

        ' Delete is shown only when an existing record is being edited.
        If m_bNewRecord = True Then
            DELETEButtonVisible = False
        Else
            DELETEButtonVisible = True
        End If

        ' The group number is shown read-only context; it is converted to text implicitly.
        Me.txtAdjID.Text = Me.m_lPromptGroupNo
        Me.txtButtonText.Text = Me.m_objRec.m_szButtonText
        Me.txtOffset.Text = Me.m_objRec.m_lOffset
        Me.comButtonType.SelectedItemData = Me.m_objRec.m_ePromptType

    End Sub

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As System.Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        Me.m_objRec.m_szButtonText = Me.txtButtonText.Text
        ' Val reads the leading numeric part, so "12abc" gives 12 and "abc" gives 0. A value too
        ' large for a Long, such as "1e30", throws on assignment and falls back to 0.
        Try
            Me.m_objRec.m_lOffset = Val(Me.txtOffset.Text)
        Catch ex As Exception
            Me.m_objRec.m_lOffset = 0
        End Try
        Me.m_objRec.m_ePromptType = Me.comButtonType.SelectedItemData

    End Sub

    Private Sub comButtonType_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles comButtonType.SelectionChangeCommitted

        ' If nothing is selected, eType keeps the enum's default value.
        Dim cItem As CustomControl.ComboBoxExItem = comButtonType.SelectedItem
        Dim eType As cPrompGroupsDetail.ePromptType
        If cItem IsNot Nothing Then
            eType = cItem.ItemData
        End If

        ' Visibility is reset first, so switching away from a hidden-offset type shows the field
        ' again.
        Me.txtOffset.Visible = True
        Me.lblOffset.Visible = True
        Select Case eType
            Case cPrompGroupsDetail.ePromptType.eNone
                Me.txtOffset.Visible = False
                Me.lblOffset.Visible = False
            Case cPrompGroupsDetail.ePromptType.eItemNumber
                Me.txtOffset.Visible = False
                Me.lblOffset.Visible = False
        End Select

    End Sub

    Private Sub txtOffset_OnEnquiry(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOffset.OnEnquiry

        Dim cItem As CustomControl.ComboBoxExItem = comButtonType.SelectedItem
        Dim eType As cPrompGroupsDetail.ePromptType
        If cItem IsNot Nothing Then
            eType = cItem.ItemData
        End If

        Me.txtOffset.Visible = True

        ' Types not mapped below keep eUNKNOWN, so no lookup opens for them.
        Dim eEnquiry As frmEnquiry.eEnquiryType = frmEnquiry.eEnquiryType.eUNKNOWN
        Select Case eType
            Case cPrompGroupsDetail.ePromptType.eModifier
                eEnquiry = frmEnquiry.eEnquiryType.eModifiers
            Case cPrompGroupsDetail.ePromptType.eOpenPriceLevel
                eEnquiry = frmEnquiry.eEnquiryType.ePriceLevels
            Case cPrompGroupsDetail.ePromptType.eItemIngredient
                eEnquiry = frmEnquiry.eEnquiryType.ePlus
            Case cPrompGroupsDetail.ePromptType.eItemPlu
                eEnquiry = frmEnquiry.eEnquiryType.ePlus
            Case cPrompGroupsDetail.ePromptType.eMainKeyBoard
                eEnquiry = frmEnquiry.eEnquiryType.eMainKeyboard
            Case cPrompGroupsDetail.ePromptType.eQuikeyKeyBoard
                eEnquiry = frmEnquiry.eEnquiryType.eQuickServiceKeyboard
        End Select

        If eEnquiry <> frmEnquiry.eEnquiryType.eUNKNOWN Then
            Dim frmNext As New frmEnquiry(eEnquiry, gblOptions.cThisECR, _
                -1, -1, _
                False, False, Nothing)
            frmNext.StartPosition = FormStartPosition.CenterScreen
            frmNext.ShowDialog(Me)
            ' The offset text takes whatever SelectedOffset the lookup reports after it closes.
            Me.txtOffset.Text = frmNext.SelectedOffset
            frmNext.Dispose()
            frmNext = Nothing
        End If

    End Sub

End Class
