<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTableProperties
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
        Me.chkAutoSizeTable = New System.Windows.Forms.CheckBox
        Me.txtSeatsDown = New CustomControl.InputBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtSeatsAccross = New CustomControl.InputBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.comShape = New CustomControl.ComboBoxEx
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDescription = New CustomControl.InputBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtTableNo = New CustomControl.InputBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtReservationTableNo = New CustomControl.InputBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtDeliveryCode = New CustomControl.InputBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtDeliveryLocation = New CustomControl.InputBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'chkAutoSizeTable
        '
        Me.chkAutoSizeTable.AutoSize = True
        Me.chkAutoSizeTable.Location = New System.Drawing.Point(158, 268)
        Me.chkAutoSizeTable.Name = "chkAutoSizeTable"
        Me.chkAutoSizeTable.Size = New System.Drawing.Size(108, 19)
        Me.chkAutoSizeTable.TabIndex = 23
        Me.chkAutoSizeTable.Text = "AutoSize Table"
        Me.chkAutoSizeTable.UseVisualStyleBackColor = True
        '
        'txtSeatsDown
        '
        Me.txtSeatsDown.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSeatsDown.ClearIsBackSpace = False
        Me.txtSeatsDown.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtSeatsDown.Location = New System.Drawing.Point(364, 172)
        Me.txtSeatsDown.LookFeel = CustomControl.InputBox.enumLookAndFeel.ControlPanel
        Me.txtSeatsDown.Name = "txtSeatsDown"
        Me.txtSeatsDown.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtSeatsDown.Size = New System.Drawing.Size(113, 25)
        Me.txtSeatsDown.TabIndex = 22
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(268, 172)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 22)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Seats Down:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSeatsAccross
        '
        Me.txtSeatsAccross.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSeatsAccross.ClearIsBackSpace = False
        Me.txtSeatsAccross.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtSeatsAccross.Location = New System.Drawing.Point(158, 172)
        Me.txtSeatsAccross.LookFeel = CustomControl.InputBox.enumLookAndFeel.ControlPanel
        Me.txtSeatsAccross.Name = "txtSeatsAccross"
        Me.txtSeatsAccross.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtSeatsAccross.Size = New System.Drawing.Size(113, 25)
        Me.txtSeatsAccross.TabIndex = 20
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(22, 172)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 22)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Seats Across:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comShape
        '
        Me.comShape.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comShape.FormattingEnabled = True
        Me.comShape.Location = New System.Drawing.Point(158, 108)
        Me.comShape.Name = "comShape"
        Me.comShape.Size = New System.Drawing.Size(231, 22)
        Me.comShape.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(25, 108)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(127, 22)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Shape:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(158, 77)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.ControlPanel
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtDescription.Size = New System.Drawing.Size(406, 25)
        Me.txtDescription.TabIndex = 16
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(28, 77)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(124, 25)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Description:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTableNo
        '
        Me.txtTableNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTableNo.ClearIsBackSpace = False
        Me.txtTableNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTableNo.Location = New System.Drawing.Point(158, 46)
        Me.txtTableNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.ControlPanel
        Me.txtTableNo.Name = "txtTableNo"
        Me.txtTableNo.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtTableNo.Size = New System.Drawing.Size(113, 22)
        Me.txtTableNo.TabIndex = 25
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(22, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 22)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Table No:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReservationTableNo
        '
        Me.txtReservationTableNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReservationTableNo.ClearIsBackSpace = False
        Me.txtReservationTableNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtReservationTableNo.Location = New System.Drawing.Point(158, 140)
        Me.txtReservationTableNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.ControlPanel
        Me.txtReservationTableNo.MaxLength = 20
        Me.txtReservationTableNo.Name = "txtReservationTableNo"
        Me.txtReservationTableNo.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtReservationTableNo.Size = New System.Drawing.Size(231, 25)
        Me.txtReservationTableNo.TabIndex = 27
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 140)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(140, 25)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "Reservation TableNo:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDeliveryCode
        '
        Me.txtDeliveryCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDeliveryCode.ClearIsBackSpace = False
        Me.txtDeliveryCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDeliveryCode.Location = New System.Drawing.Point(158, 203)
        Me.txtDeliveryCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.ControlPanel
        Me.txtDeliveryCode.MaxLength = 20
        Me.txtDeliveryCode.Name = "txtDeliveryCode"
        Me.txtDeliveryCode.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtDeliveryCode.Size = New System.Drawing.Size(319, 25)
        Me.txtDeliveryCode.TabIndex = 29
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(12, 203)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(140, 25)
        Me.Label7.TabIndex = 28
        Me.Label7.Text = "Delivery Code:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDeliveryLocation
        '
        Me.txtDeliveryLocation.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDeliveryLocation.ClearIsBackSpace = False
        Me.txtDeliveryLocation.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDeliveryLocation.Location = New System.Drawing.Point(158, 234)
        Me.txtDeliveryLocation.LookFeel = CustomControl.InputBox.enumLookAndFeel.ControlPanel
        Me.txtDeliveryLocation.MaxLength = 20
        Me.txtDeliveryLocation.Name = "txtDeliveryLocation"
        Me.txtDeliveryLocation.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtDeliveryLocation.Size = New System.Drawing.Size(319, 25)
        Me.txtDeliveryLocation.TabIndex = 31
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(12, 234)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(140, 25)
        Me.Label8.TabIndex = 30
        Me.Label8.Text = "Delivery Location:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmTableProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(695, 338)
        Me.Controls.Add(Me.txtDeliveryLocation)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtDeliveryCode)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtReservationTableNo)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtTableNo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkAutoSizeTable)
        Me.Controls.Add(Me.txtSeatsDown)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtSeatsAccross)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comShape)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label5)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmTableProperties"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Edit Key"
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comShape, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtSeatsAccross, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtSeatsDown, 0)
        Me.Controls.SetChildIndex(Me.chkAutoSizeTable, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtTableNo, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtReservationTableNo, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDeliveryCode, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.txtDeliveryLocation, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As CustomControl.fsButton
    Friend WithEvents chkAutoSizeTable As System.Windows.Forms.CheckBox
    Friend WithEvents txtSeatsDown As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSeatsAccross As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comShape As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtTableNo As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtReservationTableNo As CustomControl.InputBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtDeliveryCode As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtDeliveryLocation As CustomControl.InputBox
    Friend WithEvents Label8 As System.Windows.Forms.Label

End Class
