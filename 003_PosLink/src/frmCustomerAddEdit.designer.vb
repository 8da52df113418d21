<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomerAddEdit
    Inherits frmPopupBase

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
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTitle = New CustomControl.InputBox()
        Me.txtForeName = New CustomControl.InputBox()
        Me.lblForeName = New System.Windows.Forms.Label()
        Me.txtSurName = New CustomControl.InputBox()
        Me.lblSurname = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCompany = New CustomControl.InputBox()
        Me.txtAddress1 = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtAddress2 = New CustomControl.InputBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtAddress3 = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtAddress4 = New CustomControl.InputBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtPostCode = New CustomControl.InputBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtTelephone = New CustomControl.InputBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtFax = New CustomControl.InputBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtEmail = New CustomControl.InputBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtMobile = New CustomControl.InputBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.btnLookup = New System.Windows.Forms.Button()
        Me.txtBuildingname = New CustomControl.InputBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtDOB = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.Colorful
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.Location = New System.Drawing.Point(12, 303)
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = CType(0, Long)
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(776, 245)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(17, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 21)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Title:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(17, 73)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtTitle.Size = New System.Drawing.Size(101, 21)
        Me.txtTitle.TabIndex = 1
        '
        'txtForeName
        '
        Me.txtForeName.Location = New System.Drawing.Point(126, 73)
        Me.txtForeName.MaxLength = 30
        Me.txtForeName.Name = "txtForeName"
        Me.txtForeName.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtForeName.Size = New System.Drawing.Size(224, 21)
        Me.txtForeName.TabIndex = 2
        '
        'lblForeName
        '
        Me.lblForeName.BackColor = System.Drawing.Color.Transparent
        Me.lblForeName.Location = New System.Drawing.Point(126, 49)
        Me.lblForeName.Name = "lblForeName"
        Me.lblForeName.Size = New System.Drawing.Size(159, 21)
        Me.lblForeName.TabIndex = 8
        Me.lblForeName.Text = "Forename:"
        Me.lblForeName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSurName
        '
        Me.txtSurName.Location = New System.Drawing.Point(362, 73)
        Me.txtSurName.MaxLength = 30
        Me.txtSurName.Name = "txtSurName"
        Me.txtSurName.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtSurName.Size = New System.Drawing.Size(224, 21)
        Me.txtSurName.TabIndex = 3
        '
        'lblSurname
        '
        Me.lblSurname.BackColor = System.Drawing.Color.Transparent
        Me.lblSurname.Location = New System.Drawing.Point(362, 49)
        Me.lblSurname.Name = "lblSurname"
        Me.lblSurname.Size = New System.Drawing.Size(159, 21)
        Me.lblSurname.TabIndex = 10
        Me.lblSurname.Text = "Surname:"
        Me.lblSurname.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(17, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 21)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Company:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(126, 100)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtCompany.Size = New System.Drawing.Size(224, 21)
        Me.txtCompany.TabIndex = 4
        '
        'txtAddress1
        '
        Me.txtAddress1.Location = New System.Drawing.Point(126, 155)
        Me.txtAddress1.Name = "txtAddress1"
        Me.txtAddress1.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtAddress1.Size = New System.Drawing.Size(224, 21)
        Me.txtAddress1.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(14, 155)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 21)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Street:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddress2
        '
        Me.txtAddress2.Location = New System.Drawing.Point(126, 182)
        Me.txtAddress2.Name = "txtAddress2"
        Me.txtAddress2.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtAddress2.Size = New System.Drawing.Size(224, 21)
        Me.txtAddress2.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(17, 182)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 21)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "District:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddress3
        '
        Me.txtAddress3.Location = New System.Drawing.Point(126, 209)
        Me.txtAddress3.Name = "txtAddress3"
        Me.txtAddress3.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtAddress3.Size = New System.Drawing.Size(224, 21)
        Me.txtAddress3.TabIndex = 8
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(17, 209)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(104, 21)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Town:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddress4
        '
        Me.txtAddress4.Location = New System.Drawing.Point(126, 236)
        Me.txtAddress4.Name = "txtAddress4"
        Me.txtAddress4.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtAddress4.Size = New System.Drawing.Size(224, 21)
        Me.txtAddress4.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(17, 236)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(104, 21)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "County:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPostCode
        '
        Me.txtPostCode.Location = New System.Drawing.Point(126, 263)
        Me.txtPostCode.Name = "txtPostCode"
        Me.txtPostCode.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtPostCode.Size = New System.Drawing.Size(127, 21)
        Me.txtPostCode.TabIndex = 10
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(17, 263)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(104, 21)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "PostCode:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTelephone
        '
        Me.txtTelephone.Location = New System.Drawing.Point(471, 182)
        Me.txtTelephone.Name = "txtTelephone"
        Me.txtTelephone.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtTelephone.Size = New System.Drawing.Size(224, 21)
        Me.txtTelephone.TabIndex = 13
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(362, 182)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 21)
        Me.Label10.TabIndex = 24
        Me.Label10.Text = "Telephone:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFax
        '
        Me.txtFax.Location = New System.Drawing.Point(472, 236)
        Me.txtFax.Name = "txtFax"
        Me.txtFax.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtFax.Size = New System.Drawing.Size(224, 21)
        Me.txtFax.TabIndex = 15
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(362, 236)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(104, 21)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "Fax:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(472, 263)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtEmail.Size = New System.Drawing.Size(224, 21)
        Me.txtEmail.TabIndex = 16
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(362, 263)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(104, 21)
        Me.Label12.TabIndex = 30
        Me.Label12.Text = "e-Mail:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMobile
        '
        Me.txtMobile.Location = New System.Drawing.Point(471, 209)
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtMobile.Size = New System.Drawing.Size(224, 21)
        Me.txtMobile.TabIndex = 14
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(362, 209)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(104, 21)
        Me.Label13.TabIndex = 28
        Me.Label13.Text = "Mobile:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(362, 155)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(104, 21)
        Me.Label14.TabIndex = 32
        Me.Label14.Text = "DOB:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnLookup
        '
        Me.btnLookup.Location = New System.Drawing.Point(262, 263)
        Me.btnLookup.Name = "btnLookup"
        Me.btnLookup.Size = New System.Drawing.Size(91, 35)
        Me.btnLookup.TabIndex = 11
        Me.btnLookup.Text = "Lookup"
        Me.btnLookup.UseVisualStyleBackColor = True
        '
        'txtBuildingname
        '
        Me.txtBuildingname.Location = New System.Drawing.Point(126, 127)
        Me.txtBuildingname.Name = "txtBuildingname"
        Me.txtBuildingname.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtBuildingname.Size = New System.Drawing.Size(224, 21)
        Me.txtBuildingname.TabIndex = 5
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(14, 127)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(104, 21)
        Me.Label15.TabIndex = 35
        Me.Label15.Text = "Building Name:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDOB
        '
        Me.txtDOB.ISReadonly = True
        Me.txtDOB.Location = New System.Drawing.Point(471, 155)
        Me.txtDOB.Name = "txtDOB"
        Me.txtDOB.PopupType = CustomControl.InputBox.MaskOptions.DateEntry
        Me.txtDOB.Size = New System.Drawing.Size(148, 21)
        Me.txtDOB.TabIndex = 12
        '
        'frmCustomerAddEdit
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.txtDOB)
        Me.Controls.Add(Me.txtBuildingname)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.btnLookup)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtMobile)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.txtFax)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtTelephone)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtPostCode)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtAddress4)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtAddress3)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtAddress2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtAddress1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtCompany)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtSurName)
        Me.Controls.Add(Me.lblSurname)
        Me.Controls.Add(Me.txtForeName)
        Me.Controls.Add(Me.lblForeName)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmCustomerAddEdit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Customer Details"
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtTitle, 0)
        Me.Controls.SetChildIndex(Me.lblForeName, 0)
        Me.Controls.SetChildIndex(Me.txtForeName, 0)
        Me.Controls.SetChildIndex(Me.lblSurname, 0)
        Me.Controls.SetChildIndex(Me.txtSurName, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtCompany, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtAddress1, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtAddress2, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtAddress3, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.txtAddress4, 0)
        Me.Controls.SetChildIndex(Me.Label9, 0)
        Me.Controls.SetChildIndex(Me.txtPostCode, 0)
        Me.Controls.SetChildIndex(Me.Label10, 0)
        Me.Controls.SetChildIndex(Me.txtTelephone, 0)
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.txtFax, 0)
        Me.Controls.SetChildIndex(Me.Label13, 0)
        Me.Controls.SetChildIndex(Me.txtMobile, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.txtEmail, 0)
        Me.Controls.SetChildIndex(Me.Label14, 0)
        Me.Controls.SetChildIndex(Me.btnLookup, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtBuildingname, 0)
        Me.Controls.SetChildIndex(Me.txtDOB, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTitle As CustomControl.InputBox
    Friend WithEvents txtForeName As CustomControl.InputBox
    Friend WithEvents lblForeName As System.Windows.Forms.Label
    Friend WithEvents txtSurName As CustomControl.InputBox
    Friend WithEvents lblSurname As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCompany As CustomControl.InputBox
    Friend WithEvents txtAddress1 As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtAddress2 As CustomControl.InputBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtAddress3 As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtAddress4 As CustomControl.InputBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtPostCode As CustomControl.InputBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtTelephone As CustomControl.InputBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtFax As CustomControl.InputBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As CustomControl.InputBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtMobile As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnLookup As System.Windows.Forms.Button
    Friend WithEvents txtBuildingname As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtDOB As CustomControl.InputBox
End Class
