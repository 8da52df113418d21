<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetStockTakingUpdates
    Inherits PosLink.frmPopupBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLocation = New System.Windows.Forms.Label()
        Me.comLocation = New CustomControl.ComboBoxEx()
        Me.lblCategory = New System.Windows.Forms.Label()
        Me.txtCategory = New CustomControl.InputBox()
        Me.lblSupplier = New System.Windows.Forms.Label()
        Me.txtSupplier = New CustomControl.InputBox()
        Me.lblNoteNumber = New System.Windows.Forms.Label()
        Me.txtNoteNumber = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'lblLocation
        '
        Me.lblLocation.BackColor = System.Drawing.Color.Transparent
        Me.lblLocation.Location = New System.Drawing.Point(12, 80)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(150, 22)
        Me.lblLocation.Text = "Location:"
        Me.lblLocation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLocation
        '
        Me.comLocation.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLocation.Location = New System.Drawing.Point(170, 80)
        Me.comLocation.Name = "comLocation"
        Me.comLocation.Size = New System.Drawing.Size(300, 22)
        '
        'lblCategory
        '
        Me.lblCategory.BackColor = System.Drawing.Color.Transparent
        Me.lblCategory.Location = New System.Drawing.Point(12, 120)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Size = New System.Drawing.Size(150, 22)
        Me.lblCategory.Text = "Category:"
        Me.lblCategory.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCategory
        '
        Me.txtCategory.Location = New System.Drawing.Point(170, 120)
        Me.txtCategory.Name = "txtCategory"
        Me.txtCategory.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtCategory.Size = New System.Drawing.Size(300, 22)
        '
        'lblSupplier
        '
        Me.lblSupplier.BackColor = System.Drawing.Color.Transparent
        Me.lblSupplier.Location = New System.Drawing.Point(12, 160)
        Me.lblSupplier.Name = "lblSupplier"
        Me.lblSupplier.Size = New System.Drawing.Size(150, 22)
        Me.lblSupplier.Text = "Supplier:"
        Me.lblSupplier.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSupplier
        '
        Me.txtSupplier.Location = New System.Drawing.Point(170, 160)
        Me.txtSupplier.Name = "txtSupplier"
        Me.txtSupplier.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtSupplier.Size = New System.Drawing.Size(300, 22)
        '
        'lblNoteNumber
        '
        Me.lblNoteNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblNoteNumber.Location = New System.Drawing.Point(12, 200)
        Me.lblNoteNumber.Name = "lblNoteNumber"
        Me.lblNoteNumber.Size = New System.Drawing.Size(150, 22)
        Me.lblNoteNumber.Text = "Note Number:"
        Me.lblNoteNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNoteNumber
        '
        Me.txtNoteNumber.Location = New System.Drawing.Point(170, 200)
        Me.txtNoteNumber.Name = "txtNoteNumber"
        Me.txtNoteNumber.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtNoteNumber.Size = New System.Drawing.Size(300, 22)
        '
        'frmGetStockTakingUpdates
        '
        Me.ClientSize = New System.Drawing.Size(633, 300)
        Me.Controls.Add(Me.lblLocation)
        Me.Controls.Add(Me.comLocation)
        Me.Controls.Add(Me.lblCategory)
        Me.Controls.Add(Me.txtCategory)
        Me.Controls.Add(Me.lblSupplier)
        Me.Controls.Add(Me.txtSupplier)
        Me.Controls.Add(Me.lblNoteNumber)
        Me.Controls.Add(Me.txtNoteNumber)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmGetStockTakingUpdates"
        Me.Title = "Stock Taking"
        Me.Controls.SetChildIndex(Me.lblLocation, 0)
        Me.Controls.SetChildIndex(Me.comLocation, 0)
        Me.Controls.SetChildIndex(Me.lblCategory, 0)
        Me.Controls.SetChildIndex(Me.txtCategory, 0)
        Me.Controls.SetChildIndex(Me.lblSupplier, 0)
        Me.Controls.SetChildIndex(Me.txtSupplier, 0)
        Me.Controls.SetChildIndex(Me.lblNoteNumber, 0)
        Me.Controls.SetChildIndex(Me.txtNoteNumber, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLocation As System.Windows.Forms.Label
    Friend WithEvents comLocation As CustomControl.ComboBoxEx
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents txtCategory As CustomControl.InputBox
    Friend WithEvents lblSupplier As System.Windows.Forms.Label
    Friend WithEvents txtSupplier As CustomControl.InputBox
    Friend WithEvents lblNoteNumber As System.Windows.Forms.Label
    Friend WithEvents txtNoteNumber As CustomControl.InputBox
End Class
