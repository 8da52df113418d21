<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeliveryLocationMappings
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
        Me.txtCode = New CustomControl.InputBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtDeliveryLocation = New CustomControl.InputBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.comMappingType = New CustomControl.ComboBoxEx2
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtMappingOffset = New CustomControl.InputBox
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(56, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(131, 22)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Offset:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(192, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtCode
        '
        Me.txtCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCode.ClearIsBackSpace = False
        Me.txtCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCode.Location = New System.Drawing.Point(192, 124)
        Me.txtCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.KeyboardEnterButtonLook
        Me.txtCode.MaxLength = 60
        Me.txtCode.Name = "txtCode"
        Me.txtCode.PopupType = CustomControl.InputBox.MaskOptions.Alpha2
        Me.txtCode.Size = New System.Drawing.Size(329, 22)
        Me.txtCode.TabIndex = 78
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(53, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(134, 22)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Code:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDeliveryLocation
        '
        Me.txtDeliveryLocation.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDeliveryLocation.ClearIsBackSpace = False
        Me.txtDeliveryLocation.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDeliveryLocation.Location = New System.Drawing.Point(192, 152)
        Me.txtDeliveryLocation.LookFeel = CustomControl.InputBox.enumLookAndFeel.KeyboardEnterButtonLook
        Me.txtDeliveryLocation.MaxLength = 60
        Me.txtDeliveryLocation.Name = "txtDeliveryLocation"
        Me.txtDeliveryLocation.PopupType = CustomControl.InputBox.MaskOptions.Alpha2
        Me.txtDeliveryLocation.Size = New System.Drawing.Size(329, 22)
        Me.txtDeliveryLocation.TabIndex = 80
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(50, 152)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(137, 22)
        Me.Label1.TabIndex = 79
        Me.Label1.Text = "Delivery Location:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMappingType
        '
        Me.comMappingType.BackgroundColour = System.Drawing.Color.White
        Me.comMappingType.BeepDisabled = False
        Me.comMappingType.ButtonColour = System.Drawing.Color.Empty
        Me.comMappingType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comMappingType.ButtonTheme = CustomControl.fsButton.Themes.Theme2
        Me.comMappingType.Location = New System.Drawing.Point(192, 67)
        Me.comMappingType.MaxDropItems = 10
        Me.comMappingType.Name = "comMappingType"
        Me.comMappingType.SelectedIndex = 0
        Me.comMappingType.SelectedItem = Nothing
        Me.comMappingType.SingleClickSelection = True
        Me.comMappingType.Size = New System.Drawing.Size(185, 22)
        Me.comMappingType.TabIndex = 100
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(16, 67)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(173, 22)
        Me.Label11.TabIndex = 99
        Me.Label11.Text = "Mapping Type:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(16, 96)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(173, 22)
        Me.Label12.TabIndex = 101
        Me.Label12.Text = "Mapping Offset:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMappingOffset
        '
        Me.txtMappingOffset.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMappingOffset.ClearIsBackSpace = False
        Me.txtMappingOffset.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMappingOffset.Location = New System.Drawing.Point(192, 96)
        Me.txtMappingOffset.LookFeel = CustomControl.InputBox.enumLookAndFeel.KeyboardEnterButtonLook
        Me.txtMappingOffset.Name = "txtMappingOffset"
        Me.txtMappingOffset.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMappingOffset.Size = New System.Drawing.Size(97, 22)
        Me.txtMappingOffset.TabIndex = 102
        '
        'frmDeliveryLocationMappings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(603, 305)
        Me.Controls.Add(Me.comMappingType)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtMappingOffset)
        Me.Controls.Add(Me.txtDeliveryLocation)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtCode)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmDeliveryLocationMappings"
        Me.OKButtonVisible = True
        Me.Title = "Delivery Location Mappings"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtCode, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtDeliveryLocation, 0)
        Me.Controls.SetChildIndex(Me.txtMappingOffset, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.comMappingType, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtCode As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDeliveryLocation As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comMappingType As CustomControl.ComboBoxEx2
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtMappingOffset As CustomControl.InputBox
End Class
