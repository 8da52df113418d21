' Edits one reason-code row of type KP_MESSAGES whose ReasonNo is the current offset. LoadRecord
' finds the row and shows its description, or hides Delete for a new entry. SaveRecord edits the
' found row or adds one with both key columns set. DeleteRecord removes the row and its cache
' entry.
Imports EPOSDatabase

Public Class frmKPMessages
    Private m_rstReasons As New EposDatabase.cReasonCodes

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.KP_MESSAGES & " AND ReasonNo=" & m_lCurrentOffset)
        ' The cache key joins the type and the number with a colon, so offset 5 gives the
        ' KP_MESSAGES value followed by ":5".
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.KP_MESSAGES & ":" & m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' Only a newly added row needs ReasonType and ReasonNo set; an existing row already holds
        ' both.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.KP_MESSAGES, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            'if ive added the record then i am in edit mode
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.KP_MESSAGES)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        m_rstReasons.SetFields("Description", txtDescription.Text)
        ' Update's result is not checked, so SaveRecord returns True whatever happens.
        m_rstReasons.Update()
        m_rstReasons.Close()
        SaveRecord = True


    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        'Load The Reason Codes
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.KP_MESSAGES, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.Fields("Description")
        Else
            ' No matching row means a new message, so there is nothing to delete.
            Me.DELETEButtonVisible = False

        End If
        m_rstReasons.Close()
        ' Returns True even when no row was found.
        LoadRecord = True
    End Function


    Private Sub frmCID_OnDeletePressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
End Class
