''' <summary>
''' Dialog that adds or edits one text line of a receipt voucher design. OK keeps the line, Abort
''' (delete) removes it from the list.
''' </summary>
Partial Public Class frmChangeVoucherDetail
    Private m_objCurrentRec As EposDatabase.cReceiptVoucherDetailRec = Nothing
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffset As Long, ByRef objRec As EposDatabase.cReceiptVoucherDetailRec)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False

        m_objCurrentRec = objRec
        m_bNewRecord = bNewRecord
        m_lOffset = lOffset

        ' A new record has not been stored yet, so there is nothing to delete.
        If m_bNewRecord Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        comJustify.Items.Add(New CustomControl.ComboBoxExItem(EposDatabase.cUsrTxt.Txt("Left"), StringAlignment.Near))
        comJustify.Items.Add(New CustomControl.ComboBoxExItem(EposDatabase.cUsrTxt.Txt("Centre"), StringAlignment.Center))
        comJustify.Items.Add(New CustomControl.ComboBoxExItem(EposDatabase.cUsrTxt.Txt("Right"), StringAlignment.Far))

        txtText.Text = m_objCurrentRec.TextLine
        comJustify.SelectedItemData = m_objCurrentRec.m_eJustification
        chkBold.Checked = m_objCurrentRec.m_bBold
        chkDblWidth.Checked = m_objCurrentRec.m_bDblWidth
        chkDblHeight.Checked = m_objCurrentRec.m_bDblHeight
        chkUnderLine.Checked = m_objCurrentRec.m_bUnderLine
    End Sub

    ''' <summary>
    ''' Writes the line's text and print settings into the record passed to the constructor.
    ''' </summary>
    Private Sub frmChangeVoucherDetail_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        m_objCurrentRec.TextLine = txtText.Text
        If comJustify.SelectedItemData IsNot Nothing Then
            m_objCurrentRec.m_eJustification = CType(comJustify.SelectedItemData, StringAlignment)
        End If
        m_objCurrentRec.m_bBold = chkBold.Checked
        m_objCurrentRec.m_bDblWidth = chkDblWidth.Checked
        m_objCurrentRec.m_bDblHeight = chkDblHeight.Checked
        m_objCurrentRec.m_bUnderLine = chkUnderLine.Checked
    End Sub
End Class
