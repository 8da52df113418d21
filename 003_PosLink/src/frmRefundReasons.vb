' Edits one refund reason record, keyed by the refund reason type plus the number held in
' m_lCurrentOffset. LoadRecord sets that number and fills the controls, and SaveRecord and
' DeleteRecord reuse it, so LoadRecord must run first. The OK and Delete buttons call those two.
Imports CustomControl
Imports EposDatabase

Public Class frmRefundReasons
    Inherits frmProgramBase

    Private m_rstReasons As New cReasonCodes

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Overrides Function DeleteRecord() As Boolean
        ' Deletes every row that matches this type and number, then drops the matching cache
        ' entry, whose key is the type, a colon and the number.
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.RefundReasons & " AND ReasonNo=" & m_lCurrentOffset)
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.RefundReasons & ":" & m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' An existing row is edited in place; a new row needs both key fields set before the
        ' shared fields are written.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.RefundReasons, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.RefundReasons)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        m_rstReasons.SetFields("Description", txtDescription.Text)
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)

        m_rstReasons.Update()
        m_rstReasons.Close()
        SaveRecord = True
    End Function

    Public Overrides Function LoadRecord(lOffset As Long, szItemData As String) As Boolean

        Dim bFound As Boolean
        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        bFound = m_rstReasons.Find(cReasonCodes.eReasonCodes.RefundReasons, m_lCurrentOffset, True)

        If bFound Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            chkDisabled.Checked = False
            ' With no stored row there is nothing to delete, so the Delete button is hidden and a
            ' later save takes the AddNew branch.
            DELETEButtonVisible = False
        End If

        m_rstReasons.Close()

        LoadRecord = True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub


End Class
