' Edits one printer text detail line in a dialog: the constructor copies the record's text, bold,
' double-width, double-height and alignment into the controls. When OK is pressed, those values
' are written back into the same record object, which the caller reads through DetRecord. The
' caller's new-record flag decides whether Delete is shown.
Imports PosLink
Namespace Global.PosLink
Public Class frmChangePrinterTextDetail
    Inherits frmProgramBase

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_bDoesNotBroadcast = True
        WantDeleteConfirmation = False
    End Sub
    ''' <summary>
    ''' Only the reference is stored, so the caller's record object is the one the OK handler
    ''' updates.
    ''' </summary>
    Public Sub New(ByVal bNewRecord As Boolean, ByVal eTextType As EposDatabase.cPrinterTextHead.eNumTextType, ByRef objRec As EposDatabase.cPrinterTextDetail.cPrinterTextDetailRec)
        InitializeComponent()
        m_bDoesNotBroadcast = True
        m_objRec = objRec
        m_bNewRecord = bNewRecord
        WantDeleteConfirmation = False
        ' The alignment combo is filled here, before the record's justification is selected into
        ' it further down.
        EposDatabase.cPrinterTextHead.InitJustifyCombo(Me.comAlignment)
        m_eTextType = eTextType
      If m_bNewRecord = True Then
        Me.DELETEButtonVisible = False
      Else
        Me.DELETEButtonVisible = True
      End If

      Me.txtVoucherNo.Text = CInt(m_eTextType)
      ' The caller's text type overwrites the record's own, for new and existing records alike,
      ' before OK is pressed.
      m_objRec.m_eTextType = m_eTextType
      Me.txtDescription.Text = m_objRec.m_szText
      Me.chkBold.Checked = m_objRec.m_bBold
      Me.chkDBLWidth.Checked = m_objRec.m_bDBLWidth
      Me.chkDBLHeight.Checked = m_objRec.m_bDBLHeight
      Me.comAlignment.SelectedItemData = Me.m_objRec.m_eJustification
    End Sub
    Private Sub frmChangeVoucherDetail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      Me.txtDescription.Focus()
    End Sub
    Private m_objRec As EposDatabase.cPrinterTextDetail.cPrinterTextDetailRec
    Private m_bNewRecord As Boolean = False
    Private m_eTextType As EposDatabase.cPrinterTextHead.eNumTextType

    ''' <summary>
    ''' Control values reach the record only here, so leaving without OK keeps the record's earlier
    ''' values, apart from the text type already stamped in the constructor.
    ''' </summary>
    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
      m_objRec.m_szText = Me.txtDescription.Text
      m_objRec.m_bBold = Me.chkBold.Checked
      m_objRec.m_bDBLWidth = Me.chkDBLWidth.Checked
      m_objRec.m_bDBLHeight = Me.chkDBLHeight.Checked
      m_objRec.m_eJustification = CType(Me.comAlignment.SelectedItemData, EposDatabase.cPrinterTextDetail.ePrintAlign)
    End Sub
    Public ReadOnly Property DetRecord() As EposDatabase.cPrinterTextDetail.cPrinterTextDetailRec
      Get
        Return m_objRec
      End Get
    End Property

  End Class
End Namespace
