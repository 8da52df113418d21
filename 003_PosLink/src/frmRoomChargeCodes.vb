' Maintains one room charge service code, stored as a reason-code row keyed by that type and the
' number in m_lCurrentOffset. LoadRecord sets the number and fills the controls. SaveRecord and
' DeleteRecord, triggered by the OK and Delete buttons, act on whatever number LoadRecord last
' set.
Imports CustomControl
Imports EposDatabase

Public Class frmRoomChargeCodes
    Inherits frmProgramBase

    Private m_rstReasons As New cReasonCodes

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Overrides Function DeleteRecord() As Boolean
        ' Both the table rows and the cache entry, keyed as type, colon, number, are removed, but
        ' the result reports only the table delete.
        DeleteRecord = m_rstReasons.DeleteALL("ReasonType=" & cReasonCodes.eReasonCodes.RoomChargeService & " AND ReasonNo=" & m_lCurrentOffset)
        m_rstReasons.RemoveCacheRec(cReasonCodes.eReasonCodes.RoomChargeService & ":" & m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' Updates the existing row if one is found, otherwise adds a row and sets the type and
        ' number key fields first.
        If m_rstReasons.Find(cReasonCodes.eReasonCodes.RoomChargeService, m_lCurrentOffset, False) Then
            m_rstReasons.Edit()
        Else
            m_rstReasons.AddNew()
            m_rstReasons.SetFields("ReasonType", cReasonCodes.eReasonCodes.RoomChargeService)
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

        bFound = m_rstReasons.Find(cReasonCodes.eReasonCodes.RoomChargeService, m_lCurrentOffset, True)

        If bFound Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")
        Else
            ' Hides Delete when no row exists yet, and saving will then take the AddNew branch.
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
