''' <summary>
''' Edits one prompt-group button record: the parameterised constructor copies m_objRec's button
''' text, offset and prompt type into the controls, and the OK handler writes the control values
''' back into m_objRec. The offset box and its label are hidden for the amount-plus and amount-minus
''' prompt types, both when the form opens and when the user commits a new type. Delete is offered
''' only when editing an existing record.
''' </summary>
Public Class frmChangeMediaPromptGroupButton
    Inherits PosLink.frmProgramBase

    Private m_rstPromptGroupDet As New EposDatabase.cMediaPrompGroupsDetail
    Private m_objRec As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
    Private m_bNewRecord As Boolean = False
    Private m_lPromptGroupNo As Long = 0
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_bDoesNotBroadcast = True

        Call m_rstPromptGroupDet.InitPromptTypesCombo(comButtonType)

    End Sub

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lPromptGroupNo As Long, ByRef objRec As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The combo must be filled before the record's prompt type is selected in it, or there is
        ' no item to select.
        Call m_rstPromptGroupDet.InitPromptTypesCombo(comButtonType)
        m_bDoesNotBroadcast = True
        m_objRec = objRec
        m_bNewRecord = bNewRecord
        m_lPromptGroupNo = lPromptGroupNo

        If m_bNewRecord Then
            DELETEButtonVisible = False
        Else
            DELETEButtonVisible = True
        End If

        txtAdjID.Text = m_lPromptGroupNo
        txtButtonText.Text = m_objRec.m_szButtonText
        txtOffset.Text = m_objRec.m_lOffset
        comButtonType.SelectedItemData = m_objRec.m_ePromptType

        ' Applies the same offset visibility rule as the combo handler, here for the type loaded
        ' from the record.
        Select Case m_objRec.m_ePromptType
            Case EposDatabase.cMediaPrompGroupsDetail.ePromptType.eAMOUNT_PLUS
                txtOffset.Visible = False
                lblOffset.Visible = False
            Case EposDatabase.cMediaPrompGroupsDetail.ePromptType.eAMOUNT_MINUS
                txtOffset.Visible = False
                lblOffset.Visible = False
            Case Else
                txtOffset.Visible = True
                lblOffset.Visible = True
        End Select

    End Sub

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        m_objRec.m_szButtonText = txtButtonText.Text

        Try
            ' Val reads only the leading number, so "12abc" gives 12 and "abc" gives 0; a value
            ' beyond the Long range throws and is caught, storing 0.
            m_objRec.m_lOffset = Val(txtOffset.Text)
        Catch ex As Exception
            m_objRec.m_lOffset = 0
        End Try
        m_objRec.m_ePromptType = comButtonType.SelectedItemData

    End Sub

    Private Sub comButtonType_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles comButtonType.SelectionChangeCommitted

        Dim objItem As CustomControl.ComboBoxExItem, eType As EposDatabase.cMediaPrompGroupsDetail.ePromptType
        objItem = comButtonType.SelectedItem
        ' With no item selected, eType keeps its default zero value and goes through the Select
        ' with that.
        If Not objItem Is Nothing Then eType = objItem.ItemData

        Select Case eType
            Case EposDatabase.cMediaPrompGroupsDetail.ePromptType.eAMOUNT_PLUS
                txtOffset.Visible = False
                lblOffset.Visible = False
            Case EposDatabase.cMediaPrompGroupsDetail.ePromptType.eAMOUNT_MINUS
                txtOffset.Visible = False
                lblOffset.Visible = False
            Case Else
                txtOffset.Visible = True
                lblOffset.Visible = True
        End Select

    End Sub

    Private Sub txtOffset_OnEnquiry(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOffset.OnEnquiry

        ' An enquiry on the offset box shows it again even if the current type hid it.
        txtOffset.Visible = True

    End Sub

End Class
