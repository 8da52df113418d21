' Edits one room media reason code, keyed by the offset passed to LoadRecord and kept in
' m_lCurrentOffset, through a single cReasonCodes record set. LoadRecord must run first, since
' saving and deleting both build their keys from that offset. The base form's OK and delete events
' route to SaveRecord and DeleteRecord. Load and save close the record set when they finish.
Imports EposDatabase

Public Class frmRoomMediaChargeCodes
    Inherits frmProgramBase
    Private m_rstReasons As New cReasonCodes


    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        Dim lRes As Boolean

        ' The filter matches on both type and number, so it removes only rows for this room media
        ' code, whatever other reason types share the number.
        lRes = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.eReasonRoomMediaCode & " AND ReasonNo=" & m_lCurrentOffset)
        ' The cache key joins type and number with a colon, so code 7 gives the type value
        ' followed by ":7"; dropping this would leave a deleted code still cached.
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.eReasonRoomMediaCode & ":" & m_lCurrentOffset)

        Return lRes
    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' An existing row is edited in place; only a new row needs its key fields filled before
        ' the shared fields below.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.eReasonRoomMediaCode, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.eReasonRoomMediaCode)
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

        txtOffset.Text = CStr(m_lCurrentOffset)
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.eReasonRoomMediaCode, m_lCurrentOffset, True) Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            ' With no stored row there is nothing to delete, so the delete button is hidden for a
            ' new code.
            Me.DELETEButtonVisible = False
        End If

        m_rstReasons.Close()

        Return True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub
End Class
