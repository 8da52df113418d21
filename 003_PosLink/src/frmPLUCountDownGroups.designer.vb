<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPLUCountDownGroups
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
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lstPLUS = New CustomControl.RoundedListview()
        Me.lstLinkedPLUS = New CustomControl.RoundedListview()
        Me.btnAddRemove = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(181, 72)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.keyboardonly
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.TabIndex = 82
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(11, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(164, 20)
        Me.Label2.TabIndex = 81
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(181, 46)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 80
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(11, 46)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(165, 19)
        Me.Label6.TabIndex = 79
        Me.Label6.Text = "Offset:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstPLUS
        '
        Me.lstPLUS.AllowHilightItem = True
        Me.lstPLUS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstPLUS.BackGroundColour = System.Drawing.Color.Black
        Me.lstPLUS.BeepDisabled = False
        Me.lstPLUS.ButtonTheme = CustomControl.fsButton.Themes.Colour9
        Me.lstPLUS.CancelButtonText = "ESC"
        Me.lstPLUS.ClearBufferDelay = 3
        Me.lstPLUS.HeaderHeight = 30
        Me.lstPLUS.HilightBackColour = System.Drawing.Color.White
        Me.lstPLUS.HilightForeColour = System.Drawing.Color.Black
        Me.lstPLUS.ItemPadding = 0
        Me.lstPLUS.Location = New System.Drawing.Point(14, 110)
        Me.lstPLUS.MultiSelectMode = False
        Me.lstPLUS.MultiToggleMode = False
        Me.lstPLUS.Name = "lstPLUS"
        Me.lstPLUS.NoRecordsText = ""
        Me.lstPLUS.OKButtonText = "OK"
        Me.lstPLUS.ResizeColNo = 0
        Me.lstPLUS.SearchCol = 2
        Me.lstPLUS.SelectedIndex = 0
        Me.lstPLUS.ShowOkCancelKeys = False
        Me.lstPLUS.ShowScrollKeys = True
        Me.lstPLUS.Size = New System.Drawing.Size(359, 413)
        Me.lstPLUS.TabIndex = 83
        Me.lstPLUS.Text = "RoundedListview1"
        Me.lstPLUS.TopIndex = CType(0, Long)
        Me.lstPLUS.UseFilteredSearch = False
        '
        'lstLinkedPLUS
        '
        Me.lstLinkedPLUS.AllowHilightItem = True
        Me.lstLinkedPLUS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstLinkedPLUS.BackGroundColour = System.Drawing.Color.Black
        Me.lstLinkedPLUS.BeepDisabled = False
        Me.lstLinkedPLUS.ButtonTheme = CustomControl.fsButton.Themes.Colour9
        Me.lstLinkedPLUS.CancelButtonText = "ESC"
        Me.lstLinkedPLUS.ClearBufferDelay = 3
        Me.lstLinkedPLUS.HeaderHeight = 30
        Me.lstLinkedPLUS.HilightBackColour = System.Drawing.Color.White
        Me.lstLinkedPLUS.HilightForeColour = System.Drawing.Color.Black
        Me.lstLinkedPLUS.ItemPadding = 0
        Me.lstLinkedPLUS.Location = New System.Drawing.Point(456, 110)
        Me.lstLinkedPLUS.MultiSelectMode = False
        Me.lstLinkedPLUS.MultiToggleMode = False
        Me.lstLinkedPLUS.Name = "lstLinkedPLUS"
        Me.lstLinkedPLUS.NoRecordsText = ""
        Me.lstLinkedPLUS.OKButtonText = "OK"
        Me.lstLinkedPLUS.ResizeColNo = 0
        Me.lstLinkedPLUS.SearchCol = 2
        Me.lstLinkedPLUS.SelectedIndex = 0
        Me.lstLinkedPLUS.ShowOkCancelKeys = False
        Me.lstLinkedPLUS.ShowScrollKeys = True
        Me.lstLinkedPLUS.Size = New System.Drawing.Size(359, 413)
        Me.lstLinkedPLUS.TabIndex = 84
        Me.lstLinkedPLUS.Text = "RoundedListview1"
        Me.lstLinkedPLUS.TopIndex = CType(0, Long)
        Me.lstLinkedPLUS.UseFilteredSearch = False
        '
        'btnAddRemove
        '
        Me.btnAddRemove.Location = New System.Drawing.Point(379, 255)
        Me.btnAddRemove.Name = "btnAddRemove"
        Me.btnAddRemove.Size = New System.Drawing.Size(71, 56)
        Me.btnAddRemove.TabIndex = 85
        Me.btnAddRemove.Text = "Button1"
        Me.btnAddRemove.UseVisualStyleBackColor = True
        '
        'frmPLUCountDownGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(830, 595)
        Me.Controls.Add(Me.btnAddRemove)
        Me.Controls.Add(Me.lstLinkedPLUS)
        Me.Controls.Add(Me.lstPLUS)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPLUCountDownGroups"
        Me.OKButtonVisible = True
        Me.Title = "Plu Countdown Groups"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.lstPLUS, 0)
        Me.Controls.SetChildIndex(Me.lstLinkedPLUS, 0)
        Me.Controls.SetChildIndex(Me.btnAddRemove, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lstPLUS As CustomControl.RoundedListview
    Friend WithEvents lstLinkedPLUS As CustomControl.RoundedListview
    Friend WithEvents btnAddRemove As System.Windows.Forms.Button
End Class
