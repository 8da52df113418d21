<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditPluFromMainKeyboard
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
        Me.chkDisabled = New System.Windows.Forms.CheckBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtCondPrice18 = New CustomControl.InputBox()
        Me.txtCondPrice17 = New CustomControl.InputBox()
        Me.txtCondPrice16 = New CustomControl.InputBox()
        Me.txtCondPrice15 = New CustomControl.InputBox()
        Me.txtCondPrice14 = New CustomControl.InputBox()
        Me.txtCondPrice13 = New CustomControl.InputBox()
        Me.txtCondPrice12 = New CustomControl.InputBox()
        Me.txtCondPrice11 = New CustomControl.InputBox()
        Me.txtCondPrice10 = New CustomControl.InputBox()
        Me.txtModPrice18 = New CustomControl.InputBox()
        Me.txtModPrice17 = New CustomControl.InputBox()
        Me.txtModPrice16 = New CustomControl.InputBox()
        Me.txtModPrice15 = New CustomControl.InputBox()
        Me.txtModPrice14 = New CustomControl.InputBox()
        Me.txtModPrice13 = New CustomControl.InputBox()
        Me.txtModPrice12 = New CustomControl.InputBox()
        Me.txtModPrice11 = New CustomControl.InputBox()
        Me.txtModPrice10 = New CustomControl.InputBox()
        Me.lblModDesc18 = New System.Windows.Forms.Label()
        Me.lblModDesc17 = New System.Windows.Forms.Label()
        Me.lblModDesc16 = New System.Windows.Forms.Label()
        Me.lblModDesc15 = New System.Windows.Forms.Label()
        Me.lblModDesc14 = New System.Windows.Forms.Label()
        Me.lblModDesc13 = New System.Windows.Forms.Label()
        Me.lblModDesc12 = New System.Windows.Forms.Label()
        Me.lblModDesc11 = New System.Windows.Forms.Label()
        Me.lblModDesc10 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.txtCondPrice09 = New CustomControl.InputBox()
        Me.txtCondPrice08 = New CustomControl.InputBox()
        Me.txtCondPrice07 = New CustomControl.InputBox()
        Me.txtCondPrice06 = New CustomControl.InputBox()
        Me.txtCondPrice05 = New CustomControl.InputBox()
        Me.txtCondPrice04 = New CustomControl.InputBox()
        Me.txtCondPrice03 = New CustomControl.InputBox()
        Me.txtCondPrice02 = New CustomControl.InputBox()
        Me.txtCondPrice01 = New CustomControl.InputBox()
        Me.txtModPrice9 = New CustomControl.InputBox()
        Me.txtModPrice8 = New CustomControl.InputBox()
        Me.txtModPrice7 = New CustomControl.InputBox()
        Me.txtModPrice6 = New CustomControl.InputBox()
        Me.txtModPrice5 = New CustomControl.InputBox()
        Me.txtModPrice4 = New CustomControl.InputBox()
        Me.txtModPrice3 = New CustomControl.InputBox()
        Me.txtModPrice2 = New CustomControl.InputBox()
        Me.txtModPrice1 = New CustomControl.InputBox()
        Me.lblModDesc9 = New System.Windows.Forms.Label()
        Me.lblModDesc8 = New System.Windows.Forms.Label()
        Me.lblModDesc7 = New System.Windows.Forms.Label()
        Me.lblModDesc6 = New System.Windows.Forms.Label()
        Me.lblModDesc5 = New System.Windows.Forms.Label()
        Me.lblModDesc4 = New System.Windows.Forms.Label()
        Me.lblModDesc3 = New System.Windows.Forms.Label()
        Me.lblModDesc2 = New System.Windows.Forms.Label()
        Me.lblModDesc1 = New System.Windows.Forms.Label()
        Me.comPriceLevel = New CustomControl.ComboBoxEx()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPageCondLists = New System.Windows.Forms.TabPage()
        Me.comTriggerList10 = New CustomControl.ComboBoxEx()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.comTriggerList09 = New CustomControl.ComboBoxEx()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.comTriggerList08 = New CustomControl.ComboBoxEx()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.comTriggerList07 = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.comTriggerList06 = New CustomControl.ComboBoxEx()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.comTriggerList05 = New CustomControl.ComboBoxEx()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.comTriggerList04 = New CustomControl.ComboBoxEx()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comTriggerList03 = New CustomControl.ComboBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.comTriggerList02 = New CustomControl.ComboBoxEx()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.comTriggerList01 = New CustomControl.ComboBoxEx()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.chkDisableWhenZero = New System.Windows.Forms.CheckBox()
        Me.chkCountDownEnabled = New System.Windows.Forms.CheckBox()
        Me.txtPluCountDownLevel = New CustomControl.InputBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.comSalesGroup = New CustomControl.ComboBoxEx()
        Me.lblSalesGroup = New System.Windows.Forms.Label()
        Me.txtKPDescription = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtKeyboardText = New CustomControl.InputBox()
        Me.lblKeyboardText = New System.Windows.Forms.Label()
        Me.txtSecondaryDescription = New CustomControl.InputBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtReceiptDescription = New CustomControl.InputBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPageCondLists.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(15, 27)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(206, 23)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Plu No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(229, 27)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(250, 24)
        Me.txtOffset.TabIndex = 76
        '
        'chkDisabled
        '
        Me.chkDisabled.AutoSize = True
        Me.chkDisabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDisabled.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisabled.Location = New System.Drawing.Point(122, 166)
        Me.chkDisabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkDisabled.Name = "chkDisabled"
        Me.chkDisabled.Size = New System.Drawing.Size(120, 22)
        Me.chkDisabled.TabIndex = 84
        Me.chkDisabled.Text = "PLU Disabled"
        Me.chkDisabled.UseVisualStyleBackColor = True
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(229, 58)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(522, 26)
        Me.txtDescription.TabIndex = 83
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(15, 58)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(206, 26)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Description:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPageCondLists)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Location = New System.Drawing.Point(7, 249)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(786, 399)
        Me.TabControl1.TabIndex = 79
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label26)
        Me.TabPage1.Controls.Add(Me.Label28)
        Me.TabPage1.Controls.Add(Me.txtCondPrice18)
        Me.TabPage1.Controls.Add(Me.txtCondPrice17)
        Me.TabPage1.Controls.Add(Me.txtCondPrice16)
        Me.TabPage1.Controls.Add(Me.txtCondPrice15)
        Me.TabPage1.Controls.Add(Me.txtCondPrice14)
        Me.TabPage1.Controls.Add(Me.txtCondPrice13)
        Me.TabPage1.Controls.Add(Me.txtCondPrice12)
        Me.TabPage1.Controls.Add(Me.txtCondPrice11)
        Me.TabPage1.Controls.Add(Me.txtCondPrice10)
        Me.TabPage1.Controls.Add(Me.txtModPrice18)
        Me.TabPage1.Controls.Add(Me.txtModPrice17)
        Me.TabPage1.Controls.Add(Me.txtModPrice16)
        Me.TabPage1.Controls.Add(Me.txtModPrice15)
        Me.TabPage1.Controls.Add(Me.txtModPrice14)
        Me.TabPage1.Controls.Add(Me.txtModPrice13)
        Me.TabPage1.Controls.Add(Me.txtModPrice12)
        Me.TabPage1.Controls.Add(Me.txtModPrice11)
        Me.TabPage1.Controls.Add(Me.txtModPrice10)
        Me.TabPage1.Controls.Add(Me.lblModDesc18)
        Me.TabPage1.Controls.Add(Me.lblModDesc17)
        Me.TabPage1.Controls.Add(Me.lblModDesc16)
        Me.TabPage1.Controls.Add(Me.lblModDesc15)
        Me.TabPage1.Controls.Add(Me.lblModDesc14)
        Me.TabPage1.Controls.Add(Me.lblModDesc13)
        Me.TabPage1.Controls.Add(Me.lblModDesc12)
        Me.TabPage1.Controls.Add(Me.lblModDesc11)
        Me.TabPage1.Controls.Add(Me.lblModDesc10)
        Me.TabPage1.Controls.Add(Me.Label27)
        Me.TabPage1.Controls.Add(Me.Label51)
        Me.TabPage1.Controls.Add(Me.txtCondPrice09)
        Me.TabPage1.Controls.Add(Me.txtCondPrice08)
        Me.TabPage1.Controls.Add(Me.txtCondPrice07)
        Me.TabPage1.Controls.Add(Me.txtCondPrice06)
        Me.TabPage1.Controls.Add(Me.txtCondPrice05)
        Me.TabPage1.Controls.Add(Me.txtCondPrice04)
        Me.TabPage1.Controls.Add(Me.txtCondPrice03)
        Me.TabPage1.Controls.Add(Me.txtCondPrice02)
        Me.TabPage1.Controls.Add(Me.txtCondPrice01)
        Me.TabPage1.Controls.Add(Me.txtModPrice9)
        Me.TabPage1.Controls.Add(Me.txtModPrice8)
        Me.TabPage1.Controls.Add(Me.txtModPrice7)
        Me.TabPage1.Controls.Add(Me.txtModPrice6)
        Me.TabPage1.Controls.Add(Me.txtModPrice5)
        Me.TabPage1.Controls.Add(Me.txtModPrice4)
        Me.TabPage1.Controls.Add(Me.txtModPrice3)
        Me.TabPage1.Controls.Add(Me.txtModPrice2)
        Me.TabPage1.Controls.Add(Me.txtModPrice1)
        Me.TabPage1.Controls.Add(Me.lblModDesc9)
        Me.TabPage1.Controls.Add(Me.lblModDesc8)
        Me.TabPage1.Controls.Add(Me.lblModDesc7)
        Me.TabPage1.Controls.Add(Me.lblModDesc6)
        Me.TabPage1.Controls.Add(Me.lblModDesc5)
        Me.TabPage1.Controls.Add(Me.lblModDesc4)
        Me.TabPage1.Controls.Add(Me.lblModDesc3)
        Me.TabPage1.Controls.Add(Me.lblModDesc2)
        Me.TabPage1.Controls.Add(Me.lblModDesc1)
        Me.TabPage1.Controls.Add(Me.comPriceLevel)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(778, 368)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Prices"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(510, 48)
        Me.Label26.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(120, 24)
        Me.Label26.TabIndex = 149
        Me.Label26.Text = "Sales Price:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label28
        '
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(639, 48)
        Me.Label28.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(124, 24)
        Me.Label28.TabIndex = 148
        Me.Label28.Text = "Condiment"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCondPrice18
        '
        Me.txtCondPrice18.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice18.DecimalPlaces = 2
        Me.txtCondPrice18.Location = New System.Drawing.Point(641, 330)
        Me.txtCondPrice18.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice18.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice18.Name = "txtCondPrice18"
        Me.txtCondPrice18.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice18.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice18.TabIndex = 147
        '
        'txtCondPrice17
        '
        Me.txtCondPrice17.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice17.DecimalPlaces = 2
        Me.txtCondPrice17.Location = New System.Drawing.Point(641, 299)
        Me.txtCondPrice17.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice17.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice17.Name = "txtCondPrice17"
        Me.txtCondPrice17.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice17.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice17.TabIndex = 146
        '
        'txtCondPrice16
        '
        Me.txtCondPrice16.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice16.DecimalPlaces = 2
        Me.txtCondPrice16.Location = New System.Drawing.Point(641, 268)
        Me.txtCondPrice16.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice16.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice16.Name = "txtCondPrice16"
        Me.txtCondPrice16.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice16.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice16.TabIndex = 145
        '
        'txtCondPrice15
        '
        Me.txtCondPrice15.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice15.DecimalPlaces = 2
        Me.txtCondPrice15.Location = New System.Drawing.Point(641, 237)
        Me.txtCondPrice15.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice15.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice15.Name = "txtCondPrice15"
        Me.txtCondPrice15.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice15.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice15.TabIndex = 144
        '
        'txtCondPrice14
        '
        Me.txtCondPrice14.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice14.DecimalPlaces = 2
        Me.txtCondPrice14.Location = New System.Drawing.Point(641, 205)
        Me.txtCondPrice14.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice14.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice14.Name = "txtCondPrice14"
        Me.txtCondPrice14.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice14.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice14.TabIndex = 143
        '
        'txtCondPrice13
        '
        Me.txtCondPrice13.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice13.DecimalPlaces = 2
        Me.txtCondPrice13.Location = New System.Drawing.Point(641, 174)
        Me.txtCondPrice13.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice13.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice13.Name = "txtCondPrice13"
        Me.txtCondPrice13.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice13.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice13.TabIndex = 142
        '
        'txtCondPrice12
        '
        Me.txtCondPrice12.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice12.DecimalPlaces = 2
        Me.txtCondPrice12.Location = New System.Drawing.Point(641, 143)
        Me.txtCondPrice12.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice12.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice12.Name = "txtCondPrice12"
        Me.txtCondPrice12.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice12.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice12.TabIndex = 141
        '
        'txtCondPrice11
        '
        Me.txtCondPrice11.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice11.DecimalPlaces = 2
        Me.txtCondPrice11.Location = New System.Drawing.Point(641, 112)
        Me.txtCondPrice11.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice11.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice11.Name = "txtCondPrice11"
        Me.txtCondPrice11.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice11.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice11.TabIndex = 140
        '
        'txtCondPrice10
        '
        Me.txtCondPrice10.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice10.DecimalPlaces = 2
        Me.txtCondPrice10.Location = New System.Drawing.Point(641, 81)
        Me.txtCondPrice10.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice10.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice10.Name = "txtCondPrice10"
        Me.txtCondPrice10.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice10.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice10.TabIndex = 139
        '
        'txtModPrice18
        '
        Me.txtModPrice18.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice18.DecimalPlaces = 2
        Me.txtModPrice18.Location = New System.Drawing.Point(510, 330)
        Me.txtModPrice18.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice18.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice18.Name = "txtModPrice18"
        Me.txtModPrice18.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice18.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice18.TabIndex = 138
        '
        'txtModPrice17
        '
        Me.txtModPrice17.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice17.DecimalPlaces = 2
        Me.txtModPrice17.Location = New System.Drawing.Point(510, 299)
        Me.txtModPrice17.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice17.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice17.Name = "txtModPrice17"
        Me.txtModPrice17.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice17.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice17.TabIndex = 137
        '
        'txtModPrice16
        '
        Me.txtModPrice16.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice16.DecimalPlaces = 2
        Me.txtModPrice16.Location = New System.Drawing.Point(510, 268)
        Me.txtModPrice16.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice16.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice16.Name = "txtModPrice16"
        Me.txtModPrice16.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice16.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice16.TabIndex = 136
        '
        'txtModPrice15
        '
        Me.txtModPrice15.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice15.DecimalPlaces = 2
        Me.txtModPrice15.Location = New System.Drawing.Point(510, 237)
        Me.txtModPrice15.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice15.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice15.Name = "txtModPrice15"
        Me.txtModPrice15.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice15.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice15.TabIndex = 135
        '
        'txtModPrice14
        '
        Me.txtModPrice14.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice14.DecimalPlaces = 2
        Me.txtModPrice14.Location = New System.Drawing.Point(510, 205)
        Me.txtModPrice14.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice14.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice14.Name = "txtModPrice14"
        Me.txtModPrice14.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice14.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice14.TabIndex = 134
        '
        'txtModPrice13
        '
        Me.txtModPrice13.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice13.DecimalPlaces = 2
        Me.txtModPrice13.Location = New System.Drawing.Point(510, 174)
        Me.txtModPrice13.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice13.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice13.Name = "txtModPrice13"
        Me.txtModPrice13.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice13.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice13.TabIndex = 133
        '
        'txtModPrice12
        '
        Me.txtModPrice12.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice12.DecimalPlaces = 2
        Me.txtModPrice12.Location = New System.Drawing.Point(510, 143)
        Me.txtModPrice12.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice12.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice12.Name = "txtModPrice12"
        Me.txtModPrice12.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice12.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice12.TabIndex = 132
        '
        'txtModPrice11
        '
        Me.txtModPrice11.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice11.DecimalPlaces = 2
        Me.txtModPrice11.Location = New System.Drawing.Point(510, 112)
        Me.txtModPrice11.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice11.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice11.Name = "txtModPrice11"
        Me.txtModPrice11.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice11.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice11.TabIndex = 131
        '
        'txtModPrice10
        '
        Me.txtModPrice10.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice10.DecimalPlaces = 2
        Me.txtModPrice10.Location = New System.Drawing.Point(510, 81)
        Me.txtModPrice10.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice10.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice10.Name = "txtModPrice10"
        Me.txtModPrice10.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice10.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice10.TabIndex = 130
        '
        'lblModDesc18
        '
        Me.lblModDesc18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc18.Location = New System.Drawing.Point(383, 330)
        Me.lblModDesc18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc18.Name = "lblModDesc18"
        Me.lblModDesc18.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc18.TabIndex = 129
        Me.lblModDesc18.Text = "Modifier 18:"
        Me.lblModDesc18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc17
        '
        Me.lblModDesc17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc17.Location = New System.Drawing.Point(383, 299)
        Me.lblModDesc17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc17.Name = "lblModDesc17"
        Me.lblModDesc17.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc17.TabIndex = 128
        Me.lblModDesc17.Text = "Modifier 17:"
        Me.lblModDesc17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc16
        '
        Me.lblModDesc16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc16.Location = New System.Drawing.Point(383, 268)
        Me.lblModDesc16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc16.Name = "lblModDesc16"
        Me.lblModDesc16.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc16.TabIndex = 127
        Me.lblModDesc16.Text = "Modifier 16:"
        Me.lblModDesc16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc15
        '
        Me.lblModDesc15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc15.Location = New System.Drawing.Point(383, 237)
        Me.lblModDesc15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc15.Name = "lblModDesc15"
        Me.lblModDesc15.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc15.TabIndex = 126
        Me.lblModDesc15.Text = "Modifier 15:"
        Me.lblModDesc15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc14
        '
        Me.lblModDesc14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc14.Location = New System.Drawing.Point(383, 205)
        Me.lblModDesc14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc14.Name = "lblModDesc14"
        Me.lblModDesc14.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc14.TabIndex = 125
        Me.lblModDesc14.Text = "Modifier 14:"
        Me.lblModDesc14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc13
        '
        Me.lblModDesc13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc13.Location = New System.Drawing.Point(383, 174)
        Me.lblModDesc13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc13.Name = "lblModDesc13"
        Me.lblModDesc13.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc13.TabIndex = 124
        Me.lblModDesc13.Text = "Modifier 13:"
        Me.lblModDesc13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc12
        '
        Me.lblModDesc12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc12.Location = New System.Drawing.Point(383, 143)
        Me.lblModDesc12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc12.Name = "lblModDesc12"
        Me.lblModDesc12.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc12.TabIndex = 123
        Me.lblModDesc12.Text = "Modifier 12:"
        Me.lblModDesc12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc11
        '
        Me.lblModDesc11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc11.Location = New System.Drawing.Point(383, 112)
        Me.lblModDesc11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc11.Name = "lblModDesc11"
        Me.lblModDesc11.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc11.TabIndex = 122
        Me.lblModDesc11.Text = "Modifier 11:"
        Me.lblModDesc11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc10
        '
        Me.lblModDesc10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc10.Location = New System.Drawing.Point(383, 81)
        Me.lblModDesc10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc10.Name = "lblModDesc10"
        Me.lblModDesc10.Size = New System.Drawing.Size(124, 24)
        Me.lblModDesc10.TabIndex = 121
        Me.lblModDesc10.Text = "Modifier 10:"
        Me.lblModDesc10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label27
        '
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(123, 48)
        Me.Label27.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(122, 24)
        Me.Label27.TabIndex = 120
        Me.Label27.Text = "Sales Price:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label51
        '
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(251, 48)
        Me.Label51.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(124, 24)
        Me.Label51.TabIndex = 119
        Me.Label51.Text = "Condiment"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCondPrice09
        '
        Me.txtCondPrice09.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice09.DecimalPlaces = 2
        Me.txtCondPrice09.Location = New System.Drawing.Point(253, 330)
        Me.txtCondPrice09.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice09.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice09.Name = "txtCondPrice09"
        Me.txtCondPrice09.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice09.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice09.TabIndex = 118
        '
        'txtCondPrice08
        '
        Me.txtCondPrice08.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice08.DecimalPlaces = 2
        Me.txtCondPrice08.Location = New System.Drawing.Point(253, 299)
        Me.txtCondPrice08.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice08.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice08.Name = "txtCondPrice08"
        Me.txtCondPrice08.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice08.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice08.TabIndex = 117
        '
        'txtCondPrice07
        '
        Me.txtCondPrice07.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice07.DecimalPlaces = 2
        Me.txtCondPrice07.Location = New System.Drawing.Point(253, 268)
        Me.txtCondPrice07.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice07.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice07.Name = "txtCondPrice07"
        Me.txtCondPrice07.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice07.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice07.TabIndex = 116
        '
        'txtCondPrice06
        '
        Me.txtCondPrice06.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice06.DecimalPlaces = 2
        Me.txtCondPrice06.Location = New System.Drawing.Point(253, 237)
        Me.txtCondPrice06.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice06.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice06.Name = "txtCondPrice06"
        Me.txtCondPrice06.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice06.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice06.TabIndex = 115
        '
        'txtCondPrice05
        '
        Me.txtCondPrice05.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice05.DecimalPlaces = 2
        Me.txtCondPrice05.Location = New System.Drawing.Point(253, 205)
        Me.txtCondPrice05.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice05.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice05.Name = "txtCondPrice05"
        Me.txtCondPrice05.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice05.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice05.TabIndex = 114
        '
        'txtCondPrice04
        '
        Me.txtCondPrice04.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice04.DecimalPlaces = 2
        Me.txtCondPrice04.Location = New System.Drawing.Point(253, 174)
        Me.txtCondPrice04.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice04.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice04.Name = "txtCondPrice04"
        Me.txtCondPrice04.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice04.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice04.TabIndex = 113
        '
        'txtCondPrice03
        '
        Me.txtCondPrice03.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice03.DecimalPlaces = 2
        Me.txtCondPrice03.Location = New System.Drawing.Point(253, 143)
        Me.txtCondPrice03.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice03.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice03.Name = "txtCondPrice03"
        Me.txtCondPrice03.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice03.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice03.TabIndex = 112
        '
        'txtCondPrice02
        '
        Me.txtCondPrice02.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice02.DecimalPlaces = 2
        Me.txtCondPrice02.Location = New System.Drawing.Point(253, 112)
        Me.txtCondPrice02.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice02.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice02.Name = "txtCondPrice02"
        Me.txtCondPrice02.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice02.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice02.TabIndex = 111
        '
        'txtCondPrice01
        '
        Me.txtCondPrice01.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice01.DecimalPlaces = 2
        Me.txtCondPrice01.Location = New System.Drawing.Point(253, 81)
        Me.txtCondPrice01.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCondPrice01.Margin = New System.Windows.Forms.Padding(4)
        Me.txtCondPrice01.Name = "txtCondPrice01"
        Me.txtCondPrice01.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCondPrice01.Size = New System.Drawing.Size(122, 24)
        Me.txtCondPrice01.TabIndex = 110
        '
        'txtModPrice9
        '
        Me.txtModPrice9.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice9.DecimalPlaces = 2
        Me.txtModPrice9.Location = New System.Drawing.Point(123, 330)
        Me.txtModPrice9.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice9.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice9.Name = "txtModPrice9"
        Me.txtModPrice9.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice9.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice9.TabIndex = 109
        '
        'txtModPrice8
        '
        Me.txtModPrice8.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice8.DecimalPlaces = 2
        Me.txtModPrice8.Location = New System.Drawing.Point(123, 299)
        Me.txtModPrice8.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice8.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice8.Name = "txtModPrice8"
        Me.txtModPrice8.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice8.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice8.TabIndex = 108
        '
        'txtModPrice7
        '
        Me.txtModPrice7.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice7.DecimalPlaces = 2
        Me.txtModPrice7.Location = New System.Drawing.Point(123, 268)
        Me.txtModPrice7.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice7.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice7.Name = "txtModPrice7"
        Me.txtModPrice7.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice7.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice7.TabIndex = 107
        '
        'txtModPrice6
        '
        Me.txtModPrice6.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice6.DecimalPlaces = 2
        Me.txtModPrice6.Location = New System.Drawing.Point(123, 237)
        Me.txtModPrice6.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice6.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice6.Name = "txtModPrice6"
        Me.txtModPrice6.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice6.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice6.TabIndex = 106
        '
        'txtModPrice5
        '
        Me.txtModPrice5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice5.DecimalPlaces = 2
        Me.txtModPrice5.Location = New System.Drawing.Point(123, 205)
        Me.txtModPrice5.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice5.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice5.Name = "txtModPrice5"
        Me.txtModPrice5.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice5.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice5.TabIndex = 105
        '
        'txtModPrice4
        '
        Me.txtModPrice4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice4.DecimalPlaces = 2
        Me.txtModPrice4.Location = New System.Drawing.Point(123, 174)
        Me.txtModPrice4.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice4.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice4.Name = "txtModPrice4"
        Me.txtModPrice4.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice4.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice4.TabIndex = 104
        '
        'txtModPrice3
        '
        Me.txtModPrice3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice3.DecimalPlaces = 2
        Me.txtModPrice3.Location = New System.Drawing.Point(123, 143)
        Me.txtModPrice3.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice3.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice3.Name = "txtModPrice3"
        Me.txtModPrice3.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice3.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice3.TabIndex = 103
        '
        'txtModPrice2
        '
        Me.txtModPrice2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice2.DecimalPlaces = 2
        Me.txtModPrice2.Location = New System.Drawing.Point(123, 112)
        Me.txtModPrice2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice2.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice2.Name = "txtModPrice2"
        Me.txtModPrice2.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice2.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice2.TabIndex = 102
        '
        'txtModPrice1
        '
        Me.txtModPrice1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice1.DecimalPlaces = 2
        Me.txtModPrice1.Location = New System.Drawing.Point(123, 81)
        Me.txtModPrice1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtModPrice1.Margin = New System.Windows.Forms.Padding(4)
        Me.txtModPrice1.Name = "txtModPrice1"
        Me.txtModPrice1.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtModPrice1.Size = New System.Drawing.Size(122, 24)
        Me.txtModPrice1.TabIndex = 101
        '
        'lblModDesc9
        '
        Me.lblModDesc9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc9.Location = New System.Drawing.Point(8, 330)
        Me.lblModDesc9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc9.Name = "lblModDesc9"
        Me.lblModDesc9.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc9.TabIndex = 100
        Me.lblModDesc9.Text = "Modifier 9:"
        Me.lblModDesc9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc8
        '
        Me.lblModDesc8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc8.Location = New System.Drawing.Point(8, 299)
        Me.lblModDesc8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc8.Name = "lblModDesc8"
        Me.lblModDesc8.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc8.TabIndex = 99
        Me.lblModDesc8.Text = "Modifier 8:"
        Me.lblModDesc8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc7
        '
        Me.lblModDesc7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc7.Location = New System.Drawing.Point(8, 268)
        Me.lblModDesc7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc7.Name = "lblModDesc7"
        Me.lblModDesc7.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc7.TabIndex = 98
        Me.lblModDesc7.Text = "Modifier 7:"
        Me.lblModDesc7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc6
        '
        Me.lblModDesc6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc6.Location = New System.Drawing.Point(8, 237)
        Me.lblModDesc6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc6.Name = "lblModDesc6"
        Me.lblModDesc6.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc6.TabIndex = 97
        Me.lblModDesc6.Text = "Modifier 6:"
        Me.lblModDesc6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc5
        '
        Me.lblModDesc5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc5.Location = New System.Drawing.Point(8, 205)
        Me.lblModDesc5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc5.Name = "lblModDesc5"
        Me.lblModDesc5.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc5.TabIndex = 96
        Me.lblModDesc5.Text = "Modifier 5:"
        Me.lblModDesc5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc4
        '
        Me.lblModDesc4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc4.Location = New System.Drawing.Point(8, 174)
        Me.lblModDesc4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc4.Name = "lblModDesc4"
        Me.lblModDesc4.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc4.TabIndex = 95
        Me.lblModDesc4.Text = "Modifier 4:"
        Me.lblModDesc4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc3
        '
        Me.lblModDesc3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc3.Location = New System.Drawing.Point(8, 143)
        Me.lblModDesc3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc3.Name = "lblModDesc3"
        Me.lblModDesc3.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc3.TabIndex = 94
        Me.lblModDesc3.Text = "Modifier 3:"
        Me.lblModDesc3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc2
        '
        Me.lblModDesc2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc2.Location = New System.Drawing.Point(8, 112)
        Me.lblModDesc2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc2.Name = "lblModDesc2"
        Me.lblModDesc2.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc2.TabIndex = 93
        Me.lblModDesc2.Text = "Modifier 2:"
        Me.lblModDesc2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblModDesc1
        '
        Me.lblModDesc1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModDesc1.Location = New System.Drawing.Point(8, 81)
        Me.lblModDesc1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModDesc1.Name = "lblModDesc1"
        Me.lblModDesc1.Size = New System.Drawing.Size(108, 24)
        Me.lblModDesc1.TabIndex = 92
        Me.lblModDesc1.Text = "Modifier 1:"
        Me.lblModDesc1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPriceLevel
        '
        Me.comPriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriceLevel.FormattingEnabled = True
        Me.comPriceLevel.Location = New System.Drawing.Point(170, 13)
        Me.comPriceLevel.Margin = New System.Windows.Forms.Padding(4)
        Me.comPriceLevel.Name = "comPriceLevel"
        Me.comPriceLevel.Size = New System.Drawing.Size(453, 25)
        Me.comPriceLevel.TabIndex = 24
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(10, 13)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(153, 24)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Price Level"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPageCondLists
        '
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList10)
        Me.TabPageCondLists.Controls.Add(Me.Label14)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList09)
        Me.TabPageCondLists.Controls.Add(Me.Label13)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList08)
        Me.TabPageCondLists.Controls.Add(Me.Label12)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList07)
        Me.TabPageCondLists.Controls.Add(Me.Label11)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList06)
        Me.TabPageCondLists.Controls.Add(Me.Label10)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList05)
        Me.TabPageCondLists.Controls.Add(Me.Label9)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList04)
        Me.TabPageCondLists.Controls.Add(Me.Label8)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList03)
        Me.TabPageCondLists.Controls.Add(Me.Label7)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList02)
        Me.TabPageCondLists.Controls.Add(Me.Label15)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList01)
        Me.TabPageCondLists.Controls.Add(Me.Label16)
        Me.TabPageCondLists.Location = New System.Drawing.Point(4, 27)
        Me.TabPageCondLists.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPageCondLists.Name = "TabPageCondLists"
        Me.TabPageCondLists.Size = New System.Drawing.Size(778, 368)
        Me.TabPageCondLists.TabIndex = 7
        Me.TabPageCondLists.Text = "Condiment Lists"
        Me.TabPageCondLists.UseVisualStyleBackColor = True
        '
        'comTriggerList10
        '
        Me.comTriggerList10.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList10.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList10.FormattingEnabled = True
        Me.comTriggerList10.Location = New System.Drawing.Point(156, 304)
        Me.comTriggerList10.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList10.Name = "comTriggerList10"
        Me.comTriggerList10.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList10.TabIndex = 44
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(30, 305)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(118, 24)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "List 10:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList09
        '
        Me.comTriggerList09.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList09.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList09.FormattingEnabled = True
        Me.comTriggerList09.Location = New System.Drawing.Point(156, 271)
        Me.comTriggerList09.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList09.Name = "comTriggerList09"
        Me.comTriggerList09.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList09.TabIndex = 42
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(30, 272)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(118, 24)
        Me.Label13.TabIndex = 41
        Me.Label13.Text = "List 9:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList08
        '
        Me.comTriggerList08.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList08.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList08.FormattingEnabled = True
        Me.comTriggerList08.Location = New System.Drawing.Point(156, 239)
        Me.comTriggerList08.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList08.Name = "comTriggerList08"
        Me.comTriggerList08.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList08.TabIndex = 40
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(30, 240)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(118, 24)
        Me.Label12.TabIndex = 39
        Me.Label12.Text = "List 8:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList07
        '
        Me.comTriggerList07.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList07.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList07.FormattingEnabled = True
        Me.comTriggerList07.Location = New System.Drawing.Point(156, 206)
        Me.comTriggerList07.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList07.Name = "comTriggerList07"
        Me.comTriggerList07.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList07.TabIndex = 38
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(30, 208)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(118, 24)
        Me.Label11.TabIndex = 37
        Me.Label11.Text = "List 7:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList06
        '
        Me.comTriggerList06.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList06.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList06.FormattingEnabled = True
        Me.comTriggerList06.Location = New System.Drawing.Point(156, 174)
        Me.comTriggerList06.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList06.Name = "comTriggerList06"
        Me.comTriggerList06.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList06.TabIndex = 36
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(30, 175)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(118, 24)
        Me.Label10.TabIndex = 35
        Me.Label10.Text = "List 6:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList05
        '
        Me.comTriggerList05.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList05.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList05.FormattingEnabled = True
        Me.comTriggerList05.Location = New System.Drawing.Point(156, 142)
        Me.comTriggerList05.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList05.Name = "comTriggerList05"
        Me.comTriggerList05.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList05.TabIndex = 34
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(30, 143)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(118, 24)
        Me.Label9.TabIndex = 33
        Me.Label9.Text = "List 5:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList04
        '
        Me.comTriggerList04.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList04.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList04.FormattingEnabled = True
        Me.comTriggerList04.Location = New System.Drawing.Point(156, 109)
        Me.comTriggerList04.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList04.Name = "comTriggerList04"
        Me.comTriggerList04.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList04.TabIndex = 32
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(30, 110)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(118, 24)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "List 4:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList03
        '
        Me.comTriggerList03.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList03.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList03.FormattingEnabled = True
        Me.comTriggerList03.Location = New System.Drawing.Point(156, 77)
        Me.comTriggerList03.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList03.Name = "comTriggerList03"
        Me.comTriggerList03.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList03.TabIndex = 30
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(30, 78)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(118, 24)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "List 3:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList02
        '
        Me.comTriggerList02.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList02.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList02.FormattingEnabled = True
        Me.comTriggerList02.Location = New System.Drawing.Point(156, 44)
        Me.comTriggerList02.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList02.Name = "comTriggerList02"
        Me.comTriggerList02.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList02.TabIndex = 28
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(30, 46)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(118, 24)
        Me.Label15.TabIndex = 27
        Me.Label15.Text = "List 2:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTriggerList01
        '
        Me.comTriggerList01.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList01.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList01.FormattingEnabled = True
        Me.comTriggerList01.Location = New System.Drawing.Point(156, 12)
        Me.comTriggerList01.Margin = New System.Windows.Forms.Padding(4)
        Me.comTriggerList01.Name = "comTriggerList01"
        Me.comTriggerList01.Size = New System.Drawing.Size(446, 25)
        Me.comTriggerList01.TabIndex = 26
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(30, 13)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(118, 24)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "List 1:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.chkDisabled)
        Me.TabPage8.Controls.Add(Me.chkDisableWhenZero)
        Me.TabPage8.Controls.Add(Me.chkCountDownEnabled)
        Me.TabPage8.Controls.Add(Me.txtPluCountDownLevel)
        Me.TabPage8.Controls.Add(Me.Label36)
        Me.TabPage8.Location = New System.Drawing.Point(4, 27)
        Me.TabPage8.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(778, 368)
        Me.TabPage8.TabIndex = 13
        Me.TabPage8.Text = "Plu Stock"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'chkDisableWhenZero
        '
        Me.chkDisableWhenZero.AutoSize = True
        Me.chkDisableWhenZero.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDisableWhenZero.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisableWhenZero.Location = New System.Drawing.Point(85, 125)
        Me.chkDisableWhenZero.Margin = New System.Windows.Forms.Padding(4)
        Me.chkDisableWhenZero.Name = "chkDisableWhenZero"
        Me.chkDisableWhenZero.Size = New System.Drawing.Size(157, 22)
        Me.chkDisableWhenZero.TabIndex = 32
        Me.chkDisableWhenZero.Text = "Disable When Zero"
        Me.chkDisableWhenZero.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDisableWhenZero.UseVisualStyleBackColor = True
        '
        'chkCountDownEnabled
        '
        Me.chkCountDownEnabled.AutoSize = True
        Me.chkCountDownEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkCountDownEnabled.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCountDownEnabled.Location = New System.Drawing.Point(71, 36)
        Me.chkCountDownEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkCountDownEnabled.Name = "chkCountDownEnabled"
        Me.chkCountDownEnabled.Size = New System.Drawing.Size(170, 22)
        Me.chkCountDownEnabled.TabIndex = 31
        Me.chkCountDownEnabled.Text = "Count Down Enabled"
        Me.chkCountDownEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkCountDownEnabled.UseVisualStyleBackColor = True
        '
        'txtPluCountDownLevel
        '
        Me.txtPluCountDownLevel.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPluCountDownLevel.Location = New System.Drawing.Point(238, 77)
        Me.txtPluCountDownLevel.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtPluCountDownLevel.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPluCountDownLevel.Name = "txtPluCountDownLevel"
        Me.txtPluCountDownLevel.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPluCountDownLevel.Size = New System.Drawing.Size(152, 28)
        Me.txtPluCountDownLevel.TabIndex = 30
        '
        'Label36
        '
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(18, 77)
        Me.Label36.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(212, 28)
        Me.Label36.TabIndex = 29
        Me.Label36.Text = "Plu Count Down Level:"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSalesGroup
        '
        Me.comSalesGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSalesGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSalesGroup.FormattingEnabled = True
        Me.comSalesGroup.Location = New System.Drawing.Point(229, 182)
        Me.comSalesGroup.Margin = New System.Windows.Forms.Padding(4)
        Me.comSalesGroup.Name = "comSalesGroup"
        Me.comSalesGroup.Size = New System.Drawing.Size(292, 25)
        Me.comSalesGroup.TabIndex = 85
        '
        'lblSalesGroup
        '
        Me.lblSalesGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSalesGroup.Location = New System.Drawing.Point(15, 182)
        Me.lblSalesGroup.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSalesGroup.Name = "lblSalesGroup"
        Me.lblSalesGroup.Size = New System.Drawing.Size(206, 26)
        Me.lblSalesGroup.TabIndex = 84
        Me.lblSalesGroup.Text = "Sales Group:"
        Me.lblSalesGroup.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtKPDescription
        '
        Me.txtKPDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtKPDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtKPDescription.Location = New System.Drawing.Point(229, 90)
        Me.txtKPDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtKPDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtKPDescription.Name = "txtKPDescription"
        Me.txtKPDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtKPDescription.Size = New System.Drawing.Size(522, 26)
        Me.txtKPDescription.TabIndex = 87
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 90)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(206, 26)
        Me.Label1.TabIndex = 86
        Me.Label1.Text = "KP Description:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtKeyboardText
        '
        Me.txtKeyboardText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtKeyboardText.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtKeyboardText.Location = New System.Drawing.Point(229, 213)
        Me.txtKeyboardText.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtKeyboardText.Margin = New System.Windows.Forms.Padding(4)
        Me.txtKeyboardText.Name = "txtKeyboardText"
        Me.txtKeyboardText.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtKeyboardText.Size = New System.Drawing.Size(522, 26)
        Me.txtKeyboardText.TabIndex = 89
        '
        'lblKeyboardText
        '
        Me.lblKeyboardText.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKeyboardText.Location = New System.Drawing.Point(15, 213)
        Me.lblKeyboardText.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblKeyboardText.Name = "lblKeyboardText"
        Me.lblKeyboardText.Size = New System.Drawing.Size(206, 26)
        Me.lblKeyboardText.TabIndex = 88
        Me.lblKeyboardText.Text = "Keyboard Text:"
        Me.lblKeyboardText.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSecondaryDescription
        '
        Me.txtSecondaryDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSecondaryDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSecondaryDescription.Location = New System.Drawing.Point(229, 151)
        Me.txtSecondaryDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtSecondaryDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSecondaryDescription.MaxLength = 80
        Me.txtSecondaryDescription.Name = "txtSecondaryDescription"
        Me.txtSecondaryDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtSecondaryDescription.Size = New System.Drawing.Size(291, 26)
        Me.txtSecondaryDescription.TabIndex = 100
        '
        'Label29
        '
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(15, 151)
        Me.Label29.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(206, 26)
        Me.Label29.TabIndex = 99
        Me.Label29.Text = "Secondary Description:"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptDescription
        '
        Me.txtReceiptDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReceiptDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptDescription.Location = New System.Drawing.Point(229, 121)
        Me.txtReceiptDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtReceiptDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtReceiptDescription.Name = "txtReceiptDescription"
        Me.txtReceiptDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptDescription.Size = New System.Drawing.Size(291, 26)
        Me.txtReceiptDescription.TabIndex = 98
        '
        'Label47
        '
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(15, 121)
        Me.Label47.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(206, 26)
        Me.Label47.TabIndex = 97
        Me.Label47.Text = "Receipt Description:"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmEditPluFromMainKeyboard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.txtSecondaryDescription)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.txtReceiptDescription)
        Me.Controls.Add(Me.Label47)
        Me.Controls.Add(Me.txtKeyboardText)
        Me.Controls.Add(Me.lblKeyboardText)
        Me.Controls.Add(Me.txtKPDescription)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comSalesGroup)
        Me.Controls.Add(Me.lblSalesGroup)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmEditPluFromMainKeyboard"
        Me.OKButtonVisible = True
        Me.Title = "Edit Plu"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.lblSalesGroup, 0)
        Me.Controls.SetChildIndex(Me.comSalesGroup, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtKPDescription, 0)
        Me.Controls.SetChildIndex(Me.lblKeyboardText, 0)
        Me.Controls.SetChildIndex(Me.txtKeyboardText, 0)
        Me.Controls.SetChildIndex(Me.Label47, 0)
        Me.Controls.SetChildIndex(Me.txtReceiptDescription, 0)
        Me.Controls.SetChildIndex(Me.Label29, 0)
        Me.Controls.SetChildIndex(Me.txtSecondaryDescription, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPageCondLists.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents chkDisabled As System.Windows.Forms.CheckBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents comPriceLevel As CustomControl.ComboBoxEx
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPageCondLists As System.Windows.Forms.TabPage
    Friend WithEvents comTriggerList10 As CustomControl.ComboBoxEx
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList09 As CustomControl.ComboBoxEx
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList08 As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList07 As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList06 As CustomControl.ComboBoxEx
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList05 As CustomControl.ComboBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList04 As CustomControl.ComboBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList03 As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList02 As CustomControl.ComboBoxEx
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents comTriggerList01 As CustomControl.ComboBoxEx
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents txtPluCountDownLevel As CustomControl.InputBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents chkDisableWhenZero As System.Windows.Forms.CheckBox
    Friend WithEvents chkCountDownEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents comSalesGroup As CustomControl.ComboBoxEx
    Friend WithEvents lblSalesGroup As System.Windows.Forms.Label
    Friend WithEvents txtKPDescription As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKeyboardText As CustomControl.InputBox
    Friend WithEvents lblKeyboardText As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtCondPrice18 As CustomControl.InputBox
    Friend WithEvents txtCondPrice17 As CustomControl.InputBox
    Friend WithEvents txtCondPrice16 As CustomControl.InputBox
    Friend WithEvents txtCondPrice15 As CustomControl.InputBox
    Friend WithEvents txtCondPrice14 As CustomControl.InputBox
    Friend WithEvents txtCondPrice13 As CustomControl.InputBox
    Friend WithEvents txtCondPrice12 As CustomControl.InputBox
    Friend WithEvents txtCondPrice11 As CustomControl.InputBox
    Friend WithEvents txtCondPrice10 As CustomControl.InputBox
    Friend WithEvents txtModPrice18 As CustomControl.InputBox
    Friend WithEvents txtModPrice17 As CustomControl.InputBox
    Friend WithEvents txtModPrice16 As CustomControl.InputBox
    Friend WithEvents txtModPrice15 As CustomControl.InputBox
    Friend WithEvents txtModPrice14 As CustomControl.InputBox
    Friend WithEvents txtModPrice13 As CustomControl.InputBox
    Friend WithEvents txtModPrice12 As CustomControl.InputBox
    Friend WithEvents txtModPrice11 As CustomControl.InputBox
    Friend WithEvents txtModPrice10 As CustomControl.InputBox
    Friend WithEvents lblModDesc18 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc17 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc16 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc15 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc14 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc13 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc12 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc11 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc10 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents txtCondPrice09 As CustomControl.InputBox
    Friend WithEvents txtCondPrice08 As CustomControl.InputBox
    Friend WithEvents txtCondPrice07 As CustomControl.InputBox
    Friend WithEvents txtCondPrice06 As CustomControl.InputBox
    Friend WithEvents txtCondPrice05 As CustomControl.InputBox
    Friend WithEvents txtCondPrice04 As CustomControl.InputBox
    Friend WithEvents txtCondPrice03 As CustomControl.InputBox
    Friend WithEvents txtCondPrice02 As CustomControl.InputBox
    Friend WithEvents txtCondPrice01 As CustomControl.InputBox
    Friend WithEvents txtModPrice9 As CustomControl.InputBox
    Friend WithEvents txtModPrice8 As CustomControl.InputBox
    Friend WithEvents txtModPrice7 As CustomControl.InputBox
    Friend WithEvents txtModPrice6 As CustomControl.InputBox
    Friend WithEvents txtModPrice5 As CustomControl.InputBox
    Friend WithEvents txtModPrice4 As CustomControl.InputBox
    Friend WithEvents txtModPrice3 As CustomControl.InputBox
    Friend WithEvents txtModPrice2 As CustomControl.InputBox
    Friend WithEvents txtModPrice1 As CustomControl.InputBox
    Friend WithEvents lblModDesc9 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc8 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc7 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc6 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc5 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc4 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc3 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc2 As System.Windows.Forms.Label
    Friend WithEvents lblModDesc1 As System.Windows.Forms.Label
    Friend WithEvents txtSecondaryDescription As CustomControl.InputBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptDescription As CustomControl.InputBox
    Friend WithEvents Label47 As System.Windows.Forms.Label
End Class
