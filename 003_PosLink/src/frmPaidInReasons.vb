''' <summary>
''' Edits one paid-in reason record, identified by the PaidInReason reason type and a reason number
''' equal to the current offset. LoadRecord must run first: it stores the offset, shows it, and
''' fills the description and disabled checkbox when the record exists; otherwise it unchecks the
''' box and hides the delete button. Pressing OK calls SaveRecord, which updates the existing row or
''' adds one with its type and number. Pressing delete calls DeleteRecord, which removes the
''' matching rows.
''' </summary>
Public Class frmPaidInReasons
    Inherits PosLink.frmProgramBase
    Dim m_rstReasons As New EposDatabase.cReasonCodes
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & EposDatabase.cReasonCodes.eReasonCodes.PaidInReason & " AND ReasonNo=" & m_lCurrentOffset)
        ' Drops the cached copy as well, keyed as the reason type and number joined by a colon, so
        ' a later lookup does not return the deleted reason.
        m_rstReasons.RemoveCacheRec(EposDatabase.cReasonCodes.eReasonCodes.PaidInReason & ":" & m_lCurrentOffset)
    End Function
    Public Overrides Function SaveRecord() As Boolean

        If m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.PaidInReason, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", EposDatabase.cReasonCodes.eReasonCodes.PaidInReason)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If
        m_rstReasons.SetFields("Description", txtDescription.Text)
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)
        m_rstReasons.Update()
        m_rstReasons.Close()
        ' Reports success whatever Update does, so the base form always treats the save as done.
        Return True
    End Function
    Public Overrides Function LoadRecord(lOffset As Long, szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        If m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.PaidInReason, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            ' The description box is not touched on this path.
            chkDisabled.Checked = False
            DELETEButtonVisible = False
        End If
        m_rstReasons.Close()

        Return True
    End Function
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        Call DeleteRecord()
    End Sub
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        Call SaveRecord()
    End Sub
End Class
