' Edits one membership-scheme adjustment in a dialog. The constructor that takes a record copies
' its offset and adjustment number into the scheme box and the adjustment combo, and the OK
' handler writes the edited values back into that held record. The combo is filled with a "NONE"
' entry before any selection, and Delete shows only for an existing record.
Imports EposDatabase

Public Class frmChangeMemeberSchemeDialog

    Private m_rstMembershipSchemesAdjustments As New cMembershipSchemesAdjustments
    Private m_rstAdjustments As New cAdjustments
    Private m_objRec As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec
    Private m_bNewRecord As Boolean = False
    Private m_lMemberShipNo As Long = 0

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        m_bDoesNotBroadcast = True
        m_rstAdjustments.InitCombo(comAdjustment, "NONE")
    End Sub

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lPromptGroupNo As Long, ByRef objRec As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec)
        MyBase.New()
        InitializeComponent()
        m_rstAdjustments.InitCombo(comAdjustment, "NONE")
        m_bDoesNotBroadcast = True
        m_objRec = objRec
        m_bNewRecord = bNewRecord
        m_lMemberShipNo = lPromptGroupNo

        If m_bNewRecord = True Then
            DELETEButtonVisible = False
        Else
            DELETEButtonVisible = True
        End If

        txtSchemeNo.Text = m_lMemberShipNo

        txtSchemeNo.Text = m_objRec.m_lOffset

        comAdjustment.SelectedItemData = m_objRec.m_lAdjustmentNo

    End Sub

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        Try
            ' Val reads leading digits, so "12x" gives 12 and "abc" gives 0; if the assignment
            ' throws, the offset falls back to 0.
            m_objRec.m_lOffset = Val(txtSchemeNo.Text)
        Catch ex As Exception
            m_objRec.m_lOffset = 0
        End Try

        m_objRec.m_lAdjustmentNo = CLng(comAdjustment.SelectedItemData)

    End Sub

End Class
