''' <summary>
''' Edits one paid-out reason, stored among the reason codes under the paid-out reason type plus a
''' reason number, so every lookup, save and delete uses both parts. LoadRecord stores the number in
''' m_lCurrentOffset and fills the description and disabled flag. For an unused number, it resets
''' the flag and hides Delete instead. SaveRecord and DeleteRecord reuse that number when OK or
''' Delete is pressed.
''' </summary>
Public Class frmPaidOutReasons
    Inherits PosLink.frmProgramBase

    Private m_rstReasons As New EposDatabase.cReasonCodes

#Region "Form Stuff"

#End Region
#Region "Form Functions"

    Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & EposDatabase.cReasonCodes.eReasonCodes.egrcPaidOutReasons & " AND ReasonNo=" & m_lCurrentOffset)
        ' The cache key joins type and number with a colon, so reason 7 is keyed as the paid-out
        ' type value followed by ":7".
        m_rstReasons.RemoveCacheRec(EposDatabase.cReasonCodes.eReasonCodes.egrcPaidOutReasons & ":" & m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        If m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.egrcPaidOutReasons, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            ' A new row needs both key parts, type and number, set before Update.
            m_rstReasons.SetFields("ReasonType", EposDatabase.cReasonCodes.eReasonCodes.egrcPaidOutReasons)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If
        m_rstReasons.SetFields("Description", txtDescription.Text)
        m_rstReasons.SetFields("Disabled", chkDisabled.Checked)
        m_rstReasons.Update()
        m_rstReasons.Close()

        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.egrcPaidOutReasons, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            ' Reset explicitly so that a new reason starts enabled rather than inheriting the
            ' checkbox's previous state.
            chkDisabled.Checked = False
            DELETEButtonVisible = False
        End If
        m_rstReasons.Close()

        Return True
    End Function

#End Region
#Region "Form Events"

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub
#End Region

End Class
