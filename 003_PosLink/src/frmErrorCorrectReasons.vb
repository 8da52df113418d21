' Edits one error-correct reason, a reason-codes row keyed by the error-correct type and a number
' taken from the current offset. LoadRecord sets that offset and fills the controls, which the OK
' and Delete handlers then pass to SaveRecord and DeleteRecord.
Imports EposDatabase

Public Class frmErrorCorrectReasons
    Inherits frmProgramBase

    ''' <summary>
    ''' Shared by load, save and delete; load and save close it once they are done with it.
    ''' </summary>
    Private m_rstReasons As New cReasonCodes

    Public Overrides Function DeleteRecord() As Boolean
        ' The filter matches both type and number, so reasons of other types with the same number
        ' stay; DeleteALL's result becomes the return value.
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.ReasonErrorCorrect & " AND ReasonNo=" & m_lCurrentOffset)
        ' Cache keys join the type value and the number with a colon, so offset 5 gives the type
        ' followed by ':5'.
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.ReasonErrorCorrect & ":" & m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean

        'we need to determine if creating an item or editing an existing one
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.ReasonErrorCorrect, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.setFields("ReasonType", cReasonCodes.eReasonCodes.ReasonErrorCorrect)
            m_rstReasons.setFields("ReasonNo", m_lCurrentOffset)
        End If
        m_rstReasons.setFields("Description", txtDescription.Text)
        m_rstReasons.setFields("Disabled", chkDisabled.Checked)
        m_rstReasons.Update()
        m_rstReasons.Close()
        SaveRecord = True

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        If m_rstReasons.Find(cReasonCodes.eReasonCodes.ReasonErrorCorrect, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            txtDescription.Text = String.Empty
            chkDisabled.Checked = False
            ' There is no row for this number yet, so there is nothing to delete; a later OK
            ' creates the row through SaveRecord's AddNew branch.
            Me.DELETEButtonVisible = False
        End If

        m_rstReasons.Close()
        LoadRecord = True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' let's delete
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        'Save the record
        SaveRecord()
    End Sub

End Class
