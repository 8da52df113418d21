<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmThemes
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
        Me.Label229 = New System.Windows.Forms.Label()
        Me.btnTableInuseItemsAdded = New CustomControl.ColorPicker()
        Me.comKioskJournalFontSize = New CustomControl.ComboBoxEx()
        Me.Label224 = New System.Windows.Forms.Label()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.btnTextColour = New CustomControl.ColorPicker()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.btnScreenColor = New CustomControl.ColorPicker()
        Me.comReportFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.btnTableHold = New CustomControl.ColorPicker()
        Me.comSubTotalFontSize = New CustomControl.ComboBoxEx()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.txtJournalItemGap = New CustomControl.InputBox()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.btnTableFlash = New CustomControl.ColorPicker()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.btnTableInUse = New CustomControl.ColorPicker()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.btnTableBillPrinted = New CustomControl.ColorPicker()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.btnTableStored = New CustomControl.ColorPicker()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.btnTableNotOpen = New CustomControl.ColorPicker()
        Me.comKeyTextFontStyle = New CustomControl.ComboBoxEx()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.comKeyTextFontSize = New CustomControl.ComboBoxEx()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.comKeyTextFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.comHeaderFontStyle = New CustomControl.ComboBoxEx()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.comheaderFontSize = New CustomControl.ComboBoxEx()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.comHeaderFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.btnHeaderColour1 = New CustomControl.ColorPicker()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.btnHeaderTextColour = New CustomControl.ColorPicker()
        Me.comjournalFontStyle = New CustomControl.ComboBoxEx()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.comJournalFontSize = New CustomControl.ComboBoxEx()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.comJournalFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.comFontStyle = New CustomControl.ComboBoxEx()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.comFontSize = New CustomControl.ComboBoxEx()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.comFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.btnMsgColour2 = New CustomControl.ColorPicker()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.btnMsgColour1 = New CustomControl.ColorPicker()
        Me.comTheme = New CustomControl.ComboBoxEx()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.btnButtonTextColour = New CustomControl.ColorPicker()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.btnButtonColour = New CustomControl.ColorPicker()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.FsButton1 = New CustomControl.fsButton()
        Me.chkApplyToAllKeyboards = New System.Windows.Forms.CheckBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.comKeyGap = New CustomControl.ComboBoxEx()
        Me.FsButton2 = New CustomControl.fsButton()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.btnJournalTextColour = New CustomControl.ColorPicker()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.btnJournalBackColour = New CustomControl.ColorPicker()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.btnJournalSelectColour = New CustomControl.ColorPicker()
        Me.chkApplyColour = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label229
        '
        Me.Label229.Location = New System.Drawing.Point(11, 468)
        Me.Label229.Name = "Label229"
        Me.Label229.Size = New System.Drawing.Size(202, 22)
        Me.Label229.TabIndex = 243
        Me.Label229.Text = "Table Stored With Items:"
        Me.Label229.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableInuseItemsAdded
        '
        Me.btnTableInuseItemsAdded.Location = New System.Drawing.Point(221, 468)
        Me.btnTableInuseItemsAdded.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTableInuseItemsAdded.Name = "btnTableInuseItemsAdded"
        Me.btnTableInuseItemsAdded.Size = New System.Drawing.Size(46, 22)
        Me.btnTableInuseItemsAdded.TabIndex = 242
        Me.btnTableInuseItemsAdded.TextDisplayed = False
        '
        'comKioskJournalFontSize
        '
        Me.comKioskJournalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKioskJournalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKioskJournalFontSize.FormattingEnabled = True
        Me.comKioskJournalFontSize.Location = New System.Drawing.Point(503, 407)
        Me.comKioskJournalFontSize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comKioskJournalFontSize.Name = "comKioskJournalFontSize"
        Me.comKioskJournalFontSize.Size = New System.Drawing.Size(199, 23)
        Me.comKioskJournalFontSize.TabIndex = 241
        '
        'Label224
        '
        Me.Label224.BackColor = System.Drawing.Color.Transparent
        Me.Label224.Location = New System.Drawing.Point(286, 407)
        Me.Label224.Name = "Label224"
        Me.Label224.Size = New System.Drawing.Size(207, 22)
        Me.Label224.TabIndex = 240
        Me.Label224.Text = "Kiosk Journal Font Size:"
        Me.Label224.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label126
        '
        Me.Label126.Location = New System.Drawing.Point(11, 325)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(202, 22)
        Me.Label126.TabIndex = 239
        Me.Label126.Text = "Text Colour:"
        Me.Label126.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTextColour
        '
        Me.btnTextColour.Location = New System.Drawing.Point(221, 325)
        Me.btnTextColour.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTextColour.Name = "btnTextColour"
        Me.btnTextColour.Size = New System.Drawing.Size(46, 22)
        Me.btnTextColour.TabIndex = 238
        Me.btnTextColour.TextDisplayed = False
        '
        'Label114
        '
        Me.Label114.Location = New System.Drawing.Point(11, 127)
        Me.Label114.Name = "Label114"
        Me.Label114.Size = New System.Drawing.Size(202, 22)
        Me.Label114.TabIndex = 237
        Me.Label114.Text = "Screen Backcolour:"
        Me.Label114.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnScreenColor
        '
        Me.btnScreenColor.Location = New System.Drawing.Point(221, 127)
        Me.btnScreenColor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnScreenColor.Name = "btnScreenColor"
        Me.btnScreenColor.Size = New System.Drawing.Size(46, 22)
        Me.btnScreenColor.TabIndex = 236
        Me.btnScreenColor.TextDisplayed = False
        '
        'comReportFontName
        '
        Me.comReportFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comReportFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comReportFontName.FontSize = 10
        Me.comReportFontName.FormattingEnabled = True
        Me.comReportFontName.IntegralHeight = False
        Me.comReportFontName.Location = New System.Drawing.Point(503, 378)
        Me.comReportFontName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comReportFontName.MaxDropDownItems = 20
        Me.comReportFontName.Name = "comReportFontName"
        Me.comReportFontName.SampleString = " - Hello World"
        Me.comReportFontName.Size = New System.Drawing.Size(199, 23)
        Me.comReportFontName.TabIndex = 235
        '
        'Label109
        '
        Me.Label109.BackColor = System.Drawing.Color.Transparent
        Me.Label109.Location = New System.Drawing.Point(286, 379)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(207, 22)
        Me.Label109.TabIndex = 234
        Me.Label109.Text = "Report Font Name:"
        Me.Label109.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label107
        '
        Me.Label107.Location = New System.Drawing.Point(11, 410)
        Me.Label107.Name = "Label107"
        Me.Label107.Size = New System.Drawing.Size(202, 22)
        Me.Label107.TabIndex = 233
        Me.Label107.Text = "Table OnHold:"
        Me.Label107.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableHold
        '
        Me.btnTableHold.Location = New System.Drawing.Point(221, 410)
        Me.btnTableHold.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTableHold.Name = "btnTableHold"
        Me.btnTableHold.Size = New System.Drawing.Size(46, 22)
        Me.btnTableHold.TabIndex = 232
        Me.btnTableHold.TextDisplayed = False
        '
        'comSubTotalFontSize
        '
        Me.comSubTotalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSubTotalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSubTotalFontSize.FormattingEnabled = True
        Me.comSubTotalFontSize.Location = New System.Drawing.Point(503, 350)
        Me.comSubTotalFontSize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comSubTotalFontSize.Name = "comSubTotalFontSize"
        Me.comSubTotalFontSize.Size = New System.Drawing.Size(199, 23)
        Me.comSubTotalFontSize.TabIndex = 231
        '
        'Label105
        '
        Me.Label105.BackColor = System.Drawing.Color.Transparent
        Me.Label105.Location = New System.Drawing.Point(286, 351)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(207, 22)
        Me.Label105.TabIndex = 230
        Me.Label105.Text = "Subtotal Font Size:"
        Me.Label105.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label103
        '
        Me.Label103.Location = New System.Drawing.Point(286, 322)
        Me.Label103.Name = "Label103"
        Me.Label103.Size = New System.Drawing.Size(207, 22)
        Me.Label103.TabIndex = 229
        Me.Label103.Text = "Journal Item Gap:"
        Me.Label103.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtJournalItemGap
        '
        Me.txtJournalItemGap.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtJournalItemGap.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtJournalItemGap.Location = New System.Drawing.Point(503, 322)
        Me.txtJournalItemGap.LookFeel = CustomControl.InputBox.enumLookAndFeel.eNormal
        Me.txtJournalItemGap.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtJournalItemGap.MaxLength = 2
        Me.txtJournalItemGap.Name = "txtJournalItemGap"
        Me.txtJournalItemGap.PopupType = CustomControl.InputBox.MaskOptions.eNumber
        Me.txtJournalItemGap.Size = New System.Drawing.Size(143, 23)
        Me.txtJournalItemGap.TabIndex = 228
        '
        'Label79
        '
        Me.Label79.Location = New System.Drawing.Point(11, 383)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(202, 22)
        Me.Label79.TabIndex = 223
        Me.Label79.Text = "Table Flash:"
        Me.Label79.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableFlash
        '
        Me.btnTableFlash.Location = New System.Drawing.Point(221, 382)
        Me.btnTableFlash.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTableFlash.Name = "btnTableFlash"
        Me.btnTableFlash.Size = New System.Drawing.Size(46, 22)
        Me.btnTableFlash.TabIndex = 222
        Me.btnTableFlash.TextDisplayed = False
        '
        'Label78
        '
        Me.Label78.Location = New System.Drawing.Point(11, 358)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(202, 22)
        Me.Label78.TabIndex = 221
        Me.Label78.Text = "Table In Use:"
        Me.Label78.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableInUse
        '
        Me.btnTableInUse.Location = New System.Drawing.Point(221, 354)
        Me.btnTableInUse.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTableInUse.Name = "btnTableInUse"
        Me.btnTableInUse.Size = New System.Drawing.Size(46, 22)
        Me.btnTableInUse.TabIndex = 220
        Me.btnTableInUse.TextDisplayed = False
        '
        'Label77
        '
        Me.Label77.Location = New System.Drawing.Point(11, 210)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(202, 22)
        Me.Label77.TabIndex = 219
        Me.Label77.Text = "Table Bill Printed:"
        Me.Label77.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableBillPrinted
        '
        Me.btnTableBillPrinted.Location = New System.Drawing.Point(221, 210)
        Me.btnTableBillPrinted.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTableBillPrinted.Name = "btnTableBillPrinted"
        Me.btnTableBillPrinted.Size = New System.Drawing.Size(46, 22)
        Me.btnTableBillPrinted.TabIndex = 218
        Me.btnTableBillPrinted.TextDisplayed = False
        '
        'Label76
        '
        Me.Label76.Location = New System.Drawing.Point(11, 183)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(202, 22)
        Me.Label76.TabIndex = 217
        Me.Label76.Text = "Table Stored:"
        Me.Label76.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableStored
        '
        Me.btnTableStored.Location = New System.Drawing.Point(221, 182)
        Me.btnTableStored.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTableStored.Name = "btnTableStored"
        Me.btnTableStored.Size = New System.Drawing.Size(46, 22)
        Me.btnTableStored.TabIndex = 216
        Me.btnTableStored.TextDisplayed = False
        '
        'Label75
        '
        Me.Label75.Location = New System.Drawing.Point(11, 159)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(202, 22)
        Me.Label75.TabIndex = 215
        Me.Label75.Text = "Table Not Open:"
        Me.Label75.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableNotOpen
        '
        Me.btnTableNotOpen.Location = New System.Drawing.Point(221, 155)
        Me.btnTableNotOpen.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTableNotOpen.Name = "btnTableNotOpen"
        Me.btnTableNotOpen.Size = New System.Drawing.Size(46, 22)
        Me.btnTableNotOpen.TabIndex = 214
        Me.btnTableNotOpen.TextDisplayed = False
        '
        'comKeyTextFontStyle
        '
        Me.comKeyTextFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyTextFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyTextFontStyle.FormattingEnabled = True
        Me.comKeyTextFontStyle.Location = New System.Drawing.Point(503, 293)
        Me.comKeyTextFontStyle.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comKeyTextFontStyle.Name = "comKeyTextFontStyle"
        Me.comKeyTextFontStyle.Size = New System.Drawing.Size(199, 23)
        Me.comKeyTextFontStyle.TabIndex = 213
        '
        'Label57
        '
        Me.Label57.BackColor = System.Drawing.Color.Transparent
        Me.Label57.Location = New System.Drawing.Point(286, 294)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(207, 22)
        Me.Label57.TabIndex = 212
        Me.Label57.Text = "KeyPad Text Font Style:"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyTextFontSize
        '
        Me.comKeyTextFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyTextFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyTextFontSize.FormattingEnabled = True
        Me.comKeyTextFontSize.Location = New System.Drawing.Point(503, 266)
        Me.comKeyTextFontSize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comKeyTextFontSize.Name = "comKeyTextFontSize"
        Me.comKeyTextFontSize.Size = New System.Drawing.Size(199, 23)
        Me.comKeyTextFontSize.TabIndex = 211
        '
        'Label58
        '
        Me.Label58.BackColor = System.Drawing.Color.Transparent
        Me.Label58.Location = New System.Drawing.Point(286, 267)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(207, 22)
        Me.Label58.TabIndex = 210
        Me.Label58.Text = "KeyPad Text Font Size:"
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyTextFontName
        '
        Me.comKeyTextFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comKeyTextFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyTextFontName.FontSize = 10
        Me.comKeyTextFontName.FormattingEnabled = True
        Me.comKeyTextFontName.IntegralHeight = False
        Me.comKeyTextFontName.Location = New System.Drawing.Point(503, 238)
        Me.comKeyTextFontName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comKeyTextFontName.MaxDropDownItems = 20
        Me.comKeyTextFontName.Name = "comKeyTextFontName"
        Me.comKeyTextFontName.SampleString = " - Hello World"
        Me.comKeyTextFontName.Size = New System.Drawing.Size(199, 23)
        Me.comKeyTextFontName.TabIndex = 209
        '
        'Label59
        '
        Me.Label59.BackColor = System.Drawing.Color.Transparent
        Me.Label59.Location = New System.Drawing.Point(286, 238)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(207, 22)
        Me.Label59.TabIndex = 208
        Me.Label59.Text = "KeyPad Text Font Name:"
        Me.Label59.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comHeaderFontStyle
        '
        Me.comHeaderFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comHeaderFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comHeaderFontStyle.FormattingEnabled = True
        Me.comHeaderFontStyle.Location = New System.Drawing.Point(503, 209)
        Me.comHeaderFontStyle.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comHeaderFontStyle.Name = "comHeaderFontStyle"
        Me.comHeaderFontStyle.Size = New System.Drawing.Size(199, 23)
        Me.comHeaderFontStyle.TabIndex = 207
        '
        'Label68
        '
        Me.Label68.BackColor = System.Drawing.Color.Transparent
        Me.Label68.Location = New System.Drawing.Point(286, 210)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(207, 22)
        Me.Label68.TabIndex = 206
        Me.Label68.Text = "Header Font Style:"
        Me.Label68.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comheaderFontSize
        '
        Me.comheaderFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comheaderFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comheaderFontSize.FormattingEnabled = True
        Me.comheaderFontSize.Location = New System.Drawing.Point(503, 181)
        Me.comheaderFontSize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comheaderFontSize.Name = "comheaderFontSize"
        Me.comheaderFontSize.Size = New System.Drawing.Size(199, 23)
        Me.comheaderFontSize.TabIndex = 205
        '
        'Label69
        '
        Me.Label69.BackColor = System.Drawing.Color.Transparent
        Me.Label69.Location = New System.Drawing.Point(286, 182)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(207, 22)
        Me.Label69.TabIndex = 204
        Me.Label69.Text = "Header Font Size:"
        Me.Label69.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comHeaderFontName
        '
        Me.comHeaderFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comHeaderFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comHeaderFontName.FontSize = 10
        Me.comHeaderFontName.FormattingEnabled = True
        Me.comHeaderFontName.IntegralHeight = False
        Me.comHeaderFontName.Location = New System.Drawing.Point(503, 154)
        Me.comHeaderFontName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comHeaderFontName.MaxDropDownItems = 20
        Me.comHeaderFontName.Name = "comHeaderFontName"
        Me.comHeaderFontName.SampleString = " - Hello World"
        Me.comHeaderFontName.Size = New System.Drawing.Size(199, 23)
        Me.comHeaderFontName.TabIndex = 203
        '
        'Label70
        '
        Me.Label70.BackColor = System.Drawing.Color.Transparent
        Me.Label70.Location = New System.Drawing.Point(286, 154)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(207, 22)
        Me.Label70.TabIndex = 202
        Me.Label70.Text = "Header Font Name:"
        Me.Label70.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label66
        '
        Me.Label66.Location = New System.Drawing.Point(11, 438)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(202, 22)
        Me.Label66.TabIndex = 201
        Me.Label66.Text = "Header:"
        Me.Label66.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnHeaderColour1
        '
        Me.btnHeaderColour1.Location = New System.Drawing.Point(221, 438)
        Me.btnHeaderColour1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnHeaderColour1.Name = "btnHeaderColour1"
        Me.btnHeaderColour1.Size = New System.Drawing.Size(46, 22)
        Me.btnHeaderColour1.TabIndex = 200
        Me.btnHeaderColour1.TextDisplayed = False
        '
        'Label67
        '
        Me.Label67.Location = New System.Drawing.Point(11, 239)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(202, 22)
        Me.Label67.TabIndex = 199
        Me.Label67.Text = "Header Text:"
        Me.Label67.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnHeaderTextColour
        '
        Me.btnHeaderTextColour.Location = New System.Drawing.Point(221, 239)
        Me.btnHeaderTextColour.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnHeaderTextColour.Name = "btnHeaderTextColour"
        Me.btnHeaderTextColour.Size = New System.Drawing.Size(46, 22)
        Me.btnHeaderTextColour.TabIndex = 198
        Me.btnHeaderTextColour.TextDisplayed = False
        '
        'comjournalFontStyle
        '
        Me.comjournalFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comjournalFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comjournalFontStyle.FormattingEnabled = True
        Me.comjournalFontStyle.Location = New System.Drawing.Point(503, 124)
        Me.comjournalFontStyle.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comjournalFontStyle.Name = "comjournalFontStyle"
        Me.comjournalFontStyle.Size = New System.Drawing.Size(199, 23)
        Me.comjournalFontStyle.TabIndex = 197
        '
        'Label63
        '
        Me.Label63.BackColor = System.Drawing.Color.Transparent
        Me.Label63.Location = New System.Drawing.Point(286, 124)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(207, 22)
        Me.Label63.TabIndex = 196
        Me.Label63.Text = "Journal Font Style:"
        Me.Label63.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJournalFontSize
        '
        Me.comJournalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJournalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJournalFontSize.FormattingEnabled = True
        Me.comJournalFontSize.Location = New System.Drawing.Point(503, 97)
        Me.comJournalFontSize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comJournalFontSize.Name = "comJournalFontSize"
        Me.comJournalFontSize.Size = New System.Drawing.Size(199, 23)
        Me.comJournalFontSize.TabIndex = 195
        '
        'Label64
        '
        Me.Label64.BackColor = System.Drawing.Color.Transparent
        Me.Label64.Location = New System.Drawing.Point(286, 98)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(207, 22)
        Me.Label64.TabIndex = 194
        Me.Label64.Text = "Journal Font Size:"
        Me.Label64.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJournalFontName
        '
        Me.comJournalFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comJournalFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJournalFontName.FontSize = 10
        Me.comJournalFontName.FormattingEnabled = True
        Me.comJournalFontName.IntegralHeight = False
        Me.comJournalFontName.Location = New System.Drawing.Point(503, 70)
        Me.comJournalFontName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comJournalFontName.MaxDropDownItems = 20
        Me.comJournalFontName.Name = "comJournalFontName"
        Me.comJournalFontName.SampleString = " - Hello World"
        Me.comJournalFontName.Size = New System.Drawing.Size(199, 23)
        Me.comJournalFontName.TabIndex = 193
        '
        'Label65
        '
        Me.Label65.BackColor = System.Drawing.Color.Transparent
        Me.Label65.Location = New System.Drawing.Point(286, 70)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(207, 22)
        Me.Label65.TabIndex = 192
        Me.Label65.Text = "Journal Font Name:"
        Me.Label65.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontStyle
        '
        Me.comFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontStyle.FormattingEnabled = True
        Me.comFontStyle.Location = New System.Drawing.Point(503, 518)
        Me.comFontStyle.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comFontStyle.Name = "comFontStyle"
        Me.comFontStyle.Size = New System.Drawing.Size(199, 23)
        Me.comFontStyle.TabIndex = 191
        '
        'Label47
        '
        Me.Label47.BackColor = System.Drawing.Color.Transparent
        Me.Label47.Location = New System.Drawing.Point(286, 518)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(207, 22)
        Me.Label47.TabIndex = 190
        Me.Label47.Text = "Font Style:"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontSize
        '
        Me.comFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontSize.FormattingEnabled = True
        Me.comFontSize.Location = New System.Drawing.Point(503, 491)
        Me.comFontSize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comFontSize.Name = "comFontSize"
        Me.comFontSize.Size = New System.Drawing.Size(199, 23)
        Me.comFontSize.TabIndex = 189
        '
        'Label60
        '
        Me.Label60.BackColor = System.Drawing.Color.Transparent
        Me.Label60.Location = New System.Drawing.Point(286, 491)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(207, 22)
        Me.Label60.TabIndex = 188
        Me.Label60.Text = "Font Size:"
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontName
        '
        Me.comFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontName.FontSize = 10
        Me.comFontName.FormattingEnabled = True
        Me.comFontName.IntegralHeight = False
        Me.comFontName.Location = New System.Drawing.Point(503, 464)
        Me.comFontName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comFontName.MaxDropDownItems = 20
        Me.comFontName.Name = "comFontName"
        Me.comFontName.SampleString = " - Hello World"
        Me.comFontName.Size = New System.Drawing.Size(199, 23)
        Me.comFontName.TabIndex = 187
        '
        'Label61
        '
        Me.Label61.BackColor = System.Drawing.Color.Transparent
        Me.Label61.Location = New System.Drawing.Point(286, 463)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(207, 23)
        Me.Label61.TabIndex = 186
        Me.Label61.Text = "Font Name:"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label49
        '
        Me.Label49.Location = New System.Drawing.Point(11, 298)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(202, 22)
        Me.Label49.TabIndex = 185
        Me.Label49.Text = "Fades To:"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnMsgColour2
        '
        Me.btnMsgColour2.Location = New System.Drawing.Point(221, 298)
        Me.btnMsgColour2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnMsgColour2.Name = "btnMsgColour2"
        Me.btnMsgColour2.Size = New System.Drawing.Size(46, 22)
        Me.btnMsgColour2.TabIndex = 184
        Me.btnMsgColour2.TextDisplayed = False
        '
        'Label50
        '
        Me.Label50.Location = New System.Drawing.Point(11, 98)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(202, 22)
        Me.Label50.TabIndex = 183
        Me.Label50.Text = "Popup:"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnMsgColour1
        '
        Me.btnMsgColour1.Location = New System.Drawing.Point(221, 98)
        Me.btnMsgColour1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnMsgColour1.Name = "btnMsgColour1"
        Me.btnMsgColour1.Size = New System.Drawing.Size(46, 22)
        Me.btnMsgColour1.TabIndex = 182
        Me.btnMsgColour1.TextDisplayed = False
        '
        'comTheme
        '
        Me.comTheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTheme.FormattingEnabled = True
        Me.comTheme.Location = New System.Drawing.Point(503, 437)
        Me.comTheme.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comTheme.Name = "comTheme"
        Me.comTheme.Size = New System.Drawing.Size(199, 23)
        Me.comTheme.TabIndex = 181
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(286, 437)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(207, 22)
        Me.Label46.TabIndex = 180
        Me.Label46.Text = "Theme:"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(11, 268)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(202, 22)
        Me.Label45.TabIndex = 179
        Me.Label45.Text = "Button Text Colour:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnButtonTextColour
        '
        Me.btnButtonTextColour.Location = New System.Drawing.Point(221, 268)
        Me.btnButtonTextColour.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnButtonTextColour.Name = "btnButtonTextColour"
        Me.btnButtonTextColour.Size = New System.Drawing.Size(46, 22)
        Me.btnButtonTextColour.TabIndex = 178
        Me.btnButtonTextColour.TextDisplayed = False
        '
        'Label44
        '
        Me.Label44.Location = New System.Drawing.Point(11, 69)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(202, 22)
        Me.Label44.TabIndex = 177
        Me.Label44.Text = "Buttons:"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnButtonColour
        '
        Me.btnButtonColour.Location = New System.Drawing.Point(221, 69)
        Me.btnButtonColour.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnButtonColour.Name = "btnButtonColour"
        Me.btnButtonColour.Size = New System.Drawing.Size(46, 22)
        Me.btnButtonColour.TabIndex = 176
        Me.btnButtonColour.TextDisplayed = False
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(221, 34)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.eNormal
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.eAlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(377, 21)
        Me.txtDescription.TabIndex = 245
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(117, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 18)
        Me.Label5.TabIndex = 244
        Me.Label5.Text = "Description"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FsButton1
        '
        Me.FsButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FsButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton1.Location = New System.Drawing.Point(32, 626)
        Me.FsButton1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FsButton1.Name = "FsButton1"
        Me.FsButton1.Size = New System.Drawing.Size(117, 36)
        Me.FsButton1.TabIndex = 250
        Me.FsButton1.Text = "Apply Theme"
        '
        'chkApplyToAllKeyboards
        '
        Me.chkApplyToAllKeyboards.AutoSize = True
        Me.chkApplyToAllKeyboards.Location = New System.Drawing.Point(32, 589)
        Me.chkApplyToAllKeyboards.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkApplyToAllKeyboards.Name = "chkApplyToAllKeyboards"
        Me.chkApplyToAllKeyboards.Size = New System.Drawing.Size(177, 21)
        Me.chkApplyToAllKeyboards.TabIndex = 251
        Me.chkApplyToAllKeyboards.Text = "Apply To All Keyboards"
        Me.chkApplyToAllKeyboards.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(289, 549)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(208, 22)
        Me.Label25.TabIndex = 248
        Me.Label25.Text = "Key Gap:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyGap
        '
        Me.comKeyGap.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyGap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyGap.FormattingEnabled = True
        Me.comKeyGap.Location = New System.Drawing.Point(503, 549)
        Me.comKeyGap.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.comKeyGap.Name = "comKeyGap"
        Me.comKeyGap.Size = New System.Drawing.Size(97, 23)
        Me.comKeyGap.TabIndex = 249
        '
        'FsButton2
        '
        Me.FsButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FsButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton2.Location = New System.Drawing.Point(155, 626)
        Me.FsButton2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FsButton2.Name = "FsButton2"
        Me.FsButton2.Size = New System.Drawing.Size(117, 36)
        Me.FsButton2.TabIndex = 252
        Me.FsButton2.Text = "Load From Current"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(70, 523)
        Me.Label16.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(144, 22)
        Me.Label16.TabIndex = 256
        Me.Label16.Text = "Journal TextColour:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnJournalTextColour
        '
        Me.btnJournalTextColour.Location = New System.Drawing.Point(221, 523)
        Me.btnJournalTextColour.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnJournalTextColour.Name = "btnJournalTextColour"
        Me.btnJournalTextColour.Size = New System.Drawing.Size(46, 22)
        Me.btnJournalTextColour.TabIndex = 255
        Me.btnJournalTextColour.TextDisplayed = False
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(70, 498)
        Me.Label15.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(144, 22)
        Me.Label15.TabIndex = 254
        Me.Label15.Text = "Journal BackColour:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnJournalBackColour
        '
        Me.btnJournalBackColour.Location = New System.Drawing.Point(221, 498)
        Me.btnJournalBackColour.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnJournalBackColour.Name = "btnJournalBackColour"
        Me.btnJournalBackColour.Size = New System.Drawing.Size(46, 22)
        Me.btnJournalBackColour.TabIndex = 253
        Me.btnJournalBackColour.TextDisplayed = False
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(74, 549)
        Me.Label17.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(142, 22)
        Me.Label17.TabIndex = 258
        Me.Label17.Text = "Journal Select Colour:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnJournalSelectColour
        '
        Me.btnJournalSelectColour.Location = New System.Drawing.Point(221, 548)
        Me.btnJournalSelectColour.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnJournalSelectColour.Name = "btnJournalSelectColour"
        Me.btnJournalSelectColour.Size = New System.Drawing.Size(46, 22)
        Me.btnJournalSelectColour.TabIndex = 257
        Me.btnJournalSelectColour.TextDisplayed = False
        '
        'chkApplyColour
        '
        Me.chkApplyColour.AutoSize = True
        Me.chkApplyColour.Location = New System.Drawing.Point(221, 589)
        Me.chkApplyColour.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkApplyColour.Name = "chkApplyColour"
        Me.chkApplyColour.Size = New System.Drawing.Size(222, 21)
        Me.chkApplyColour.TabIndex = 259
        Me.chkApplyColour.Text = "Apply Colour To All Keyboards"
        Me.chkApplyColour.UseVisualStyleBackColor = True
        '
        'frmThemes
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(751, 672)
        Me.Controls.Add(Me.chkApplyColour)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.btnJournalSelectColour)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.btnJournalTextColour)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.btnJournalBackColour)
        Me.Controls.Add(Me.FsButton2)
        Me.Controls.Add(Me.chkApplyToAllKeyboards)
        Me.Controls.Add(Me.FsButton1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label229)
        Me.Controls.Add(Me.comKeyGap)
        Me.Controls.Add(Me.btnTableInuseItemsAdded)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.comKioskJournalFontSize)
        Me.Controls.Add(Me.Label224)
        Me.Controls.Add(Me.Label126)
        Me.Controls.Add(Me.btnTextColour)
        Me.Controls.Add(Me.Label114)
        Me.Controls.Add(Me.btnScreenColor)
        Me.Controls.Add(Me.comReportFontName)
        Me.Controls.Add(Me.Label109)
        Me.Controls.Add(Me.Label107)
        Me.Controls.Add(Me.btnTableHold)
        Me.Controls.Add(Me.comSubTotalFontSize)
        Me.Controls.Add(Me.Label105)
        Me.Controls.Add(Me.Label103)
        Me.Controls.Add(Me.txtJournalItemGap)
        Me.Controls.Add(Me.Label79)
        Me.Controls.Add(Me.btnTableFlash)
        Me.Controls.Add(Me.Label78)
        Me.Controls.Add(Me.btnTableInUse)
        Me.Controls.Add(Me.Label77)
        Me.Controls.Add(Me.btnTableBillPrinted)
        Me.Controls.Add(Me.Label76)
        Me.Controls.Add(Me.btnTableStored)
        Me.Controls.Add(Me.Label75)
        Me.Controls.Add(Me.btnTableNotOpen)
        Me.Controls.Add(Me.comKeyTextFontStyle)
        Me.Controls.Add(Me.Label57)
        Me.Controls.Add(Me.comKeyTextFontSize)
        Me.Controls.Add(Me.Label58)
        Me.Controls.Add(Me.comKeyTextFontName)
        Me.Controls.Add(Me.Label59)
        Me.Controls.Add(Me.comHeaderFontStyle)
        Me.Controls.Add(Me.Label68)
        Me.Controls.Add(Me.comheaderFontSize)
        Me.Controls.Add(Me.Label69)
        Me.Controls.Add(Me.comHeaderFontName)
        Me.Controls.Add(Me.Label70)
        Me.Controls.Add(Me.Label66)
        Me.Controls.Add(Me.btnHeaderColour1)
        Me.Controls.Add(Me.Label67)
        Me.Controls.Add(Me.btnHeaderTextColour)
        Me.Controls.Add(Me.comjournalFontStyle)
        Me.Controls.Add(Me.Label63)
        Me.Controls.Add(Me.comJournalFontSize)
        Me.Controls.Add(Me.Label64)
        Me.Controls.Add(Me.comJournalFontName)
        Me.Controls.Add(Me.Label65)
        Me.Controls.Add(Me.comFontStyle)
        Me.Controls.Add(Me.Label47)
        Me.Controls.Add(Me.comFontSize)
        Me.Controls.Add(Me.Label60)
        Me.Controls.Add(Me.comFontName)
        Me.Controls.Add(Me.Label61)
        Me.Controls.Add(Me.Label49)
        Me.Controls.Add(Me.btnMsgColour2)
        Me.Controls.Add(Me.Label50)
        Me.Controls.Add(Me.btnMsgColour1)
        Me.Controls.Add(Me.comTheme)
        Me.Controls.Add(Me.Label46)
        Me.Controls.Add(Me.Label45)
        Me.Controls.Add(Me.btnButtonTextColour)
        Me.Controls.Add(Me.Label44)
        Me.Controls.Add(Me.btnButtonColour)
        Me.DELETEButtonVisible = True
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "frmThemes"
        Me.OKButtonVisible = True
        Me.Title = "Themes"
        Me.Controls.SetChildIndex(Me.btnButtonColour, 0)
        Me.Controls.SetChildIndex(Me.Label44, 0)
        Me.Controls.SetChildIndex(Me.btnButtonTextColour, 0)
        Me.Controls.SetChildIndex(Me.Label45, 0)
        Me.Controls.SetChildIndex(Me.Label46, 0)
        Me.Controls.SetChildIndex(Me.comTheme, 0)
        Me.Controls.SetChildIndex(Me.btnMsgColour1, 0)
        Me.Controls.SetChildIndex(Me.Label50, 0)
        Me.Controls.SetChildIndex(Me.btnMsgColour2, 0)
        Me.Controls.SetChildIndex(Me.Label49, 0)
        Me.Controls.SetChildIndex(Me.Label61, 0)
        Me.Controls.SetChildIndex(Me.comFontName, 0)
        Me.Controls.SetChildIndex(Me.Label60, 0)
        Me.Controls.SetChildIndex(Me.comFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label47, 0)
        Me.Controls.SetChildIndex(Me.comFontStyle, 0)
        Me.Controls.SetChildIndex(Me.Label65, 0)
        Me.Controls.SetChildIndex(Me.comJournalFontName, 0)
        Me.Controls.SetChildIndex(Me.Label64, 0)
        Me.Controls.SetChildIndex(Me.comJournalFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label63, 0)
        Me.Controls.SetChildIndex(Me.comjournalFontStyle, 0)
        Me.Controls.SetChildIndex(Me.btnHeaderTextColour, 0)
        Me.Controls.SetChildIndex(Me.Label67, 0)
        Me.Controls.SetChildIndex(Me.btnHeaderColour1, 0)
        Me.Controls.SetChildIndex(Me.Label66, 0)
        Me.Controls.SetChildIndex(Me.Label70, 0)
        Me.Controls.SetChildIndex(Me.comHeaderFontName, 0)
        Me.Controls.SetChildIndex(Me.Label69, 0)
        Me.Controls.SetChildIndex(Me.comheaderFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label68, 0)
        Me.Controls.SetChildIndex(Me.comHeaderFontStyle, 0)
        Me.Controls.SetChildIndex(Me.Label59, 0)
        Me.Controls.SetChildIndex(Me.comKeyTextFontName, 0)
        Me.Controls.SetChildIndex(Me.Label58, 0)
        Me.Controls.SetChildIndex(Me.comKeyTextFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label57, 0)
        Me.Controls.SetChildIndex(Me.comKeyTextFontStyle, 0)
        Me.Controls.SetChildIndex(Me.btnTableNotOpen, 0)
        Me.Controls.SetChildIndex(Me.Label75, 0)
        Me.Controls.SetChildIndex(Me.btnTableStored, 0)
        Me.Controls.SetChildIndex(Me.Label76, 0)
        Me.Controls.SetChildIndex(Me.btnTableBillPrinted, 0)
        Me.Controls.SetChildIndex(Me.Label77, 0)
        Me.Controls.SetChildIndex(Me.btnTableInUse, 0)
        Me.Controls.SetChildIndex(Me.Label78, 0)
        Me.Controls.SetChildIndex(Me.btnTableFlash, 0)
        Me.Controls.SetChildIndex(Me.Label79, 0)
        Me.Controls.SetChildIndex(Me.txtJournalItemGap, 0)
        Me.Controls.SetChildIndex(Me.Label103, 0)
        Me.Controls.SetChildIndex(Me.Label105, 0)
        Me.Controls.SetChildIndex(Me.comSubTotalFontSize, 0)
        Me.Controls.SetChildIndex(Me.btnTableHold, 0)
        Me.Controls.SetChildIndex(Me.Label107, 0)
        Me.Controls.SetChildIndex(Me.Label109, 0)
        Me.Controls.SetChildIndex(Me.comReportFontName, 0)
        Me.Controls.SetChildIndex(Me.btnScreenColor, 0)
        Me.Controls.SetChildIndex(Me.Label114, 0)
        Me.Controls.SetChildIndex(Me.btnTextColour, 0)
        Me.Controls.SetChildIndex(Me.Label126, 0)
        Me.Controls.SetChildIndex(Me.Label224, 0)
        Me.Controls.SetChildIndex(Me.comKioskJournalFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label25, 0)
        Me.Controls.SetChildIndex(Me.btnTableInuseItemsAdded, 0)
        Me.Controls.SetChildIndex(Me.comKeyGap, 0)
        Me.Controls.SetChildIndex(Me.Label229, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.FsButton1, 0)
        Me.Controls.SetChildIndex(Me.chkApplyToAllKeyboards, 0)
        Me.Controls.SetChildIndex(Me.FsButton2, 0)
        Me.Controls.SetChildIndex(Me.btnJournalBackColour, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.btnJournalTextColour, 0)
        Me.Controls.SetChildIndex(Me.Label16, 0)
        Me.Controls.SetChildIndex(Me.btnJournalSelectColour, 0)
        Me.Controls.SetChildIndex(Me.Label17, 0)
        Me.Controls.SetChildIndex(Me.chkApplyColour, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label229 As System.Windows.Forms.Label
    Friend WithEvents btnTableInuseItemsAdded As CustomControl.ColorPicker
    Friend WithEvents comKioskJournalFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label224 As System.Windows.Forms.Label
    Friend WithEvents Label126 As System.Windows.Forms.Label
    Friend WithEvents btnTextColour As CustomControl.ColorPicker
    Friend WithEvents Label114 As System.Windows.Forms.Label
    Friend WithEvents btnScreenColor As CustomControl.ColorPicker
    Friend WithEvents comReportFontName As CustomControl.FontCombo.FontComboBox
    Friend WithEvents Label109 As System.Windows.Forms.Label
    Friend WithEvents Label107 As System.Windows.Forms.Label
    Friend WithEvents btnTableHold As CustomControl.ColorPicker
    Friend WithEvents comSubTotalFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label105 As System.Windows.Forms.Label
    Friend WithEvents Label103 As System.Windows.Forms.Label
    Friend WithEvents txtJournalItemGap As CustomControl.InputBox
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents btnTableFlash As CustomControl.ColorPicker
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents btnTableInUse As CustomControl.ColorPicker
    Friend WithEvents Label77 As System.Windows.Forms.Label
    Friend WithEvents btnTableBillPrinted As CustomControl.ColorPicker
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents btnTableStored As CustomControl.ColorPicker
    Friend WithEvents Label75 As System.Windows.Forms.Label
    Friend WithEvents btnTableNotOpen As CustomControl.ColorPicker
    Friend WithEvents comKeyTextFontStyle As CustomControl.ComboBoxEx
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents comKeyTextFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents comKeyTextFontName As CustomControl.FontCombo.FontComboBox
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents comHeaderFontStyle As CustomControl.ComboBoxEx
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents comheaderFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents comHeaderFontName As CustomControl.FontCombo.FontComboBox
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents btnHeaderColour1 As CustomControl.ColorPicker
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents btnHeaderTextColour As CustomControl.ColorPicker
    Friend WithEvents comjournalFontStyle As CustomControl.ComboBoxEx
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents comJournalFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents comJournalFontName As CustomControl.FontCombo.FontComboBox
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents comFontStyle As CustomControl.ComboBoxEx
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents comFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents comFontName As CustomControl.FontCombo.FontComboBox
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents btnMsgColour2 As CustomControl.ColorPicker
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents btnMsgColour1 As CustomControl.ColorPicker
    Friend WithEvents comTheme As CustomControl.ComboBoxEx
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents btnButtonTextColour As CustomControl.ColorPicker
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents btnButtonColour As CustomControl.ColorPicker
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents FsButton1 As CustomControl.fsButton
    Friend WithEvents chkApplyToAllKeyboards As System.Windows.Forms.CheckBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents comKeyGap As CustomControl.ComboBoxEx
    Friend WithEvents FsButton2 As CustomControl.fsButton
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents btnJournalTextColour As CustomControl.ColorPicker
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnJournalBackColour As CustomControl.ColorPicker
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnJournalSelectColour As CustomControl.ColorPicker
    Friend WithEvents chkApplyColour As System.Windows.Forms.CheckBox
End Class
