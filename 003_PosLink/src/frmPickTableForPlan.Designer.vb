<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPickTableForPlan
    Inherits frmProgramBase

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
        Me.lblDisplay = New System.Windows.Forms.Label()
        Me.KeyPadControl1 = New CustomControl.Keypad()
        Me.comShape = New CustomControl.ComboBoxEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comCopyTable = New CustomControl.ComboBoxEx()
        Me.SuspendLayout()
        '
        'lblDisplay
        '
        Me.lblDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDisplay.BackColor = System.Drawing.Color.Transparent
        Me.lblDisplay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisplay.Location = New System.Drawing.Point(49, 55)
        Me.lblDisplay.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDisplay.Name = "lblDisplay"
        Me.lblDisplay.Size = New System.Drawing.Size(259, 33)
        Me.lblDisplay.TabIndex = 7
        Me.lblDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.Cols = 3
        Me.KeyPadControl1.DecimalPlaces = 0
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.Location = New System.Drawing.Point(49, 89)
        Me.KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 4
        Me.KeyPadControl1.Size = New System.Drawing.Size(259, 270)
        Me.KeyPadControl1.TabIndex = 6
        Me.KeyPadControl1.Value = ""
        '
        'comShape
        '
        Me.comShape.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comShape.FormattingEnabled = True
        Me.comShape.Location = New System.Drawing.Point(113, 363)
        Me.comShape.Name = "comShape"
        Me.comShape.SelectedItemData = Nothing
        Me.comShape.SelectedItemData2 = Nothing
        Me.comShape.Size = New System.Drawing.Size(195, 22)
        Me.comShape.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(51, 363)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 22)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Shape:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(31, 391)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 22)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Size From:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCopyTable
        '
        Me.comCopyTable.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCopyTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCopyTable.FormattingEnabled = True
        Me.comCopyTable.Location = New System.Drawing.Point(113, 391)
        Me.comCopyTable.Name = "comCopyTable"
        Me.comCopyTable.SelectedItemData = Nothing
        Me.comCopyTable.SelectedItemData2 = Nothing
        Me.comCopyTable.Size = New System.Drawing.Size(195, 22)
        Me.comCopyTable.TabIndex = 10
        '
        'frmPickTableForPlan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.ClientSize = New System.Drawing.Size(367, 482)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comCopyTable)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comShape)
        Me.Controls.Add(Me.lblDisplay)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPickTableForPlan"
        Me.Title = "Enter Table Number"
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.Controls.SetChildIndex(Me.lblDisplay, 0)
        Me.Controls.SetChildIndex(Me.comShape, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comCopyTable, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
    Friend WithEvents comShape As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comCopyTable As CustomControl.ComboBoxEx
End Class
