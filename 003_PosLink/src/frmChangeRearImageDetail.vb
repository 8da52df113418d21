' Edits one rear-image detail record. The constructor fills the media combo with rear images,
' shows the offset and loads the record's image name and duration into the controls. On OK the
' chosen image and duration are written back into the held record, which the caller reads through
' DetRecord. The delete button shows only when an existing record is edited.
Imports EposDatabase
Public Class frmChangeRearImageDetail
    Private m_objRec As cRearImagesDetail.cRearImagesDetailRec
    Private m_bNewRecord As Boolean = False
    Private m_lOffset As Long

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False
    End Sub

    Public Sub New(ByVal bNewRecord As Boolean, ByVal lOffsetNo As Long, ByRef objRec As cRearImagesDetail.cRearImagesDetailRec)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_bDoesNotBroadcast = True
        Me.WantDeleteConfirmation = False

        m_objRec = objRec
        m_bNewRecord = bNewRecord
        ' The combo must be filled before SelectedItemData is set below, or the stored image name
        ' would have no item to select.
        cImages.InitCombo(Me.comMedia, gblOptions.szAppPath, cImages.eImageType.m_kiRearImage)

        m_lOffset = lOffsetNo
        If m_bNewRecord Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If


        Me.txtVoucherNo.Text = lOffsetNo
        ' The record is stamped with the offset passed in, so DetRecord returns it together with
        ' the edited fields.
        m_objRec.m_lOffset = lOffsetNo
        Me.comMedia.SelectedItemData = m_objRec.m_szImageName
        Me.txtDuration.Text = m_objRec.m_iDurationSeconds
    End Sub

    Private Sub frmChangeVoucherDetail_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Me.comMedia.Focus()
    End Sub

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        m_objRec.m_szImageName = CStr(comMedia.SelectedItemData)
        m_objRec.m_iDurationSeconds = txtDuration.LongValue
    End Sub

    Public ReadOnly Property DetRecord() As cRearImagesDetail.cRearImagesDetailRec
        Get
            Return m_objRec
        End Get
    End Property

End Class
