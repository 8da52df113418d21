' Edits the single table status code record identified by the offset handed to LoadRecord, holding
' a description, a room or site value and a disabled flag. LoadRecord records the offset in
' m_lCurrentOffset and fills the three controls. The OK and Delete handlers reach SaveRecord and
' DeleteRecord, which both build on that offset, so a load has to come first. All three methods
' share m_rstReasons.
Imports EposDatabase
Imports EposDatabase.cReasonCodes

Public Class frmTableStatusCodes
    Dim m_rstReasons As New EposDatabase.cReasonCodes

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        SaveRecord()

    End Sub

    Public Overloads Overrides Function DeleteRecord() As Boolean
        ' Deletes by both type and offset, then clears the cache entry keyed "<type>:<offset>",
        ' for example "<type>:7" for offset 7.
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & eReasonCodes.eTableStatusCode & " AND " & "ReasonNo=" & m_lCurrentOffset)
        m_rstReasons.RemoveCacheRec(eReasonCodes.eTableStatusCode & ":" & m_lCurrentOffset)
    End Function

    Public Overloads Overrides Function SaveRecord() As Boolean
        If m_rstReasons.Find(eReasonCodes.eTableStatusCode, m_lCurrentOffset, False) = True Then
            m_rstReasons.Edit()
        Else
            ' ReasonType and ReasonNo are written only on insert, because an existing row found by
            ' Find already carries them.
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", eReasonCodes.eTableStatusCode)
            m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        m_rstReasons.SetFields("Description", txtDescription.Text)
        ' The room or site text is saved in the generic ItemData column, and LoadRecord reads it
        ' back from that same column.
        m_rstReasons.SetFields("ItemData", txtRoomSiteID.Text)
        m_rstReasons.SetFields("Disabled", Me.chkDisabled.Checked)

        m_rstReasons.Update()
        m_rstReasons.Close()

        Return True


    End Function

    Public Overloads Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstReasons.Find(eReasonCodes.eTableStatusCode, m_lCurrentOffset, True) = True Then

            ' These fields are read with StringValue and BoolValue, where the ticket type form
            ' uses Fields.
            txtDescription.Text = m_rstReasons.StringValue("Description")
            txtRoomSiteID.Text = m_rstReasons.StringValue("ItemData")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            ' When no record exists, the form opens blank and cannot delete, though OK will still
            ' insert a new one.
            DELETEButtonVisible = False
        End If

        m_rstReasons.Close()


        Return True
    End Function

End Class
