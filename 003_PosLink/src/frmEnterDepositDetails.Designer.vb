<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterDepositDetails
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
        Dim TimeColors1 As CustomControl.TimeColors = New CustomControl.TimeColors
        Me.Label1 = New System.Windows.Forms.Label
        Me.dtPartyDate = New System.Windows.Forms.DateTimePicker
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtNoInParty = New CustomControl.InputBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtContactName = New CustomControl.InputBox
        Me.txtFax = New CustomControl.InputBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtPhone = New CustomControl.InputBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtEmail = New CustomControl.InputBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.comDateTaken = New CustomControl.ComboBoxEx
        Me.GTimePicker1 = New CustomControl.gTimePicker
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(88, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 22)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Party Date:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtPartyDate
        '
        Me.dtPartyDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPartyDate.Location = New System.Drawing.Point(184, 54)
        Me.dtPartyDate.Name = "dtPartyDate"
        Me.dtPartyDate.Size = New System.Drawing.Size(124, 22)
        Me.dtPartyDate.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(318, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 22)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Party Time:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(43, 92)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 22)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Number In Party:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNoInParty
        '
        Me.txtNoInParty.BeepDisabled = False
        Me.txtNoInParty.DallasFilterEnabled = False
        Me.txtNoInParty.DecimalPlaces = 0
        Me.txtNoInParty.Location = New System.Drawing.Point(184, 92)
        Me.txtNoInParty.MaxLength = 0
        Me.txtNoInParty.MultiLine = False
        Me.txtNoInParty.Name = "txtNoInParty"
        Me.txtNoInParty.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtNoInParty.PopupColour1 = System.Drawing.Color.Empty
        Me.txtNoInParty.PopupColour2 = System.Drawing.Color.Empty
        Me.txtNoInParty.PopupFontName = Nothing
        Me.txtNoInParty.PopupFontSize = 0
        Me.txtNoInParty.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtNoInParty.PopupForeColour = System.Drawing.Color.Empty
        Me.txtNoInParty.PopupTheme = CustomControl.fsButton.Themes.Standard
        Me.txtNoInParty.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtNoInParty.Size = New System.Drawing.Size(102, 22)
        Me.txtNoInParty.SwipeCardFilterEnabled = False
        Me.txtNoInParty.TabIndex = 11
        Me.txtNoInParty.Title = ""
        Me.txtNoInParty.WantButton = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(43, 165)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(135, 22)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Contact Name:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtContactName
        '
        Me.txtContactName.BeepDisabled = False
        Me.txtContactName.DallasFilterEnabled = False
        Me.txtContactName.DecimalPlaces = 0
        Me.txtContactName.Location = New System.Drawing.Point(184, 165)
        Me.txtContactName.MaxLength = 0
        Me.txtContactName.MultiLine = False
        Me.txtContactName.Name = "txtContactName"
        Me.txtContactName.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtContactName.PopupColour1 = System.Drawing.Color.Empty
        Me.txtContactName.PopupColour2 = System.Drawing.Color.Empty
        Me.txtContactName.PopupFontName = Nothing
        Me.txtContactName.PopupFontSize = 0
        Me.txtContactName.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtContactName.PopupForeColour = System.Drawing.Color.Empty
        Me.txtContactName.PopupTheme = CustomControl.fsButton.Themes.Standard
        Me.txtContactName.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtContactName.Size = New System.Drawing.Size(259, 22)
        Me.txtContactName.SwipeCardFilterEnabled = False
        Me.txtContactName.TabIndex = 13
        Me.txtContactName.Title = ""
        Me.txtContactName.WantButton = True
        '
        'txtFax
        '
        Me.txtFax.BeepDisabled = False
        Me.txtFax.DallasFilterEnabled = False
        Me.txtFax.DecimalPlaces = 0
        Me.txtFax.Location = New System.Drawing.Point(184, 193)
        Me.txtFax.MaxLength = 0
        Me.txtFax.MultiLine = False
        Me.txtFax.Name = "txtFax"
        Me.txtFax.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtFax.PopupColour1 = System.Drawing.Color.Empty
        Me.txtFax.PopupColour2 = System.Drawing.Color.Empty
        Me.txtFax.PopupFontName = Nothing
        Me.txtFax.PopupFontSize = 0
        Me.txtFax.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtFax.PopupForeColour = System.Drawing.Color.Empty
        Me.txtFax.PopupTheme = CustomControl.fsButton.Themes.Standard
        Me.txtFax.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtFax.Size = New System.Drawing.Size(259, 22)
        Me.txtFax.SwipeCardFilterEnabled = False
        Me.txtFax.TabIndex = 15
        Me.txtFax.Title = ""
        Me.txtFax.WantButton = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(43, 193)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(135, 22)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Contact Fax:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPhone
        '
        Me.txtPhone.BeepDisabled = False
        Me.txtPhone.DallasFilterEnabled = False
        Me.txtPhone.DecimalPlaces = 0
        Me.txtPhone.Location = New System.Drawing.Point(184, 221)
        Me.txtPhone.MaxLength = 0
        Me.txtPhone.MultiLine = False
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtPhone.PopupColour1 = System.Drawing.Color.Empty
        Me.txtPhone.PopupColour2 = System.Drawing.Color.Empty
        Me.txtPhone.PopupFontName = Nothing
        Me.txtPhone.PopupFontSize = 0
        Me.txtPhone.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtPhone.PopupForeColour = System.Drawing.Color.Empty
        Me.txtPhone.PopupTheme = CustomControl.fsButton.Themes.Standard
        Me.txtPhone.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPhone.Size = New System.Drawing.Size(259, 22)
        Me.txtPhone.SwipeCardFilterEnabled = False
        Me.txtPhone.TabIndex = 17
        Me.txtPhone.Title = ""
        Me.txtPhone.WantButton = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(43, 221)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(135, 22)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Contact Phone:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEmail
        '
        Me.txtEmail.BeepDisabled = False
        Me.txtEmail.DallasFilterEnabled = False
        Me.txtEmail.DecimalPlaces = 0
        Me.txtEmail.Location = New System.Drawing.Point(184, 249)
        Me.txtEmail.MaxLength = 0
        Me.txtEmail.MultiLine = False
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtEmail.PopupColour1 = System.Drawing.Color.Empty
        Me.txtEmail.PopupColour2 = System.Drawing.Color.Empty
        Me.txtEmail.PopupFontName = Nothing
        Me.txtEmail.PopupFontSize = 0
        Me.txtEmail.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtEmail.PopupForeColour = System.Drawing.Color.Empty
        Me.txtEmail.PopupTheme = CustomControl.fsButton.Themes.Standard
        Me.txtEmail.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtEmail.Size = New System.Drawing.Size(259, 22)
        Me.txtEmail.SwipeCardFilterEnabled = False
        Me.txtEmail.TabIndex = 19
        Me.txtEmail.Title = ""
        Me.txtEmail.WantButton = True
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(43, 249)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(135, 22)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Contact E-Mail:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(43, 125)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(135, 23)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "Date Taken:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDateTaken
        '
        Me.comDateTaken.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDateTaken.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDateTaken.FormattingEnabled = True
        Me.comDateTaken.Location = New System.Drawing.Point(184, 125)
        Me.comDateTaken.Name = "comDateTaken"
        Me.comDateTaken.SelectedItemData = Nothing
        Me.comDateTaken.SelectedItemData2 = Nothing
        Me.comDateTaken.Size = New System.Drawing.Size(192, 23)
        Me.comDateTaken.TabIndex = 29
        '
        'GTimePicker1
        '
        Me.GTimePicker1.ButtonForeColor = System.Drawing.Color.DarkSlateBlue
        Me.GTimePicker1.Hr24 = True
        Me.GTimePicker1.Location = New System.Drawing.Point(414, 54)
        Me.GTimePicker1.Name = "GTimePicker1"
        Me.GTimePicker1.Size = New System.Drawing.Size(91, 23)
        Me.GTimePicker1.TabIndex = 30
        Me.GTimePicker1.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.GTimePicker1.TextBackColor = System.Drawing.Color.White
        Me.GTimePicker1.TextFont = New System.Drawing.Font("Arial", 10.0!)
        Me.GTimePicker1.TextForeColor = System.Drawing.Color.Black
        Me.GTimePicker1.Time = "07:00"
        Me.GTimePicker1.TimeAMPM = CustomControl.gTimePicker.eTimeAMPM.AM
        TimeColors1.BackGround = System.Drawing.Color.White
        TimeColors1.Box = System.Drawing.Color.White
        TimeColors1.DisplayTime = System.Drawing.Color.Red
        TimeColors1.FaceInner = System.Drawing.Color.White
        TimeColors1.FaceOuter = System.Drawing.Color.LightGoldenrodYellow
        TimeColors1.FrameInner = System.Drawing.Color.AliceBlue
        TimeColors1.FrameOuter = System.Drawing.Color.CornflowerBlue
        TimeColors1.Hour = System.Drawing.Color.DarkBlue
        TimeColors1.HourHand = System.Drawing.Color.DarkBlue
        TimeColors1.Minute = System.Drawing.Color.Blue
        TimeColors1.MinuteHand = System.Drawing.Color.OrangeRed
        TimeColors1.MinutePlus = System.Drawing.Color.Blue
        TimeColors1.TimeAMPM_OFF = System.Drawing.Color.LightSteelBlue
        TimeColors1.TimeAMPM_ON = System.Drawing.Color.MediumBlue
        Me.GTimePicker1.TimeColors = TimeColors1
        Me.GTimePicker1.TrueHour = True
        '
        'frmEnterDepositDetails
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(566, 334)
        Me.Controls.Add(Me.GTimePicker1)
        Me.Controls.Add(Me.comDateTaken)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPhone)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtFax)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtContactName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtNoInParty)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.dtPartyDate)
        Me.Controls.Add(Me.Label1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmEnterDepositDetails"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Enter New Deposit"
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.dtPartyDate, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtNoInParty, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtContactName, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtFax, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtPhone, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtEmail, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.comDateTaken, 0)
        Me.Controls.SetChildIndex(Me.GTimePicker1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtPartyDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNoInParty As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtContactName As CustomControl.InputBox
    Friend WithEvents txtFax As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPhone As CustomControl.InputBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents comDateTaken As CustomControl.ComboBoxEx
    Friend WithEvents GTimePicker1 As CustomControl.gTimePicker
End Class
