''' <summary>
''' Lets the user edit one voucher field object in a dialog: its text, double height and width, bold
''' style and alignment. The constructor clones the object, shows a readable name for its field
''' type, and fills the controls from the object's values. The OK, Cancel and Delete events from the
''' base form then act on that object. OK copies the control values back into the object that was
''' passed in. Delete marks that object as deleted. Cancel points the form's field at the pre-edit
''' clone.
''' </summary>
Public Class frmEditVoucherField

    ''' <summary>
    ''' Holds the caller's own object, not a copy, so OK and Delete change what the caller sees.
    ''' </summary>
    Dim m_obj As CustomControl.VoucherDesign.ObjectClass
    ''' <summary>
    ''' Snapshot of the object taken before any editing, used when Cancel is pressed.
    ''' </summary>
    Dim m_objOrig As CustomControl.VoucherDesign.ObjectClass

    Public Sub New(ByVal obj As CustomControl.VoucherDesign.ObjectClass)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        m_bDoesNotBroadcast = True

        ' The clone is taken before the controls are filled, so it keeps the values exactly as
        ' they were passed in.
        m_objOrig = CType(obj.Clone, CustomControl.VoucherDesign.ObjectClass)

        Dim sName As String = String.Empty

        ' Maps the field type to a display name; None, and any type not listed below, leaves the
        ' name empty.
        Select Case obj.FieldType

            Case CustomControl.VoucherDesign.eFieldType.Change
                sName = "Change"

            Case CustomControl.VoucherDesign.eFieldType.ClerkName
                sName = "Clerk Name"

            Case CustomControl.VoucherDesign.eFieldType.DateTime
                sName = "Date/Time"

            Case CustomControl.VoucherDesign.eFieldType.FooterText
                sName = "Footer Text"

            Case CustomControl.VoucherDesign.eFieldType.HeadingText
                sName = "Heading Text"

            Case CustomControl.VoucherDesign.eFieldType.ItemCount
                sName = "Item Count"

            Case CustomControl.VoucherDesign.eFieldType.ItemDescription
                sName = "Item Description"

            Case CustomControl.VoucherDesign.eFieldType.ItemQuantity
                sName = "Item Quantity"

            Case CustomControl.VoucherDesign.eFieldType.ItemValue
                sName = "Item Value"

            Case CustomControl.VoucherDesign.eFieldType.MediaDescription
                sName = "Media Description"

            Case CustomControl.VoucherDesign.eFieldType.MediaValue
                sName = "Media Value"

            Case CustomControl.VoucherDesign.eFieldType.None
                sName = String.Empty

            Case CustomControl.VoucherDesign.eFieldType.SalesTotal
                sName = "Sales Total"

            Case CustomControl.VoucherDesign.eFieldType.TerminalDescription
                sName = "Terminal Description"

            Case CustomControl.VoucherDesign.eFieldType.TransactionInfoText
                sName = "Transaction Info Text"

            Case CustomControl.VoucherDesign.eFieldType.TransactionNo
                sName = "Transaction No"

            Case CustomControl.VoucherDesign.eFieldType.UserText
                sName = "User Text"

            Case CustomControl.VoucherDesign.eFieldType.VatDescription
                sName = "Vat Description"

            Case CustomControl.VoucherDesign.eFieldType.VatValue
                sName = "Vat Value"
        End Select

        ' An empty name hides both the label and the text box, so the dialog does not show a blank
        ' field type.
        If sName.Length > 0 Then
            txtFieldType.Text = sName
            txtFieldType.Visible = True
            lblFieldType.Visible = True
        Else
            txtFieldType.Visible = False
            lblFieldType.Visible = False
        End If

        txtFieldText.Text = obj.Text
        chkdblHeight.Checked = obj.DoubleHeight
        chkDblWidth.Checked = obj.DoubleWidth

        m_obj = obj

        comAlignment.AddCol(1, 300)

        ' Each item carries a StringAlignment value as its item data, so Justification can be read
        ' and set through SelectedItemData.
        comAlignment.Items.Add(New CustomControl.ComboBoxExItem("Left", StringAlignment.Near))
        comAlignment.Items.Add(New CustomControl.ComboBoxExItem("Right", StringAlignment.Far))
        comAlignment.Items.Add(New CustomControl.ComboBoxExItem("Centre", StringAlignment.Center))

        ' This is an exact match, so a combined style such as Bold plus Italic leaves the box
        ' unchecked.
        If obj.FontStyle = Drawing.FontStyle.Bold Then
            chkBold.Checked = True
        End If

        comAlignment.SelectedItemData = obj.Justification

    End Sub

    Private Sub frmEditReceiptField_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed

        ' Only the form's field is swapped to the clone; the caller's object was never written to,
        ' because values are copied only in the OK handler.
        m_obj = m_objOrig

    End Sub

    Private Sub frmEditReceiptField_OnDeletePressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed

        m_obj.Deleted = True

    End Sub

    Private Sub frmEditReceiptField_OnOKPressed(ByVal sender As System.Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        m_obj.Text = txtFieldText.Text
        m_obj.DoubleHeight = chkdblHeight.Checked
        m_obj.DoubleWidth = chkDblWidth.Checked
        m_obj.Justification = comAlignment.SelectedItemData

        ' Only Bold or Regular is stored, so any other style bits on the object are dropped.
        If chkBold.Checked = True Then
            m_obj.FontStyle = Drawing.FontStyle.Bold
        Else
            m_obj.FontStyle = Drawing.FontStyle.Regular
        End If

    End Sub

End Class
