Imports EposDatabase

Public Class frmChangeSeatingAreaDefaultKeyboard

    Private m_objCurrentRec As cSeatingAreaDefaultKeyboards.cSeatingAreaDefaultKeyboardsRec = Nothing

    Private m_rstKeyboardHead As New cKeyboardHead()

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_bDoesNotBroadcast = True
        WantDeleteConfirmation = False
    End Sub

    Public Sub New(lOffset As Long, ByRef objRec As cSeatingAreaDefaultKeyboards.cSeatingAreaDefaultKeyboardsRec)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_bDoesNotBroadcast = True
        WantDeleteConfirmation = False
        m_objCurrentRec = objRec

        ' Fills the list before the saved keyboard is selected below, since that selection can
        ' only match items already loaded.
        m_rstKeyboardHead.InitCombo(cKeyboardHeadRec.eKeyBoardType.EMAIL, comKeyboard, "No Change")
        DELETEButtonVisible = False

        If m_objCurrentRec IsNot Nothing Then
            txtOffset.Text = m_objCurrentRec.m_lAreaNo
            comKeyboard.SelectedItemData = m_objCurrentRec.m_lKeyboardNo
        End If
    End Sub

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(sender As Object, e As ProgramOKEventArgs) Handles Me.OnOKPressed
        ' Updates the record passed to the constructor, so the caller sees the choice only after
        ' OK.
        m_objCurrentRec.m_lKeyboardNo = CLng(comKeyboard.SelectedItemData)
    End Sub
End Class
