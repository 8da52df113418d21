<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLocations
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lstProhibAdjustments = New CustomControl.RoundedListview()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.lstProhibitedSeatingAreas = New CustomControl.RoundedListview()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.lstProhibitedPromptGroups = New CustomControl.RoundedListview()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.lstProhibitedTimedEvents = New CustomControl.RoundedListview()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.lstProhibitedClerks = New CustomControl.RoundedListview()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(38, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Location No:"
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
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Location = New System.Drawing.Point(12, 68)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(660, 314)
        Me.TabControl1.TabIndex = 79
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtDescription)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(633, 286)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Details"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtDescription
        '
        Me.txtDescription.BeepDisabled = False
        Me.txtDescription.DallasFilterEnabled = False
        Me.txtDescription.DecimalPlaces = 0
        Me.txtDescription.Location = New System.Drawing.Point(122, 16)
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
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtDescription.Size = New System.Drawing.Size(384, 22)
        Me.txtDescription.SwipeCardFilterEnabled = False
        Me.txtDescription.TabIndex = 80
        Me.txtDescription.WantButton = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 20)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstProhibAdjustments)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(652, 286)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Prohibited Adjustments"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lstProhibAdjustments
        '
        Me.lstProhibAdjustments.AllowHilightItem = True
        Me.lstProhibAdjustments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProhibAdjustments.BackColor = System.Drawing.Color.Transparent
        Me.lstProhibAdjustments.BackGroundColour = System.Drawing.Color.Black
        Me.lstProhibAdjustments.BeepDisabled = False
        Me.lstProhibAdjustments.CancelButtonText = "ESC"
        Me.lstProhibAdjustments.ClearBufferDelay = 3
        Me.lstProhibAdjustments.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstProhibAdjustments.ForeColor = System.Drawing.Color.White
        Me.lstProhibAdjustments.HeaderHeight = 30
        Me.lstProhibAdjustments.HilightBackColour = System.Drawing.Color.White
        Me.lstProhibAdjustments.HilightForeColour = System.Drawing.Color.Black
        Me.lstProhibAdjustments.ItemPadding = 0
        Me.lstProhibAdjustments.Location = New System.Drawing.Point(6, 6)
        Me.lstProhibAdjustments.MultiSelectMode = False
        Me.lstProhibAdjustments.MultiToggleMode = False
        Me.lstProhibAdjustments.Name = "lstProhibAdjustments"
        Me.lstProhibAdjustments.OKButtonText = "OK"
        Me.lstProhibAdjustments.SearchCol = 2
        Me.lstProhibAdjustments.SelectedIndex = 0
        Me.lstProhibAdjustments.ShowHeaders = False
        Me.lstProhibAdjustments.ShowOkCancelKeys = False
        Me.lstProhibAdjustments.ShowScrollKeys = True
        Me.lstProhibAdjustments.Size = New System.Drawing.Size(640, 274)
        Me.lstProhibAdjustments.TabIndex = 80
        Me.lstProhibAdjustments.Text = "lstProhibAdjustments"
        Me.lstProhibAdjustments.TopIndex = CType(0, Long)
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.lstProhibitedSeatingAreas)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(652, 286)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Prohibited Seating Areas"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'lstProhibitedSeatingAreas
        '
        Me.lstProhibitedSeatingAreas.AllowHilightItem = True
        Me.lstProhibitedSeatingAreas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProhibitedSeatingAreas.BackColor = System.Drawing.Color.Transparent
        Me.lstProhibitedSeatingAreas.BackGroundColour = System.Drawing.Color.Black
        Me.lstProhibitedSeatingAreas.BeepDisabled = False
        Me.lstProhibitedSeatingAreas.CancelButtonText = "ESC"
        Me.lstProhibitedSeatingAreas.ClearBufferDelay = 3
        Me.lstProhibitedSeatingAreas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstProhibitedSeatingAreas.ForeColor = System.Drawing.Color.White
        Me.lstProhibitedSeatingAreas.HeaderHeight = 30
        Me.lstProhibitedSeatingAreas.HilightBackColour = System.Drawing.Color.White
        Me.lstProhibitedSeatingAreas.HilightForeColour = System.Drawing.Color.Black
        Me.lstProhibitedSeatingAreas.ItemPadding = 0
        Me.lstProhibitedSeatingAreas.Location = New System.Drawing.Point(6, 6)
        Me.lstProhibitedSeatingAreas.MultiSelectMode = False
        Me.lstProhibitedSeatingAreas.MultiToggleMode = False
        Me.lstProhibitedSeatingAreas.Name = "lstProhibitedSeatingAreas"
        Me.lstProhibitedSeatingAreas.OKButtonText = "OK"
        Me.lstProhibitedSeatingAreas.SearchCol = 2
        Me.lstProhibitedSeatingAreas.SelectedIndex = 0
        Me.lstProhibitedSeatingAreas.ShowHeaders = False
        Me.lstProhibitedSeatingAreas.ShowOkCancelKeys = False
        Me.lstProhibitedSeatingAreas.ShowScrollKeys = True
        Me.lstProhibitedSeatingAreas.Size = New System.Drawing.Size(640, 274)
        Me.lstProhibitedSeatingAreas.TabIndex = 81
        Me.lstProhibitedSeatingAreas.Text = "RoundedListview1"
        Me.lstProhibitedSeatingAreas.TopIndex = CType(0, Long)
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.lstProhibitedPromptGroups)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(652, 286)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Prohibited Prompt Groups"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'lstProhibitedPromptGroups
        '
        Me.lstProhibitedPromptGroups.AllowHilightItem = True
        Me.lstProhibitedPromptGroups.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProhibitedPromptGroups.BackColor = System.Drawing.Color.Transparent
        Me.lstProhibitedPromptGroups.BackGroundColour = System.Drawing.Color.Black
        Me.lstProhibitedPromptGroups.BeepDisabled = False
        Me.lstProhibitedPromptGroups.CancelButtonText = "ESC"
        Me.lstProhibitedPromptGroups.ClearBufferDelay = 3
        Me.lstProhibitedPromptGroups.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstProhibitedPromptGroups.ForeColor = System.Drawing.Color.White
        Me.lstProhibitedPromptGroups.HeaderHeight = 30
        Me.lstProhibitedPromptGroups.HilightBackColour = System.Drawing.Color.White
        Me.lstProhibitedPromptGroups.HilightForeColour = System.Drawing.Color.Black
        Me.lstProhibitedPromptGroups.ItemPadding = 0
        Me.lstProhibitedPromptGroups.Location = New System.Drawing.Point(6, 6)
        Me.lstProhibitedPromptGroups.MultiSelectMode = False
        Me.lstProhibitedPromptGroups.MultiToggleMode = False
        Me.lstProhibitedPromptGroups.Name = "lstProhibitedPromptGroups"
        Me.lstProhibitedPromptGroups.OKButtonText = "OK"
        Me.lstProhibitedPromptGroups.SearchCol = 2
        Me.lstProhibitedPromptGroups.SelectedIndex = 0
        Me.lstProhibitedPromptGroups.ShowHeaders = False
        Me.lstProhibitedPromptGroups.ShowOkCancelKeys = False
        Me.lstProhibitedPromptGroups.ShowScrollKeys = True
        Me.lstProhibitedPromptGroups.Size = New System.Drawing.Size(640, 274)
        Me.lstProhibitedPromptGroups.TabIndex = 82
        Me.lstProhibitedPromptGroups.Text = "RoundedListview1"
        Me.lstProhibitedPromptGroups.TopIndex = CType(0, Long)
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.lstProhibitedTimedEvents)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(652, 286)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Prohibited Timed Events"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'lstProhibitedTimedEvents
        '
        Me.lstProhibitedTimedEvents.AllowHilightItem = True
        Me.lstProhibitedTimedEvents.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProhibitedTimedEvents.BackColor = System.Drawing.Color.Transparent
        Me.lstProhibitedTimedEvents.BackGroundColour = System.Drawing.Color.Black
        Me.lstProhibitedTimedEvents.BeepDisabled = False
        Me.lstProhibitedTimedEvents.CancelButtonText = "ESC"
        Me.lstProhibitedTimedEvents.ClearBufferDelay = 3
        Me.lstProhibitedTimedEvents.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstProhibitedTimedEvents.ForeColor = System.Drawing.Color.White
        Me.lstProhibitedTimedEvents.HeaderHeight = 30
        Me.lstProhibitedTimedEvents.HilightBackColour = System.Drawing.Color.White
        Me.lstProhibitedTimedEvents.HilightForeColour = System.Drawing.Color.Black
        Me.lstProhibitedTimedEvents.ItemPadding = 0
        Me.lstProhibitedTimedEvents.Location = New System.Drawing.Point(6, 6)
        Me.lstProhibitedTimedEvents.MultiSelectMode = False
        Me.lstProhibitedTimedEvents.MultiToggleMode = False
        Me.lstProhibitedTimedEvents.Name = "lstProhibitedTimedEvents"
        Me.lstProhibitedTimedEvents.OKButtonText = "OK"
        Me.lstProhibitedTimedEvents.SearchCol = 2
        Me.lstProhibitedTimedEvents.SelectedIndex = 0
        Me.lstProhibitedTimedEvents.ShowHeaders = False
        Me.lstProhibitedTimedEvents.ShowOkCancelKeys = False
        Me.lstProhibitedTimedEvents.ShowScrollKeys = True
        Me.lstProhibitedTimedEvents.Size = New System.Drawing.Size(640, 274)
        Me.lstProhibitedTimedEvents.TabIndex = 83
        Me.lstProhibitedTimedEvents.Text = "RoundedListview1"
        Me.lstProhibitedTimedEvents.TopIndex = CType(0, Long)
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.lstProhibitedClerks)
        Me.TabPage6.Location = New System.Drawing.Point(4, 24)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(652, 286)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Prohibited Clerks"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'lstProhibitedClerks
        '
        Me.lstProhibitedClerks.AllowHilightItem = True
        Me.lstProhibitedClerks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProhibitedClerks.BackColor = System.Drawing.Color.Transparent
        Me.lstProhibitedClerks.BackGroundColour = System.Drawing.Color.Black
        Me.lstProhibitedClerks.BeepDisabled = False
        Me.lstProhibitedClerks.CancelButtonText = "ESC"
        Me.lstProhibitedClerks.ClearBufferDelay = 3
        Me.lstProhibitedClerks.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstProhibitedClerks.ForeColor = System.Drawing.Color.White
        Me.lstProhibitedClerks.HeaderHeight = 30
        Me.lstProhibitedClerks.HilightBackColour = System.Drawing.Color.White
        Me.lstProhibitedClerks.HilightForeColour = System.Drawing.Color.Black
        Me.lstProhibitedClerks.ItemPadding = 0
        Me.lstProhibitedClerks.Location = New System.Drawing.Point(6, 6)
        Me.lstProhibitedClerks.MultiSelectMode = False
        Me.lstProhibitedClerks.MultiToggleMode = False
        Me.lstProhibitedClerks.Name = "lstProhibitedClerks"
        Me.lstProhibitedClerks.OKButtonText = "OK"
        Me.lstProhibitedClerks.SearchCol = 2
        Me.lstProhibitedClerks.SelectedIndex = 0
        Me.lstProhibitedClerks.ShowHeaders = False
        Me.lstProhibitedClerks.ShowOkCancelKeys = False
        Me.lstProhibitedClerks.ShowScrollKeys = True
        Me.lstProhibitedClerks.Size = New System.Drawing.Size(640, 274)
        Me.lstProhibitedClerks.TabIndex = 84
        Me.lstProhibitedClerks.Text = "RoundedListview1"
        Me.lstProhibitedClerks.TopIndex = CType(0, Long)
        '
        'frmLocations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(684, 430)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmLocations"
        Me.OKButtonVisible = True
        Me.Title = "Locations"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstProhibAdjustments As CustomControl.RoundedListview
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lstProhibitedSeatingAreas As CustomControl.RoundedListview
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents lstProhibitedPromptGroups As CustomControl.RoundedListview
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents lstProhibitedTimedEvents As CustomControl.RoundedListview
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents lstProhibitedClerks As CustomControl.RoundedListview
End Class
