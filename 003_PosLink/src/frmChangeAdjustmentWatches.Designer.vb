<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeAdjustmentWatch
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
        Me.lblRewardMinVal = New System.Windows.Forms.Label()
        Me.lblRewardMaxVal = New System.Windows.Forms.Label()
        Me.lblRewardValue = New System.Windows.Forms.Label()
        Me.comRewardMethod = New CustomControl.ComboBoxEx()
        Me.lblRewardMethod = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblNoOfItems = New System.Windows.Forms.Label()
        Me.comReqLevel = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comAdjGroup = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAdjID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.txtNoOfItems = New CustomControl.InputBox()
        Me.txtReqSubTotalMin = New CustomControl.InputBox()
        Me.txtReqSubTotalMax = New CustomControl.InputBox()
        Me.txtRewardValue = New CustomControl.InputBox()
        Me.txtRewardMinValue = New CustomControl.InputBox()
        Me.txtRewardMaxValue = New CustomControl.InputBox()
        Me.txtChargeDifference = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblRewardMinVal
        '
        Me.lblRewardMinVal.BackColor = System.Drawing.Color.Transparent
        Me.lblRewardMinVal.Location = New System.Drawing.Point(23, 274)
        Me.lblRewardMinVal.Name = "lblRewardMinVal"
        Me.lblRewardMinVal.Size = New System.Drawing.Size(151, 22)
        Me.lblRewardMinVal.TabIndex = 66
        Me.lblRewardMinVal.Text = "Reward Min Value:"
        Me.lblRewardMinVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRewardMaxVal
        '
        Me.lblRewardMaxVal.BackColor = System.Drawing.Color.Transparent
        Me.lblRewardMaxVal.Location = New System.Drawing.Point(18, 296)
        Me.lblRewardMaxVal.Name = "lblRewardMaxVal"
        Me.lblRewardMaxVal.Size = New System.Drawing.Size(156, 22)
        Me.lblRewardMaxVal.TabIndex = 64
        Me.lblRewardMaxVal.Text = "Reward Max Value:"
        Me.lblRewardMaxVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRewardValue
        '
        Me.lblRewardValue.BackColor = System.Drawing.Color.Transparent
        Me.lblRewardValue.Location = New System.Drawing.Point(21, 252)
        Me.lblRewardValue.Name = "lblRewardValue"
        Me.lblRewardValue.Size = New System.Drawing.Size(153, 22)
        Me.lblRewardValue.TabIndex = 62
        Me.lblRewardValue.Text = "Reward Value:"
        Me.lblRewardValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comRewardMethod
        '
        Me.comRewardMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRewardMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRewardMethod.FormattingEnabled = True
        Me.comRewardMethod.Location = New System.Drawing.Point(180, 229)
        Me.comRewardMethod.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comRewardMethod.Name = "comRewardMethod"
        Me.comRewardMethod.SelectedItemData = Nothing
        Me.comRewardMethod.SelectedItemData2 = Nothing
        Me.comRewardMethod.Size = New System.Drawing.Size(282, 22)
        Me.comRewardMethod.TabIndex = 61
        '
        'lblRewardMethod
        '
        Me.lblRewardMethod.BackColor = System.Drawing.Color.Transparent
        Me.lblRewardMethod.Location = New System.Drawing.Point(25, 231)
        Me.lblRewardMethod.Name = "lblRewardMethod"
        Me.lblRewardMethod.Size = New System.Drawing.Size(149, 17)
        Me.lblRewardMethod.TabIndex = 60
        Me.lblRewardMethod.Text = "Reward Method:"
        Me.lblRewardMethod.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(28, 168)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(146, 22)
        Me.Label7.TabIndex = 58
        Me.Label7.Text = "SubTotal Min:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(28, 190)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(146, 22)
        Me.Label6.TabIndex = 56
        Me.Label6.Text = "SubTotal Max:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblNoOfItems
        '
        Me.lblNoOfItems.BackColor = System.Drawing.Color.Transparent
        Me.lblNoOfItems.Location = New System.Drawing.Point(28, 146)
        Me.lblNoOfItems.Name = "lblNoOfItems"
        Me.lblNoOfItems.Size = New System.Drawing.Size(146, 22)
        Me.lblNoOfItems.TabIndex = 54
        Me.lblNoOfItems.Text = "Num Of Items:"
        Me.lblNoOfItems.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comReqLevel
        '
        Me.comReqLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comReqLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comReqLevel.FormattingEnabled = True
        Me.comReqLevel.Location = New System.Drawing.Point(180, 123)
        Me.comReqLevel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comReqLevel.Name = "comReqLevel"
        Me.comReqLevel.SelectedItemData = Nothing
        Me.comReqLevel.SelectedItemData2 = Nothing
        Me.comReqLevel.Size = New System.Drawing.Size(282, 22)
        Me.comReqLevel.TabIndex = 53
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(7, 123)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(167, 22)
        Me.Label4.TabIndex = 52
        Me.Label4.Text = "Requirement Method:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAdjGroup
        '
        Me.comAdjGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAdjGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAdjGroup.FormattingEnabled = True
        Me.comAdjGroup.Location = New System.Drawing.Point(145, 84)
        Me.comAdjGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comAdjGroup.Name = "comAdjGroup"
        Me.comAdjGroup.SelectedItemData = Nothing
        Me.comAdjGroup.SelectedItemData2 = Nothing
        Me.comAdjGroup.Size = New System.Drawing.Size(317, 22)
        Me.comAdjGroup.TabIndex = 51
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(40, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 17)
        Me.Label3.TabIndex = 50
        Me.Label3.Text = "Basket Group"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAdjID
        '
        Me.txtAdjID.AcceptsReturn = True
        Me.txtAdjID.Location = New System.Drawing.Point(145, 34)
        Me.txtAdjID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtAdjID.Name = "txtAdjID"
        Me.txtAdjID.ReadOnly = True
        Me.txtAdjID.Size = New System.Drawing.Size(102, 21)
        Me.txtAdjID.TabIndex = 49
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(40, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 17)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Adjustment No:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(45, 59)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(89, 17)
        Me.Label12.TabIndex = 47
        Me.Label12.Text = "Description:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.BeepDisabled = False
        Me.txtDescription.DallasFilterEnabled = False
        Me.txtDescription.DecimalPlaces = 0
        Me.txtDescription.Location = New System.Drawing.Point(145, 59)
        Me.txtDescription.MaxLength = 0
        Me.txtDescription.MultiLine = False
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDescription.PopupFontName = Nothing
        Me.txtDescription.PopupFontSize = 0!
        Me.txtDescription.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDescription.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupTheme = CustomControl.fsButton.Themes.Default
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.NotSet
        Me.txtDescription.Size = New System.Drawing.Size(258, 22)
        Me.txtDescription.SwipeCardFilterEnabled = False
        Me.txtDescription.TabIndex = 103
        Me.txtDescription.Title = ""
        Me.txtDescription.WantButton = True
        '
        'txtNoOfItems
        '
        Me.txtNoOfItems.BeepDisabled = False
        Me.txtNoOfItems.DallasFilterEnabled = False
        Me.txtNoOfItems.DecimalPlaces = 0
        Me.txtNoOfItems.Location = New System.Drawing.Point(180, 146)
        Me.txtNoOfItems.MaxLength = 0
        Me.txtNoOfItems.MultiLine = False
        Me.txtNoOfItems.Name = "txtNoOfItems"
        Me.txtNoOfItems.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtNoOfItems.PopupColour1 = System.Drawing.Color.Empty
        Me.txtNoOfItems.PopupColour2 = System.Drawing.Color.Empty
        Me.txtNoOfItems.PopupFontName = Nothing
        Me.txtNoOfItems.PopupFontSize = 0!
        Me.txtNoOfItems.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtNoOfItems.PopupForeColour = System.Drawing.Color.Empty
        Me.txtNoOfItems.PopupTheme = CustomControl.fsButton.Themes.Default
        Me.txtNoOfItems.PopupType = CustomControl.InputBox.MaskOptions.NumbersOnly
        Me.txtNoOfItems.Size = New System.Drawing.Size(102, 22)
        Me.txtNoOfItems.SwipeCardFilterEnabled = False
        Me.txtNoOfItems.TabIndex = 104
        Me.txtNoOfItems.Title = ""
        Me.txtNoOfItems.WantButton = True
        '
        'txtReqSubTotalMin
        '
        Me.txtReqSubTotalMin.BeepDisabled = False
        Me.txtReqSubTotalMin.DallasFilterEnabled = False
        Me.txtReqSubTotalMin.DecimalPlaces = 2
        Me.txtReqSubTotalMin.Location = New System.Drawing.Point(180, 168)
        Me.txtReqSubTotalMin.MaxLength = 0
        Me.txtReqSubTotalMin.MultiLine = False
        Me.txtReqSubTotalMin.Name = "txtReqSubTotalMin"
        Me.txtReqSubTotalMin.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtReqSubTotalMin.PopupColour1 = System.Drawing.Color.Empty
        Me.txtReqSubTotalMin.PopupColour2 = System.Drawing.Color.Empty
        Me.txtReqSubTotalMin.PopupFontName = Nothing
        Me.txtReqSubTotalMin.PopupFontSize = 0!
        Me.txtReqSubTotalMin.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtReqSubTotalMin.PopupForeColour = System.Drawing.Color.Empty
        Me.txtReqSubTotalMin.PopupTheme = CustomControl.fsButton.Themes.Default
        Me.txtReqSubTotalMin.PopupType = CustomControl.InputBox.MaskOptions.NumbersOnly
        Me.txtReqSubTotalMin.Size = New System.Drawing.Size(102, 22)
        Me.txtReqSubTotalMin.SwipeCardFilterEnabled = False
        Me.txtReqSubTotalMin.TabIndex = 105
        Me.txtReqSubTotalMin.Title = ""
        Me.txtReqSubTotalMin.WantButton = True
        '
        'txtReqSubTotalMax
        '
        Me.txtReqSubTotalMax.BeepDisabled = False
        Me.txtReqSubTotalMax.DallasFilterEnabled = False
        Me.txtReqSubTotalMax.DecimalPlaces = 2
        Me.txtReqSubTotalMax.Location = New System.Drawing.Point(180, 190)
        Me.txtReqSubTotalMax.MaxLength = 0
        Me.txtReqSubTotalMax.MultiLine = False
        Me.txtReqSubTotalMax.Name = "txtReqSubTotalMax"
        Me.txtReqSubTotalMax.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtReqSubTotalMax.PopupColour1 = System.Drawing.Color.Empty
        Me.txtReqSubTotalMax.PopupColour2 = System.Drawing.Color.Empty
        Me.txtReqSubTotalMax.PopupFontName = Nothing
        Me.txtReqSubTotalMax.PopupFontSize = 0!
        Me.txtReqSubTotalMax.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtReqSubTotalMax.PopupForeColour = System.Drawing.Color.Empty
        Me.txtReqSubTotalMax.PopupTheme = CustomControl.fsButton.Themes.Default
        Me.txtReqSubTotalMax.PopupType = CustomControl.InputBox.MaskOptions.NumbersOnly
        Me.txtReqSubTotalMax.Size = New System.Drawing.Size(102, 22)
        Me.txtReqSubTotalMax.SwipeCardFilterEnabled = False
        Me.txtReqSubTotalMax.TabIndex = 106
        Me.txtReqSubTotalMax.Title = ""
        Me.txtReqSubTotalMax.WantButton = True
        '
        'txtRewardValue
        '
        Me.txtRewardValue.BeepDisabled = False
        Me.txtRewardValue.DallasFilterEnabled = False
        Me.txtRewardValue.DecimalPlaces = 2
        Me.txtRewardValue.Location = New System.Drawing.Point(180, 252)
        Me.txtRewardValue.MaxLength = 0
        Me.txtRewardValue.MultiLine = False
        Me.txtRewardValue.Name = "txtRewardValue"
        Me.txtRewardValue.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtRewardValue.PopupColour1 = System.Drawing.Color.Empty
        Me.txtRewardValue.PopupColour2 = System.Drawing.Color.Empty
        Me.txtRewardValue.PopupFontName = Nothing
        Me.txtRewardValue.PopupFontSize = 0!
        Me.txtRewardValue.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtRewardValue.PopupForeColour = System.Drawing.Color.Empty
        Me.txtRewardValue.PopupTheme = CustomControl.fsButton.Themes.Default
        Me.txtRewardValue.PopupType = CustomControl.InputBox.MaskOptions.NumbersOnly
        Me.txtRewardValue.Size = New System.Drawing.Size(102, 22)
        Me.txtRewardValue.SwipeCardFilterEnabled = False
        Me.txtRewardValue.TabIndex = 107
        Me.txtRewardValue.Title = ""
        Me.txtRewardValue.WantButton = True
        '
        'txtRewardMinValue
        '
        Me.txtRewardMinValue.BeepDisabled = False
        Me.txtRewardMinValue.DallasFilterEnabled = False
        Me.txtRewardMinValue.DecimalPlaces = 2
        Me.txtRewardMinValue.Location = New System.Drawing.Point(180, 274)
        Me.txtRewardMinValue.MaxLength = 0
        Me.txtRewardMinValue.MultiLine = False
        Me.txtRewardMinValue.Name = "txtRewardMinValue"
        Me.txtRewardMinValue.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtRewardMinValue.PopupColour1 = System.Drawing.Color.Empty
        Me.txtRewardMinValue.PopupColour2 = System.Drawing.Color.Empty
        Me.txtRewardMinValue.PopupFontName = Nothing
        Me.txtRewardMinValue.PopupFontSize = 0!
        Me.txtRewardMinValue.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtRewardMinValue.PopupForeColour = System.Drawing.Color.Empty
        Me.txtRewardMinValue.PopupTheme = CustomControl.fsButton.Themes.Default
        Me.txtRewardMinValue.PopupType = CustomControl.InputBox.MaskOptions.NumbersOnly
        Me.txtRewardMinValue.Size = New System.Drawing.Size(102, 22)
        Me.txtRewardMinValue.SwipeCardFilterEnabled = False
        Me.txtRewardMinValue.TabIndex = 108
        Me.txtRewardMinValue.Title = ""
        Me.txtRewardMinValue.WantButton = True
        '
        'txtRewardMaxValue
        '
        Me.txtRewardMaxValue.BeepDisabled = False
        Me.txtRewardMaxValue.DallasFilterEnabled = False
        Me.txtRewardMaxValue.DecimalPlaces = 2
        Me.txtRewardMaxValue.Location = New System.Drawing.Point(180, 296)
        Me.txtRewardMaxValue.MaxLength = 0
        Me.txtRewardMaxValue.MultiLine = False
        Me.txtRewardMaxValue.Name = "txtRewardMaxValue"
        Me.txtRewardMaxValue.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtRewardMaxValue.PopupColour1 = System.Drawing.Color.Empty
        Me.txtRewardMaxValue.PopupColour2 = System.Drawing.Color.Empty
        Me.txtRewardMaxValue.PopupFontName = Nothing
        Me.txtRewardMaxValue.PopupFontSize = 0!
        Me.txtRewardMaxValue.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtRewardMaxValue.PopupForeColour = System.Drawing.Color.Empty
        Me.txtRewardMaxValue.PopupTheme = CustomControl.fsButton.Themes.Default
        Me.txtRewardMaxValue.PopupType = CustomControl.InputBox.MaskOptions.NumbersOnly
        Me.txtRewardMaxValue.Size = New System.Drawing.Size(102, 22)
        Me.txtRewardMaxValue.SwipeCardFilterEnabled = False
        Me.txtRewardMaxValue.TabIndex = 109
        Me.txtRewardMaxValue.Title = ""
        Me.txtRewardMaxValue.WantButton = True
        '
        'txtChargeDifference
        '
        Me.txtChargeDifference.BeepDisabled = False
        Me.txtChargeDifference.DallasFilterEnabled = False
        Me.txtChargeDifference.DecimalPlaces = 2
        Me.txtChargeDifference.Location = New System.Drawing.Point(180, 333)
        Me.txtChargeDifference.MaxLength = 0
        Me.txtChargeDifference.MultiLine = False
        Me.txtChargeDifference.Name = "txtChargeDifference"
        Me.txtChargeDifference.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtChargeDifference.PopupColour1 = System.Drawing.Color.Empty
        Me.txtChargeDifference.PopupColour2 = System.Drawing.Color.Empty
        Me.txtChargeDifference.PopupFontName = Nothing
        Me.txtChargeDifference.PopupFontSize = 0!
        Me.txtChargeDifference.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtChargeDifference.PopupForeColour = System.Drawing.Color.Empty
        Me.txtChargeDifference.PopupTheme = CustomControl.fsButton.Themes.Default
        Me.txtChargeDifference.PopupType = CustomControl.InputBox.MaskOptions.NumbersOnly
        Me.txtChargeDifference.Size = New System.Drawing.Size(102, 22)
        Me.txtChargeDifference.SwipeCardFilterEnabled = False
        Me.txtChargeDifference.TabIndex = 111
        Me.txtChargeDifference.Title = ""
        Me.txtChargeDifference.WantButton = True
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(6, 333)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(168, 22)
        Me.Label5.TabIndex = 110
        Me.Label5.Text = "Charge Difference If Value >"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmChangeAdjustmentWatch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(477, 421)
        Me.Controls.Add(Me.txtChargeDifference)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtRewardMaxValue)
        Me.Controls.Add(Me.txtRewardMinValue)
        Me.Controls.Add(Me.txtRewardValue)
        Me.Controls.Add(Me.txtReqSubTotalMax)
        Me.Controls.Add(Me.txtReqSubTotalMin)
        Me.Controls.Add(Me.txtNoOfItems)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblRewardMinVal)
        Me.Controls.Add(Me.lblRewardMaxVal)
        Me.Controls.Add(Me.lblRewardValue)
        Me.Controls.Add(Me.comRewardMethod)
        Me.Controls.Add(Me.lblRewardMethod)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblNoOfItems)
        Me.Controls.Add(Me.comReqLevel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comAdjGroup)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtAdjID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label12)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeAdjustmentWatch"
        Me.OKButtonVisible = True
        Me.Title = "Change Adjustment Watch"
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtAdjID, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comAdjGroup, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.comReqLevel, 0)
        Me.Controls.SetChildIndex(Me.lblNoOfItems, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.lblRewardMethod, 0)
        Me.Controls.SetChildIndex(Me.comRewardMethod, 0)
        Me.Controls.SetChildIndex(Me.lblRewardValue, 0)
        Me.Controls.SetChildIndex(Me.lblRewardMaxVal, 0)
        Me.Controls.SetChildIndex(Me.lblRewardMinVal, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.txtNoOfItems, 0)
        Me.Controls.SetChildIndex(Me.txtReqSubTotalMin, 0)
        Me.Controls.SetChildIndex(Me.txtReqSubTotalMax, 0)
        Me.Controls.SetChildIndex(Me.txtRewardValue, 0)
        Me.Controls.SetChildIndex(Me.txtRewardMinValue, 0)
        Me.Controls.SetChildIndex(Me.txtRewardMaxValue, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtChargeDifference, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRewardMinVal As System.Windows.Forms.Label
    Friend WithEvents lblRewardMaxVal As System.Windows.Forms.Label
    Friend WithEvents lblRewardValue As System.Windows.Forms.Label
    Friend WithEvents comRewardMethod As CustomControl.ComboBoxEx
    Friend WithEvents lblRewardMethod As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblNoOfItems As System.Windows.Forms.Label
    Friend WithEvents comReqLevel As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comAdjGroup As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAdjID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents txtNoOfItems As CustomControl.InputBox
    Friend WithEvents txtReqSubTotalMin As CustomControl.InputBox
    Friend WithEvents txtReqSubTotalMax As CustomControl.InputBox
    Friend WithEvents txtRewardValue As CustomControl.InputBox
    Friend WithEvents txtRewardMinValue As CustomControl.InputBox
    Friend WithEvents txtRewardMaxValue As CustomControl.InputBox
    Friend WithEvents txtChargeDifference As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
