<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModifers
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
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.txtItemPrefix = New CustomControl.InputBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtFactor = New CustomControl.InputBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDescription = New CustomControl.InputBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtItemSuffix = New CustomControl.InputBox
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(38, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 22)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Modifier No:"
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
        'txtItemPrefix
        '
        Me.txtItemPrefix.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtItemPrefix.ClearIsBackSpace = False
        Me.txtItemPrefix.LabelFontColour = System.Drawing.SystemColors.Control
        Me.txtItemPrefix.Location = New System.Drawing.Point(154, 112)
        Me.txtItemPrefix.LookFeel = CustomControl.InputBox.enumLookAndFeel.Office2007
        Me.txtItemPrefix.Name = "txtItemPrefix"
        Me.txtItemPrefix.PopupType = CustomControl.InputBox.MaskOptions.UserMask
        Me.txtItemPrefix.Size = New System.Drawing.Size(213, 22)
        Me.txtItemPrefix.TabIndex = 82
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(63, 112)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 22)
        Me.Label3.TabIndex = 81
        Me.Label3.Text = "Item Prefix:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFactor
        '
        Me.txtFactor.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtFactor.ClearIsBackSpace = False
        Me.txtFactor.DecimalPlaces = 2
        Me.txtFactor.LabelFontColour = System.Drawing.SystemColors.Control
        Me.txtFactor.Location = New System.Drawing.Point(154, 85)
        Me.txtFactor.LookFeel = CustomControl.InputBox.enumLookAndFeel.Office2007
        Me.txtFactor.Name = "txtFactor"
        Me.txtFactor.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtFactor.Size = New System.Drawing.Size(104, 22)
        Me.txtFactor.TabIndex = 80
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(64, 85)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 22)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Factor:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.Control
        Me.txtDescription.Location = New System.Drawing.Point(154, 57)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Office2007
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.UserMask
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(64, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 22)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Description:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(64, 137)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 22)
        Me.Label1.TabIndex = 83
        Me.Label1.Text = "Item Suffix:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtItemSuffix
        '
        Me.txtItemSuffix.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtItemSuffix.ClearIsBackSpace = False
        Me.txtItemSuffix.LabelFontColour = System.Drawing.SystemColors.Control
        Me.txtItemSuffix.Location = New System.Drawing.Point(155, 140)
        Me.txtItemSuffix.LookFeel = CustomControl.InputBox.enumLookAndFeel.Office2007
        Me.txtItemSuffix.Name = "txtItemSuffix"
        Me.txtItemSuffix.PopupType = CustomControl.InputBox.MaskOptions.UserMask
        Me.txtItemSuffix.Size = New System.Drawing.Size(213, 22)
        Me.txtItemSuffix.TabIndex = 84
        '
        'frmModifers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(603, 213)
        Me.Controls.Add(Me.txtItemSuffix)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtItemPrefix)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtFactor)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.ForeColor = System.Drawing.SystemColors.Control
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmModifers"
        Me.OKButtonVisible = True
        Me.Title = "Modifiers"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtFactor, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtItemPrefix, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtItemSuffix, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtItemPrefix As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtFactor As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtItemSuffix As CustomControl.InputBox
End Class
