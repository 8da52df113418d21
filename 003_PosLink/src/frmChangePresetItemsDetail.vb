' Edit dialog for one preset item detail record, with its layout chosen by the preset type. The
' constructor keeps the passed record, stamps the preset type onto it, picks which input controls
' show for that type and fills them from the record. When OK is pressed, the handler writes the
' description and the type-specific converted values back into the held record, which callers read
' through DetRecord. Both Select Case blocks switch on the same type, so a type added to one needs
' matching handling in the other.
Imports EposDatabase
Public Class frmChangePresetItemsDetail
    Inherits PosLink.frmProgramBase

    Private m_objRec As cPresetItemsDetail.cPresetItemsDetailRec
    ''' <summary>
    ''' Decides whether the delete button is shown, since a new record has nothing to delete.
    ''' </summary>
    Private m_bNewRecord As Boolean = False
    ''' <summary>
    ''' Set only by the full constructor, and used both for the control layout and for the
    ''' conversion done on OK.
    ''' </summary>
    Private m_ePresetType As EposDatabase.cPresetItemsHead.eNumType

#Region "Form Declaration"
    ''' <summary>
    ''' Leaves the record and preset type at their defaults, because only the other constructor
    ''' loads a record.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        m_bDoesNotBroadcast = True
        WantDeleteConfirmation = False
    End Sub
    Public Sub New(ByVal bNewRecord As Boolean, ByVal ePresetType As EposDatabase.cPresetItemsHead.eNumType, ByRef objRec As EposDatabase.cPresetItemsDetail.cPresetItemsDetailRec)
        InitializeComponent()

        m_bDoesNotBroadcast = True
        m_objRec = objRec
        m_bNewRecord = bNewRecord

        WantDeleteConfirmation = False

        m_ePresetType = ePresetType
        If m_bNewRecord = True Then
            Me.DELETEButtonVisible = False
        Else
            Me.DELETEButtonVisible = True
        End If

        'title
        txtVoucherNo.Text = m_ePresetType

        ' Stamps the type onto the record, so the saved detail carries the type the dialog was
        ' opened for.
        m_objRec.m_ePresetType = m_ePresetType

        'Item text & value lengths
        Me.txtValue2.Visible = False
        Me.lblValue2.Visible = False
        Me.comValue1.Visible = False
        ' Value 2 and the combo start hidden, and each case shows only what its type needs.
        ' CustomerName also hides value 1, so for that type only the description can be edited.
        Select Case m_ePresetType

            Case EposDatabase.cPresetItemsHead.eNumType.Amount
                txtValue1.PopupType = CustomControl.InputBox.MaskOptions.Numeric
                txtValue1.DecimalPlaces = 2
            Case EposDatabase.cPresetItemsHead.eNumType.Quantity
                txtValue1.PopupType = CustomControl.InputBox.MaskOptions.Numeric
                txtValue1.DecimalPlaces = 0
            Case EposDatabase.cPresetItemsHead.eNumType.LocationNo
                txtValue1.PopupType = CustomControl.InputBox.MaskOptions.Numeric
                txtValue1.DecimalPlaces = 0
            Case EposDatabase.cPresetItemsHead.eNumType.CustomerName
                txtValue1.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
                txtValue1.DecimalPlaces = 0
                txtValue1.Visible = False
                lblValue1.Visible = False
            Case EposDatabase.cPresetItemsHead.eNumType.CreditCard
                lblValue1.Visible = True
                lblValue1.Text = "Track Type"
                Me.comValue1.Visible = True
                cTransaction.InitTrackTypeComboTableTab(Me.comValue1, "")
                Me.txtValue1.Visible = False
                lblValue2.Text = "Track Offset"
                lblValue2.Visible = True
                txtValue2.PopupType = CustomControl.InputBox.MaskOptions.Numeric
                txtValue2.DecimalPlaces = 0
                txtValue2.Visible = True
                ' Preselects the track type from the record's integer value.
                comValue1.SelectedItemData = m_objRec.ItemValueInt1

        End Select

        '       Load the preset data
        txtDescription.Text = m_objRec.ItemText
        ' Loaded for every type, even where the box is hidden.
        txtValue1.Text = m_objRec.ItemValueString1
        txtValue2.Text = m_objRec.ItemValueString2


    End Sub
#End Region

    Private Sub frmChangeVoucherDetail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtDescription.Focus()

    End Sub

    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        ''Length checks applied to text boxes already
        m_objRec.ItemText = txtDescription.Text

        ' Each case converts the text through cUtilities before storing it, for example Amount
        ' through StringToDouble. Only CreditCard and Case Else assign ItemValueString2, so the
        ' other types leave it as loaded.
        Select Case m_ePresetType
            Case EposDatabase.cPresetItemsHead.eNumType.Amount
                m_objRec.ItemValueString1 = cUtilities.StringToDouble(txtValue1.Text)
            Case EposDatabase.cPresetItemsHead.eNumType.CreditCard
                ' For this type the track type comes from the combo's item data, because the value
                ' 1 text box is hidden.
                m_objRec.ItemValueString1 = comValue1.SelectedItemData
                m_objRec.ItemValueString2 = cUtilities.StringToLong(txtValue2.Text)
            Case EposDatabase.cPresetItemsHead.eNumType.CustomerName
                m_objRec.ItemValueString1 = cUtilities.StringtoString(txtValue1.Text)
            Case EposDatabase.cPresetItemsHead.eNumType.LocationNo
                m_objRec.ItemValueString1 = cUtilities.StringToInt(txtValue1.Text)
            Case EposDatabase.cPresetItemsHead.eNumType.Quantity
                m_objRec.ItemValueString1 = cUtilities.StringToInt(txtValue1.Text)
            Case Else
                m_objRec.ItemValueString1 = txtValue1.Text
                m_objRec.ItemValueString2 = txtValue2.Text

        End Select

    End Sub

#Region "Form Get Property Procedures"

    ''' <summary>
    ''' Returns the record as updated by the OK handler, so callers can take the edited values from
    ''' it.
    ''' </summary>
    Public ReadOnly Property DetRecord() As EposDatabase.cPresetItemsDetail.cPresetItemsDetailRec
        Get
            Return m_objRec
        End Get
    End Property

#End Region

End Class
