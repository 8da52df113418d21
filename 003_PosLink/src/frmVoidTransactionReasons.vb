''' <summary>
''' Edits one void transaction reason, stored as a reason code under the void-transaction type with
''' the offset as its reason number. Load, save and delete all key on that type and number pair, so
''' reasons of other types with the same number are left alone. LoadRecord sets the offset, then
''' fills the description and disabled state, or hides delete when no row is found. OK saves the
''' record, and delete removes matching rows and their cache entry.
''' </summary>
Public Class frmVoidTransactionReasons
    Private m_rstReasons As New EposDatabase.cReasonCodes

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

	Public Overrides Function DeleteRecord() As Boolean
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & EposDatabase.cReasonCodes.eReasonCodes.eVoidTransaction & " AND ReasonNo=" & m_lCurrentOffset)
        ' The cache key joins the reason type and the offset with a colon, in the form
        ' "type:offset".
        Call m_rstReasons.RemoveCacheRec(EposDatabase.cReasonCodes.eReasonCodes.eVoidTransaction & ":" & m_lCurrentOffset)
	End Function
	
	Public Overrides Function SaveRecord() As Boolean
		SaveRecord = False

        ' Only a new row is given the type and number; an edited row already carries both.
        If (m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.eVoidTransaction, m_lCurrentOffset, False) = True) Then
            Call m_rstReasons.Edit()
        Else
            Call m_rstReasons.AddNew()
            Call m_rstReasons.SetFields("ReasonType", EposDatabase.cReasonCodes.eReasonCodes.eVoidTransaction)
            Call m_rstReasons.SetFields("ReasonNo", m_lCurrentOffset)
        End If

        Call m_rstReasons.SetFields("Description", txtDescription.Text)
        ' A disabled reason stays stored rather than being deleted.
        Call m_rstReasons.SetFields("Disabled", chkDisabled.Checked)

        Call m_rstReasons.Update()
        Call m_rstReasons.Close()

        SaveRecord = True
	End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        LoadRecord = True
        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)

        If (m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.eVoidTransaction, m_lCurrentOffset, True) = True) Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            ' When no row is found, the description and checkbox keep their current values.
            DELETEButtonVisible = False
        End If

        Call m_rstReasons.Close()
    End Function
	
	Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
	End Sub
	
	Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub
	
End Class
