' Edits a single credit refusal reason, keyed by the credit refusal reason type plus
' m_lCurrentOffset as its reason number. The base form's OK and Delete events call SaveRecord and
' DeleteRecord. Both methods rely on LoadRecord having set the offset first.
Imports EposDatabase
Imports CustomControl
Imports EposComms


Public Class frmRefusalReasons
    Inherits PosLink.frmProgramBase

    Private m_rstReasons As New cReasonCodes

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As System.Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub frmCID_OnDeletePressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        Dim lRtn As Boolean

        ' Matches on both key columns, so only this reason's row is removed.
        lRtn = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.eCreditRefusalReasons & " AND ReasonNo=" & m_lCurrentOffset)
        ' The cache key is the reason type and the offset joined by a colon.
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.eCreditRefusalReasons & ":" & m_lCurrentOffset)

        DeleteRecord = lRtn
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' Key fields are written only for a new row, because an existing row already holds them.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.eCreditRefusalReasons, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()

            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.eCreditRefusalReasons)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        m_rstReasons.SetFields("Description", txtDescription.Text)
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)

        m_rstReasons.Update()
        m_rstReasons.Close()

        ' Always reports success.
        SaveRecord = True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Int64, ByVal szItemData As String) As Boolean
        ' SaveRecord and DeleteRecord later use this stored offset as ReasonNo.
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstReasons.Find(cReasonCodes.eReasonCodes.eCreditRefusalReasons, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            chkDisabled.Checked = False
            ' Nothing is stored at this offset yet, so there is nothing to delete.
            Me.DELETEButtonVisible = False
        End If

        m_rstReasons.Close()

        LoadRecord = True
    End Function
End Class
