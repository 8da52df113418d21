<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestDrawer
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtDataValue = New System.Windows.Forms.TextBox()
        Me.chkDrawer1 = New System.Windows.Forms.CheckBox()
        Me.chkDrawer2 = New System.Windows.Forms.CheckBox()
        Me.txtDataHex = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtDrawer1Stat = New System.Windows.Forms.TextBox()
        Me.txtDrawer2Stat = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblStat = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.chkDrawer3 = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtDrawer3Stat = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.chkResetDrawerValueIsReadFromOutput = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.chkUseInpout32Driver = New System.Windows.Forms.CheckBox()
        Me.lblInitStat = New System.Windows.Forms.Label()
        Me.btnFindStatus = New CustomControl.fsButton()
        Me.txtValueToSendBeforeStatus = New CustomControl.InputBox()
        Me.txtDelay = New CustomControl.InputBox()
        Me.BitDrawer3Value = New CustomControl.BitSelector()
        Me.txtOpenDrawer3Value = New CustomControl.InputBox()
        Me.BitDrawer3ClosedValue = New CustomControl.BitSelector()
        Me.txtDrawer3OutputAddress = New CustomControl.InputBox()
        Me.txtDrawer2OutputAddress = New CustomControl.InputBox()
        Me.btnPrev = New CustomControl.fsButton()
        Me.btnNext = New CustomControl.fsButton()
        Me.btnDebug = New CustomControl.fsButton()
        Me.BitDrawer2ClosedValue = New CustomControl.BitSelector()
        Me.BitDrawer1ClosedValue = New CustomControl.BitSelector()
        Me.BitReturnData = New CustomControl.BitSelector()
        Me.BitCloseDrawerValue = New CustomControl.BitSelector()
        Me.BitDrawer2Value = New CustomControl.BitSelector()
        Me.BitDrawer1Value = New CustomControl.BitSelector()
        Me.txtDrawerInputAddress = New CustomControl.InputBox()
        Me.txtDrawer1OutputAddress = New CustomControl.InputBox()
        Me.txtCloseDrawerValue = New CustomControl.InputBox()
        Me.comTillModel = New CustomControl.ComboBoxEx()
        Me.btnTest = New CustomControl.fsButton()
        Me.txtOpenDrawer2Value = New CustomControl.InputBox()
        Me.txtOpenDrawer1Value = New CustomControl.InputBox()
        Me.btnTestAll = New CustomControl.fsButton()
        Me.comWinBond = New CustomControl.ComboBoxEx()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.chkReadStatus = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(14, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(175, 23)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Till Model:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(14, 77)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(175, 22)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Open Drawer1 Value:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(14, 112)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(175, 22)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Open Drawer2 Value:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(14, 176)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(175, 22)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Reset Drawer Value:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(10, 390)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(178, 22)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Drawer 1 Output Address:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(10, 468)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(178, 22)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Drawer Input Address:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(12, 550)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(216, 22)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "Data Value:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDataValue
        '
        Me.txtDataValue.Location = New System.Drawing.Point(234, 550)
        Me.txtDataValue.Name = "txtDataValue"
        Me.txtDataValue.Size = New System.Drawing.Size(136, 22)
        Me.txtDataValue.TabIndex = 22
        '
        'chkDrawer1
        '
        Me.chkDrawer1.AutoSize = True
        Me.chkDrawer1.Location = New System.Drawing.Point(300, 394)
        Me.chkDrawer1.Name = "chkDrawer1"
        Me.chkDrawer1.Size = New System.Drawing.Size(76, 20)
        Me.chkDrawer1.TabIndex = 23
        Me.chkDrawer1.Text = "Drawer1"
        Me.chkDrawer1.UseVisualStyleBackColor = True
        '
        'chkDrawer2
        '
        Me.chkDrawer2.AutoSize = True
        Me.chkDrawer2.Location = New System.Drawing.Point(300, 420)
        Me.chkDrawer2.Name = "chkDrawer2"
        Me.chkDrawer2.Size = New System.Drawing.Size(76, 20)
        Me.chkDrawer2.TabIndex = 24
        Me.chkDrawer2.Text = "Drawer2"
        Me.chkDrawer2.UseVisualStyleBackColor = True
        '
        'txtDataHex
        '
        Me.txtDataHex.Location = New System.Drawing.Point(234, 578)
        Me.txtDataHex.Name = "txtDataHex"
        Me.txtDataHex.Size = New System.Drawing.Size(136, 22)
        Me.txtDataHex.TabIndex = 26
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(12, 578)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(216, 22)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "Data HEX:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(12, 606)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(89, 26)
        Me.Label10.TabIndex = 27
        Me.Label10.Text = "Data Binary:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(15, 269)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(175, 22)
        Me.Label5.TabIndex = 36
        Me.Label5.Text = "Closed Drawer2 Value:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(13, 208)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(175, 22)
        Me.Label11.TabIndex = 34
        Me.Label11.Text = "Closed Drawer1 Value:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDrawer1Stat
        '
        Me.txtDrawer1Stat.Location = New System.Drawing.Point(517, 522)
        Me.txtDrawer1Stat.Name = "txtDrawer1Stat"
        Me.txtDrawer1Stat.Size = New System.Drawing.Size(99, 22)
        Me.txtDrawer1Stat.TabIndex = 40
        '
        'txtDrawer2Stat
        '
        Me.txtDrawer2Stat.Location = New System.Drawing.Point(517, 550)
        Me.txtDrawer2Stat.Name = "txtDrawer2Stat"
        Me.txtDrawer2Stat.Size = New System.Drawing.Size(99, 22)
        Me.txtDrawer2Stat.TabIndex = 41
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(401, 522)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(113, 22)
        Me.Label12.TabIndex = 42
        Me.Label12.Text = "Drawer1 Closed:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(401, 550)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(110, 22)
        Me.Label13.TabIndex = 43
        Me.Label13.Text = "Drawer2 Closed:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblStat
        '
        Me.lblStat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStat.Location = New System.Drawing.Point(454, 638)
        Me.lblStat.Name = "lblStat"
        Me.lblStat.Size = New System.Drawing.Size(239, 32)
        Me.lblStat.TabIndex = 45
        Me.lblStat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(10, 416)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(178, 22)
        Me.Label14.TabIndex = 49
        Me.Label14.Text = "Drawer 2 Output Address:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(11, 442)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(178, 22)
        Me.Label15.TabIndex = 51
        Me.Label15.Text = "Drawer 3 Output Address:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkDrawer3
        '
        Me.chkDrawer3.AutoSize = True
        Me.chkDrawer3.Location = New System.Drawing.Point(300, 446)
        Me.chkDrawer3.Name = "chkDrawer3"
        Me.chkDrawer3.Size = New System.Drawing.Size(76, 20)
        Me.chkDrawer3.TabIndex = 53
        Me.chkDrawer3.Text = "Drawer3"
        Me.chkDrawer3.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(401, 578)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(110, 22)
        Me.Label16.TabIndex = 55
        Me.Label16.Text = "Drawer3 Closed:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDrawer3Stat
        '
        Me.txtDrawer3Stat.Location = New System.Drawing.Point(517, 578)
        Me.txtDrawer3Stat.Name = "txtDrawer3Stat"
        Me.txtDrawer3Stat.Size = New System.Drawing.Size(99, 22)
        Me.txtDrawer3Stat.TabIndex = 54
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(15, 330)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(175, 22)
        Me.Label17.TabIndex = 56
        Me.Label17.Text = "Closed Drawer3 Value:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(14, 143)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(175, 22)
        Me.Label18.TabIndex = 59
        Me.Label18.Text = "Open Drawer3 Value:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkResetDrawerValueIsReadFromOutput
        '
        Me.chkResetDrawerValueIsReadFromOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkResetDrawerValueIsReadFromOutput.AutoSize = True
        Me.chkResetDrawerValueIsReadFromOutput.Location = New System.Drawing.Point(386, 420)
        Me.chkResetDrawerValueIsReadFromOutput.Name = "chkResetDrawerValueIsReadFromOutput"
        Me.chkResetDrawerValueIsReadFromOutput.Size = New System.Drawing.Size(271, 20)
        Me.chkResetDrawerValueIsReadFromOutput.TabIndex = 62
        Me.chkResetDrawerValueIsReadFromOutput.Text = "Reset Drawer Value Is Read From Output"
        Me.chkResetDrawerValueIsReadFromOutput.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(12, 494)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(176, 22)
        Me.Label19.TabIndex = 63
        Me.Label19.Text = "Delay:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(12, 523)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(216, 22)
        Me.Label20.TabIndex = 65
        Me.Label20.Text = "Value To Send Before Status:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkUseInpout32Driver
        '
        Me.chkUseInpout32Driver.AutoSize = True
        Me.chkUseInpout32Driver.Location = New System.Drawing.Point(386, 394)
        Me.chkUseInpout32Driver.Name = "chkUseInpout32Driver"
        Me.chkUseInpout32Driver.Size = New System.Drawing.Size(137, 20)
        Me.chkUseInpout32Driver.TabIndex = 68
        Me.chkUseInpout32Driver.Text = "UseInpout32Driver"
        Me.chkUseInpout32Driver.UseVisualStyleBackColor = True
        '
        'lblInitStat
        '
        Me.lblInitStat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInitStat.Location = New System.Drawing.Point(300, 469)
        Me.lblInitStat.Name = "lblInitStat"
        Me.lblInitStat.Size = New System.Drawing.Size(488, 47)
        Me.lblInitStat.TabIndex = 69
        Me.lblInitStat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnFindStatus
        '
        Me.btnFindStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnFindStatus.BackColor = System.Drawing.Color.Transparent
        Me.btnFindStatus.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnFindStatus.Location = New System.Drawing.Point(294, 638)
        Me.btnFindStatus.Name = "btnFindStatus"
        Me.btnFindStatus.Size = New System.Drawing.Size(83, 33)
        Me.btnFindStatus.TabIndex = 67
        Me.btnFindStatus.Text = "Find Status"
        Me.btnFindStatus.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'txtValueToSendBeforeStatus
        '
        Me.txtValueToSendBeforeStatus.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtValueToSendBeforeStatus.ClearIsBackSpace = False
        Me.txtValueToSendBeforeStatus.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtValueToSendBeforeStatus.Location = New System.Drawing.Point(234, 523)
        Me.txtValueToSendBeforeStatus.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtValueToSendBeforeStatus.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.txtValueToSendBeforeStatus.Name = "txtValueToSendBeforeStatus"
        Me.txtValueToSendBeforeStatus.PopUpTitle = ""
        Me.txtValueToSendBeforeStatus.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtValueToSendBeforeStatus.Size = New System.Drawing.Size(136, 22)
        Me.txtValueToSendBeforeStatus.TabIndex = 66
        '
        'txtDelay
        '
        Me.txtDelay.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDelay.ClearIsBackSpace = False
        Me.txtDelay.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDelay.Location = New System.Drawing.Point(196, 494)
        Me.txtDelay.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDelay.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.txtDelay.Name = "txtDelay"
        Me.txtDelay.PopUpTitle = ""
        Me.txtDelay.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDelay.Size = New System.Drawing.Size(96, 22)
        Me.txtDelay.TabIndex = 64
        '
        'BitDrawer3Value
        '
        Me.BitDrawer3Value.BackColor = System.Drawing.Color.Transparent
        Me.BitDrawer3Value.Location = New System.Drawing.Point(300, 144)
        Me.BitDrawer3Value.Name = "BitDrawer3Value"
        Me.BitDrawer3Value.Size = New System.Drawing.Size(277, 26)
        Me.BitDrawer3Value.TabIndex = 61
        Me.BitDrawer3Value.Text = "BitSelector2"
        Me.BitDrawer3Value.TitleWidth = 60
        Me.BitDrawer3Value.Value = 0
        Me.BitDrawer3Value.ViewType = CustomControl.BitSelector.eViewType.Check
        '
        'txtOpenDrawer3Value
        '
        Me.txtOpenDrawer3Value.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOpenDrawer3Value.ClearIsBackSpace = False
        Me.txtOpenDrawer3Value.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOpenDrawer3Value.Location = New System.Drawing.Point(195, 144)
        Me.txtOpenDrawer3Value.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtOpenDrawer3Value.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.txtOpenDrawer3Value.Name = "txtOpenDrawer3Value"
        Me.txtOpenDrawer3Value.PopUpTitle = ""
        Me.txtOpenDrawer3Value.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtOpenDrawer3Value.Size = New System.Drawing.Size(92, 21)
        Me.txtOpenDrawer3Value.TabIndex = 60
        '
        'BitDrawer3ClosedValue
        '
        Me.BitDrawer3ClosedValue.BackColor = System.Drawing.Color.Transparent
        Me.BitDrawer3ClosedValue.Location = New System.Drawing.Point(196, 330)
        Me.BitDrawer3ClosedValue.Name = "BitDrawer3ClosedValue"
        Me.BitDrawer3ClosedValue.Size = New System.Drawing.Size(381, 55)
        Me.BitDrawer3ClosedValue.TabIndex = 58
        Me.BitDrawer3ClosedValue.Text = "BitSelector2"
        Me.BitDrawer3ClosedValue.TitleWidth = 60
        Me.BitDrawer3ClosedValue.Value = 0
        Me.BitDrawer3ClosedValue.ViewType = CustomControl.BitSelector.eViewType.Spin
        '
        'txtDrawer3OutputAddress
        '
        Me.txtDrawer3OutputAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDrawer3OutputAddress.ClearIsBackSpace = False
        Me.txtDrawer3OutputAddress.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDrawer3OutputAddress.Location = New System.Drawing.Point(196, 442)
        Me.txtDrawer3OutputAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDrawer3OutputAddress.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.txtDrawer3OutputAddress.Name = "txtDrawer3OutputAddress"
        Me.txtDrawer3OutputAddress.PopUpTitle = ""
        Me.txtDrawer3OutputAddress.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDrawer3OutputAddress.Size = New System.Drawing.Size(95, 22)
        Me.txtDrawer3OutputAddress.TabIndex = 52
        '
        'txtDrawer2OutputAddress
        '
        Me.txtDrawer2OutputAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDrawer2OutputAddress.ClearIsBackSpace = False
        Me.txtDrawer2OutputAddress.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDrawer2OutputAddress.Location = New System.Drawing.Point(196, 416)
        Me.txtDrawer2OutputAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDrawer2OutputAddress.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.txtDrawer2OutputAddress.Name = "txtDrawer2OutputAddress"
        Me.txtDrawer2OutputAddress.PopUpTitle = ""
        Me.txtDrawer2OutputAddress.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDrawer2OutputAddress.Size = New System.Drawing.Size(95, 22)
        Me.txtDrawer2OutputAddress.TabIndex = 50
        '
        'btnPrev
        '
        Me.btnPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrev.BackColor = System.Drawing.Color.Transparent
        Me.btnPrev.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnPrev.Location = New System.Drawing.Point(154, 638)
        Me.btnPrev.Name = "btnPrev"
        Me.btnPrev.Size = New System.Drawing.Size(65, 33)
        Me.btnPrev.TabIndex = 48
        Me.btnPrev.Text = "Prev"
        Me.btnPrev.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnNext
        '
        Me.btnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNext.BackColor = System.Drawing.Color.Transparent
        Me.btnNext.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnNext.Location = New System.Drawing.Point(223, 638)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(65, 33)
        Me.btnNext.TabIndex = 47
        Me.btnNext.Text = "Next"
        Me.btnNext.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnDebug
        '
        Me.btnDebug.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDebug.BackColor = System.Drawing.Color.Transparent
        Me.btnDebug.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnDebug.Location = New System.Drawing.Point(85, 638)
        Me.btnDebug.Name = "btnDebug"
        Me.btnDebug.Size = New System.Drawing.Size(65, 33)
        Me.btnDebug.TabIndex = 44
        Me.btnDebug.Text = "Debug"
        Me.btnDebug.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'BitDrawer2ClosedValue
        '
        Me.BitDrawer2ClosedValue.BackColor = System.Drawing.Color.Transparent
        Me.BitDrawer2ClosedValue.Location = New System.Drawing.Point(196, 269)
        Me.BitDrawer2ClosedValue.Name = "BitDrawer2ClosedValue"
        Me.BitDrawer2ClosedValue.Size = New System.Drawing.Size(381, 55)
        Me.BitDrawer2ClosedValue.TabIndex = 39
        Me.BitDrawer2ClosedValue.Text = "BitSelector2"
        Me.BitDrawer2ClosedValue.TitleWidth = 60
        Me.BitDrawer2ClosedValue.Value = 0
        Me.BitDrawer2ClosedValue.ViewType = CustomControl.BitSelector.eViewType.Spin
        '
        'BitDrawer1ClosedValue
        '
        Me.BitDrawer1ClosedValue.BackColor = System.Drawing.Color.Transparent
        Me.BitDrawer1ClosedValue.Location = New System.Drawing.Point(196, 208)
        Me.BitDrawer1ClosedValue.Name = "BitDrawer1ClosedValue"
        Me.BitDrawer1ClosedValue.Size = New System.Drawing.Size(381, 55)
        Me.BitDrawer1ClosedValue.TabIndex = 38
        Me.BitDrawer1ClosedValue.Text = "BitSelector1"
        Me.BitDrawer1ClosedValue.TitleWidth = 60
        Me.BitDrawer1ClosedValue.Value = 0
        Me.BitDrawer1ClosedValue.ViewType = CustomControl.BitSelector.eViewType.Spin
        '
        'BitReturnData
        '
        Me.BitReturnData.BackColor = System.Drawing.Color.Transparent
        Me.BitReturnData.Location = New System.Drawing.Point(107, 606)
        Me.BitReturnData.Name = "BitReturnData"
        Me.BitReturnData.Size = New System.Drawing.Size(270, 26)
        Me.BitReturnData.TabIndex = 33
        Me.BitReturnData.Text = "BitSelector2"
        Me.BitReturnData.TitleWidth = 0
        Me.BitReturnData.Value = 0
        Me.BitReturnData.ViewType = CustomControl.BitSelector.eViewType.Check
        '
        'BitCloseDrawerValue
        '
        Me.BitCloseDrawerValue.BackColor = System.Drawing.Color.Transparent
        Me.BitCloseDrawerValue.Location = New System.Drawing.Point(300, 176)
        Me.BitCloseDrawerValue.Name = "BitCloseDrawerValue"
        Me.BitCloseDrawerValue.Size = New System.Drawing.Size(277, 26)
        Me.BitCloseDrawerValue.TabIndex = 31
        Me.BitCloseDrawerValue.Text = "BitSelector2"
        Me.BitCloseDrawerValue.TitleWidth = 60
        Me.BitCloseDrawerValue.Value = 0
        Me.BitCloseDrawerValue.ViewType = CustomControl.BitSelector.eViewType.Check
        '
        'BitDrawer2Value
        '
        Me.BitDrawer2Value.BackColor = System.Drawing.Color.Transparent
        Me.BitDrawer2Value.Location = New System.Drawing.Point(300, 112)
        Me.BitDrawer2Value.Name = "BitDrawer2Value"
        Me.BitDrawer2Value.Size = New System.Drawing.Size(277, 26)
        Me.BitDrawer2Value.TabIndex = 30
        Me.BitDrawer2Value.Text = "BitSelector2"
        Me.BitDrawer2Value.TitleWidth = 60
        Me.BitDrawer2Value.Value = 0
        Me.BitDrawer2Value.ViewType = CustomControl.BitSelector.eViewType.Check
        '
        'BitDrawer1Value
        '
        Me.BitDrawer1Value.BackColor = System.Drawing.Color.Transparent
        Me.BitDrawer1Value.Location = New System.Drawing.Point(300, 80)
        Me.BitDrawer1Value.Name = "BitDrawer1Value"
        Me.BitDrawer1Value.Size = New System.Drawing.Size(277, 27)
        Me.BitDrawer1Value.TabIndex = 29
        Me.BitDrawer1Value.Text = "BitSelector1"
        Me.BitDrawer1Value.TitleWidth = 0
        Me.BitDrawer1Value.Value = 0
        Me.BitDrawer1Value.ViewType = CustomControl.BitSelector.eViewType.Check
        '
        'txtDrawerInputAddress
        '
        Me.txtDrawerInputAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDrawerInputAddress.ClearIsBackSpace = False
        Me.txtDrawerInputAddress.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDrawerInputAddress.Location = New System.Drawing.Point(196, 468)
        Me.txtDrawerInputAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDrawerInputAddress.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.txtDrawerInputAddress.Name = "txtDrawerInputAddress"
        Me.txtDrawerInputAddress.PopUpTitle = ""
        Me.txtDrawerInputAddress.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDrawerInputAddress.Size = New System.Drawing.Size(96, 22)
        Me.txtDrawerInputAddress.TabIndex = 20
        '
        'txtDrawer1OutputAddress
        '
        Me.txtDrawer1OutputAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDrawer1OutputAddress.ClearIsBackSpace = False
        Me.txtDrawer1OutputAddress.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDrawer1OutputAddress.Location = New System.Drawing.Point(196, 390)
        Me.txtDrawer1OutputAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDrawer1OutputAddress.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.txtDrawer1OutputAddress.Name = "txtDrawer1OutputAddress"
        Me.txtDrawer1OutputAddress.PopUpTitle = ""
        Me.txtDrawer1OutputAddress.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDrawer1OutputAddress.Size = New System.Drawing.Size(95, 22)
        Me.txtDrawer1OutputAddress.TabIndex = 18
        '
        'txtCloseDrawerValue
        '
        Me.txtCloseDrawerValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCloseDrawerValue.ClearIsBackSpace = False
        Me.txtCloseDrawerValue.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCloseDrawerValue.Location = New System.Drawing.Point(195, 176)
        Me.txtCloseDrawerValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtCloseDrawerValue.Margin = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.txtCloseDrawerValue.Name = "txtCloseDrawerValue"
        Me.txtCloseDrawerValue.PopUpTitle = ""
        Me.txtCloseDrawerValue.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtCloseDrawerValue.Size = New System.Drawing.Size(92, 22)
        Me.txtCloseDrawerValue.TabIndex = 14
        '
        'comTillModel
        '
        Me.comTillModel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTillModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTillModel.FormattingEnabled = True
        Me.comTillModel.Location = New System.Drawing.Point(195, 48)
        Me.comTillModel.Name = "comTillModel"
        Me.comTillModel.Size = New System.Drawing.Size(242, 23)
        Me.comTillModel.TabIndex = 6
        '
        'btnTest
        '
        Me.btnTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnTest.BackColor = System.Drawing.Color.Transparent
        Me.btnTest.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnTest.Location = New System.Drawing.Point(14, 638)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(65, 33)
        Me.btnTest.TabIndex = 8
        Me.btnTest.Text = "Test"
        Me.btnTest.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'txtOpenDrawer2Value
        '
        Me.txtOpenDrawer2Value.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOpenDrawer2Value.ClearIsBackSpace = False
        Me.txtOpenDrawer2Value.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOpenDrawer2Value.Location = New System.Drawing.Point(195, 113)
        Me.txtOpenDrawer2Value.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtOpenDrawer2Value.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.txtOpenDrawer2Value.Name = "txtOpenDrawer2Value"
        Me.txtOpenDrawer2Value.PopUpTitle = ""
        Me.txtOpenDrawer2Value.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtOpenDrawer2Value.Size = New System.Drawing.Size(92, 21)
        Me.txtOpenDrawer2Value.TabIndex = 12
        '
        'txtOpenDrawer1Value
        '
        Me.txtOpenDrawer1Value.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOpenDrawer1Value.ClearIsBackSpace = False
        Me.txtOpenDrawer1Value.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOpenDrawer1Value.Location = New System.Drawing.Point(195, 80)
        Me.txtOpenDrawer1Value.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtOpenDrawer1Value.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.txtOpenDrawer1Value.Name = "txtOpenDrawer1Value"
        Me.txtOpenDrawer1Value.PopUpTitle = ""
        Me.txtOpenDrawer1Value.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtOpenDrawer1Value.Size = New System.Drawing.Size(92, 19)
        Me.txtOpenDrawer1Value.TabIndex = 10
        '
        'btnTestAll
        '
        Me.btnTestAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnTestAll.BackColor = System.Drawing.Color.Transparent
        Me.btnTestAll.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnTestAll.Location = New System.Drawing.Point(383, 638)
        Me.btnTestAll.Name = "btnTestAll"
        Me.btnTestAll.Size = New System.Drawing.Size(65, 33)
        Me.btnTestAll.TabIndex = 70
        Me.btnTestAll.Text = "Test All"
        Me.btnTestAll.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'comWinBond
        '
        Me.comWinBond.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comWinBond.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comWinBond.FormattingEnabled = True
        Me.comWinBond.Location = New System.Drawing.Point(517, 606)
        Me.comWinBond.Name = "comWinBond"
        Me.comWinBond.Size = New System.Drawing.Size(105, 23)
        Me.comWinBond.TabIndex = 71
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(401, 608)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(110, 22)
        Me.Label21.TabIndex = 72
        Me.Label21.Text = "WinBond:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkReadStatus
        '
        Me.chkReadStatus.AutoSize = True
        Me.chkReadStatus.Location = New System.Drawing.Point(386, 444)
        Me.chkReadStatus.Name = "chkReadStatus"
        Me.chkReadStatus.Size = New System.Drawing.Size(100, 20)
        Me.chkReadStatus.TabIndex = 73
        Me.chkReadStatus.Text = "Read Status"
        Me.chkReadStatus.UseVisualStyleBackColor = True
        '
        'frmTestDrawer
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(803, 681)
        Me.Controls.Add(Me.chkReadStatus)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.comWinBond)
        Me.Controls.Add(Me.btnTestAll)
        Me.Controls.Add(Me.lblInitStat)
        Me.Controls.Add(Me.chkUseInpout32Driver)
        Me.Controls.Add(Me.btnFindStatus)
        Me.Controls.Add(Me.txtValueToSendBeforeStatus)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.txtDelay)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.chkResetDrawerValueIsReadFromOutput)
        Me.Controls.Add(Me.BitDrawer3Value)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.txtOpenDrawer3Value)
        Me.Controls.Add(Me.BitDrawer3ClosedValue)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.txtDrawer3Stat)
        Me.Controls.Add(Me.chkDrawer3)
        Me.Controls.Add(Me.txtDrawer3OutputAddress)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.txtDrawer2OutputAddress)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.btnPrev)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.lblStat)
        Me.Controls.Add(Me.btnDebug)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtDrawer2Stat)
        Me.Controls.Add(Me.txtDrawer1Stat)
        Me.Controls.Add(Me.BitDrawer2ClosedValue)
        Me.Controls.Add(Me.BitDrawer1ClosedValue)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.BitReturnData)
        Me.Controls.Add(Me.BitCloseDrawerValue)
        Me.Controls.Add(Me.BitDrawer2Value)
        Me.Controls.Add(Me.BitDrawer1Value)
        Me.Controls.Add(Me.chkDrawer2)
        Me.Controls.Add(Me.chkDrawer1)
        Me.Controls.Add(Me.txtDrawerInputAddress)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtDrawer1OutputAddress)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtDataHex)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtDataValue)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtCloseDrawerValue)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comTillModel)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.txtOpenDrawer2Value)
        Me.Controls.Add(Me.txtOpenDrawer1Value)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmTestDrawer"
        Me.Title = "Test Drawer"
        Me.WantExitButton = False
        Me.Controls.SetChildIndex(Me.txtOpenDrawer1Value, 0)
        Me.Controls.SetChildIndex(Me.txtOpenDrawer2Value, 0)
        Me.Controls.SetChildIndex(Me.btnTest, 0)
        Me.Controls.SetChildIndex(Me.comTillModel, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtCloseDrawerValue, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.txtDataValue, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.Label9, 0)
        Me.Controls.SetChildIndex(Me.txtDataHex, 0)
        Me.Controls.SetChildIndex(Me.Label10, 0)
        Me.Controls.SetChildIndex(Me.txtDrawer1OutputAddress, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDrawerInputAddress, 0)
        Me.Controls.SetChildIndex(Me.chkDrawer1, 0)
        Me.Controls.SetChildIndex(Me.chkDrawer2, 0)
        Me.Controls.SetChildIndex(Me.BitDrawer1Value, 0)
        Me.Controls.SetChildIndex(Me.BitDrawer2Value, 0)
        Me.Controls.SetChildIndex(Me.BitCloseDrawerValue, 0)
        Me.Controls.SetChildIndex(Me.BitReturnData, 0)
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.BitDrawer1ClosedValue, 0)
        Me.Controls.SetChildIndex(Me.BitDrawer2ClosedValue, 0)
        Me.Controls.SetChildIndex(Me.txtDrawer1Stat, 0)
        Me.Controls.SetChildIndex(Me.txtDrawer2Stat, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.Label13, 0)
        Me.Controls.SetChildIndex(Me.btnDebug, 0)
        Me.Controls.SetChildIndex(Me.lblStat, 0)
        Me.Controls.SetChildIndex(Me.btnNext, 0)
        Me.Controls.SetChildIndex(Me.btnPrev, 0)
        Me.Controls.SetChildIndex(Me.Label14, 0)
        Me.Controls.SetChildIndex(Me.txtDrawer2OutputAddress, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtDrawer3OutputAddress, 0)
        Me.Controls.SetChildIndex(Me.chkDrawer3, 0)
        Me.Controls.SetChildIndex(Me.txtDrawer3Stat, 0)
        Me.Controls.SetChildIndex(Me.Label16, 0)
        Me.Controls.SetChildIndex(Me.Label17, 0)
        Me.Controls.SetChildIndex(Me.BitDrawer3ClosedValue, 0)
        Me.Controls.SetChildIndex(Me.txtOpenDrawer3Value, 0)
        Me.Controls.SetChildIndex(Me.Label18, 0)
        Me.Controls.SetChildIndex(Me.BitDrawer3Value, 0)
        Me.Controls.SetChildIndex(Me.chkResetDrawerValueIsReadFromOutput, 0)
        Me.Controls.SetChildIndex(Me.Label19, 0)
        Me.Controls.SetChildIndex(Me.txtDelay, 0)
        Me.Controls.SetChildIndex(Me.Label20, 0)
        Me.Controls.SetChildIndex(Me.txtValueToSendBeforeStatus, 0)
        Me.Controls.SetChildIndex(Me.btnFindStatus, 0)
        Me.Controls.SetChildIndex(Me.chkUseInpout32Driver, 0)
        Me.Controls.SetChildIndex(Me.lblInitStat, 0)
        Me.Controls.SetChildIndex(Me.btnTestAll, 0)
        Me.Controls.SetChildIndex(Me.comWinBond, 0)
        Me.Controls.SetChildIndex(Me.Label21, 0)
        Me.Controls.SetChildIndex(Me.chkReadStatus, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents comTillModel As CustomControl.ComboBoxEx
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnTest As CustomControl.fsButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCloseDrawerValue As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDrawer1OutputAddress As CustomControl.InputBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtDrawerInputAddress As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtDataValue As System.Windows.Forms.TextBox
    Friend WithEvents chkDrawer1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkDrawer2 As System.Windows.Forms.CheckBox
    Friend WithEvents txtDataHex As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtOpenDrawer2Value As CustomControl.InputBox
    Friend WithEvents txtOpenDrawer1Value As CustomControl.InputBox
    Friend WithEvents BitDrawer1Value As CustomControl.BitSelector
    Friend WithEvents BitDrawer2Value As CustomControl.BitSelector
    Friend WithEvents BitCloseDrawerValue As CustomControl.BitSelector
    Friend WithEvents BitReturnData As CustomControl.BitSelector
    Friend WithEvents BitDrawer2ClosedValue As CustomControl.BitSelector
    Friend WithEvents BitDrawer1ClosedValue As CustomControl.BitSelector
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtDrawer1Stat As System.Windows.Forms.TextBox
    Friend WithEvents txtDrawer2Stat As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents btnDebug As CustomControl.fsButton
    Friend WithEvents lblStat As System.Windows.Forms.Label
    Friend WithEvents btnNext As CustomControl.fsButton
    Friend WithEvents btnPrev As CustomControl.fsButton
    Friend WithEvents txtDrawer2OutputAddress As CustomControl.InputBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtDrawer3OutputAddress As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents chkDrawer3 As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtDrawer3Stat As System.Windows.Forms.TextBox
    Friend WithEvents BitDrawer3ClosedValue As CustomControl.BitSelector
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents BitDrawer3Value As CustomControl.BitSelector
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtOpenDrawer3Value As CustomControl.InputBox
    Friend WithEvents chkResetDrawerValueIsReadFromOutput As System.Windows.Forms.CheckBox
    Friend WithEvents txtDelay As CustomControl.InputBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtValueToSendBeforeStatus As CustomControl.InputBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents btnFindStatus As CustomControl.fsButton
    Friend WithEvents chkUseInpout32Driver As System.Windows.Forms.CheckBox
    Friend WithEvents lblInitStat As System.Windows.Forms.Label
    Friend WithEvents btnTestAll As CustomControl.fsButton
    Friend WithEvents comWinBond As CustomControl.ComboBoxEx
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents chkReadStatus As System.Windows.Forms.CheckBox
End Class
