<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPriceLevels
    Inherits PosLink.frmProgramBase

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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lstProhibPriceLevels = New CustomControl.RoundedListview()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(38, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Price Level No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(154, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(154, 57)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.ELLIPSES
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(63, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 22)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(10, 97)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(559, 324)
        Me.TabControl1.TabIndex = 107
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstProhibPriceLevels)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage2.Size = New System.Drawing.Size(551, 296)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Adjustment Group Restrictions"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lstProhibPriceLevels
        '
        Me.lstProhibPriceLevels.AllowHilightItem = True
        Me.lstProhibPriceLevels.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstProhibPriceLevels.BackColor = System.Drawing.Color.Transparent
        Me.lstProhibPriceLevels.BackGroundColour = System.Drawing.Color.Black
        Me.lstProhibPriceLevels.BeepDisabled = False
        Me.lstProhibPriceLevels.ButtonTheme = CustomControl.fsButton.Themes.Theme8
        Me.lstProhibPriceLevels.CancelButtonText = "ESC"
        Me.lstProhibPriceLevels.ClearBufferDelay = 3
        Me.lstProhibPriceLevels.DefaultFontName = "Microsoft Sans Serif"
        Me.lstProhibPriceLevels.DefaultFontSize = 12.0!
        Me.lstProhibPriceLevels.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstProhibPriceLevels.ForeColor = System.Drawing.Color.White
        Me.lstProhibPriceLevels.HeaderHeight = 30
        Me.lstProhibPriceLevels.HilightBackColour = System.Drawing.Color.White
        Me.lstProhibPriceLevels.HilightForeColour = System.Drawing.Color.Black
        Me.lstProhibPriceLevels.ItemPadding = 0
        Me.lstProhibPriceLevels.Location = New System.Drawing.Point(6, 6)
        Me.lstProhibPriceLevels.MultiSelectMode = False
        Me.lstProhibPriceLevels.MultiToggleMode = False
        Me.lstProhibPriceLevels.Name = "lstProhibPriceLevels"
        Me.lstProhibPriceLevels.NoRecordsText = ""
        Me.lstProhibPriceLevels.OKButtonText = "OK"
        Me.lstProhibPriceLevels.ResizeColNo = 0
        Me.lstProhibPriceLevels.SearchCol = 2
        Me.lstProhibPriceLevels.SelectedIndex = 0
        Me.lstProhibPriceLevels.ShowOkCancelKeys = False
        Me.lstProhibPriceLevels.ShowScrollKeys = True
        Me.lstProhibPriceLevels.Size = New System.Drawing.Size(539, 284)
        Me.lstProhibPriceLevels.TabIndex = 81
        Me.lstProhibPriceLevels.Text = "lstProhibPriceLevels"
        Me.lstProhibPriceLevels.TopIndex = 0
        Me.lstProhibPriceLevels.UseFilteredSearch = False
        Me.lstProhibPriceLevels.WantGraphicToggle = False
        '
        'frmPriceLevels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(581, 471)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.ForeColor = System.Drawing.Color.Black
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "frmPriceLevels"
        Me.OKButtonVisible = True
        Me.Title = "Price Levels"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstProhibPriceLevels As CustomControl.RoundedListview
End Class
