' Edits a room shift-number record. The constructor titles the form with the shift number and
' fills the description, start and end time boxes from the record; the OK handler copies those
' three boxes back onto the same record, which callers read through CurrentRecord. Deletion asks
' for no confirmation, and the Delete button appears only for an existing record.
Imports EposDatabase

Public Class frmChangeShiftNumber

    Private m_objCurrentRec As EposDatabase.cRoomShiftNumbersRec = Nothing
    Private m_bNewRecord As Boolean = False

    Public ReadOnly Property CurrentRecord() As EposDatabase.cRoomShiftNumbersRec
        Get
            CurrentRecord = m_objCurrentRec
        End Get
    End Property

    Public Sub New(ByVal bNewRecord As Boolean, ByVal objRec As cRoomShiftNumbersRec)
        MyBase.New()
        InitializeComponent()
        m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False
        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord

        Me.Title = "Shift Number: " & objRec.m_iShiftNumber
        If m_bNewRecord = True Then
            DELETEButtonVisible = False
        Else
            DELETEButtonVisible = True
        End If
        txtDescription.Text = m_objCurrentRec.Description
        txtStartTime.Text = m_objCurrentRec.StartTime
        txtEndTime.Text = m_objCurrentRec.EndTime

    End Sub

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        m_objCurrentRec.Description = txtDescription.Text
        m_objCurrentRec.StartTime = txtStartTime.Text
        m_objCurrentRec.EndTime = txtEndTime.Text

    End Sub

End Class
