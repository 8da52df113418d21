' Edits one receipt-design field in a dialog. The constructor fills the type label, text box,
' check boxes and alignment list from the passed object. The base form's OK, Cancel and Delete
' events then decide what happens to that object. The object is kept in m_obj and changed in
' place, so the caller sees the edits without anything being handed back. A clone is taken first
' into m_objOrig as the state before editing, and control values reach the object only when OK is
' pressed.
Imports CustomControl.ReceiptDesign
Imports CustomControl.ReceiptDesign.ObjectClass
Imports System.Drawing.Printing

Public Class frmEditReceiptField
    ''' <summary>
    ''' The caller's own object, which the OK and Delete handlers change directly.
    ''' </summary>
    Dim m_obj As CustomControl.ReceiptDesign.ObjectClass
    ''' <summary>
    ''' Clone of the field as it was when the form opened.
    ''' </summary>
    Dim m_objOrig As CustomControl.ReceiptDesign.ObjectClass

    Sub New(ByVal obj As CustomControl.ReceiptDesign.ObjectClass)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_bDoesNotBroadcast = True

        m_objOrig = obj.Clone
        Dim sFieldType As String = String.Empty
        ' Turns the field type into a display label; None, or any value not listed here, leaves
        ' the string empty.
        Select Case obj.FieldType
            Case eFieldType.Change
                sFieldType = "Change"
            Case eFieldType.ClerkText
                sFieldType = "Clerk Name"
            Case eFieldType.DateTime
                sFieldType = "Date/Time"
            Case eFieldType.FooterText
                sFieldType = "Footer Text"
            Case eFieldType.HeadingText
                sFieldType = "Heading Text"
            Case eFieldType.ItemCount
                sFieldType = "Item Count"
            Case eFieldType.ItemDescrip
                sFieldType = "Item Description"
            Case eFieldType.ItemQty
                sFieldType = "Item Quantity"
            Case eFieldType.ItemValue
                sFieldType = "Item Value"
            Case eFieldType.MediaDescrip
                sFieldType = "Media Description"
            Case eFieldType.MediaValue
                sFieldType = "Media Value"
            Case eFieldType.None
                sFieldType = String.Empty
            Case eFieldType.SalesTotal
                sFieldType = "Sales Total"
            Case eFieldType.TerminalText
                sFieldType = "Terminal Description"
            Case eFieldType.TransInfoText
                sFieldType = "Transaction Info Text"
            Case eFieldType.TransNo
                sFieldType = "Transaction No"
            Case eFieldType.UserText
                sFieldType = "User Text"
            Case eFieldType.VatDescrip
                sFieldType = "Vat Description"
            Case eFieldType.VatValue
                sFieldType = "Vat Value"
        End Select
        ' An empty label hides both the caption and the text box, so a field of type None shows no
        ' type row.
        If sFieldType.Length > 0 Then
            txtFieldType.Text = sFieldType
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

        ' Justification
        comAlignment.AddCol(1, 300)
        comAlignment.Items.Add(New CustomControl.ComboBoxExItem("Left", eJustification.Left))
        comAlignment.Items.Add(New CustomControl.ComboBoxExItem("Right", eJustification.Right))
        comAlignment.Items.Add(New CustomControl.ComboBoxExItem("Centre", eJustification.Centre))

        ' This is an exact comparison, so a style such as Bold plus Italic leaves the box
        ' unchecked.
        If obj.FontStyle = Drawing.FontStyle.Bold Then
            chkBold.Checked = True
        End If

        comAlignment.SelectedItemData = obj.Justification
    End Sub
    Private Sub frmEditReceiptField_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        ' Points m_obj back at the clone; the caller's object was never written, since only OK
        ' copies control values into it.
        m_obj = m_objOrig
    End Sub
    Private Sub frmEditReceiptField_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        ' Only sets the flag on the field; removing it is left to whatever reads Deleted.
        m_obj.Deleted = True
    End Sub
    Private Sub frmEditReceiptField_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        m_obj.Text = txtFieldText.Text
        m_obj.DoubleHeight = chkdblHeight.Checked
        m_obj.DoubleWidth = chkDblWidth.Checked
        m_obj.Justification = CType(comAlignment.SelectedItemData, StringAlignment)
        ' The style becomes Bold or Regular only, so other style bits on the field, such as
        ' Italic, are lost once OK is pressed.
        If chkBold.Checked = True Then
            m_obj.FontStyle = Drawing.FontStyle.Bold
        Else
            m_obj.FontStyle = Drawing.FontStyle.Regular
        End If

    End Sub

End Class
