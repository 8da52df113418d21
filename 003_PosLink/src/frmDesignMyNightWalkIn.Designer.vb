<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDesignMyNightWalkIn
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
        Me.LabelEx1 = New CustomControl.LabelEx()
        Me.comCovers = New CustomControl.ComboBoxEx2()
        Me.RoundedListview1 = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'LabelEx1
        '
        Me.LabelEx1.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx1.Location = New System.Drawing.Point(12, 40)
        Me.LabelEx1.Name = "LabelEx1"
        Me.LabelEx1.Size = New System.Drawing.Size(89, 30)
        Me.LabelEx1.TabIndex = 8
        Me.LabelEx1.Text = "Covers:"
        Me.LabelEx1.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'comCovers
        '
        Me.comCovers.BackgroundColour = System.Drawing.Color.White
        Me.comCovers.BeepDisabled = False
        Me.comCovers.ButtonColour = System.Drawing.Color.Empty
        Me.comCovers.ButtonTextColour = System.Drawing.Color.Empty
        Me.comCovers.ButtonTheme = CustomControl.fsButton.Themes.eNone
        Me.comCovers.Location = New System.Drawing.Point(107, 40)
        Me.comCovers.MaxDropItems = 10
        Me.comCovers.Name = "comCovers"
        Me.comCovers.SelectedIndex = 0
        Me.comCovers.SelectedItem = Nothing
        Me.comCovers.SingleClickSelection = True
        Me.comCovers.Size = New System.Drawing.Size(149, 30)
        Me.comCovers.TabIndex = 81
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.eListContainer
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 2
        Me.RoundedListview1.DefaultFontName = "Microsoft Sans Serif"
        Me.RoundedListview1.DefaultFontSize = 9.75!
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 0
        Me.RoundedListview1.Location = New System.Drawing.Point(12, 89)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.ResizeColNo = 0
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowOkCancelKeys = False
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(767, 395)
        Me.RoundedListview1.TabIndex = 82
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        Me.RoundedListview1.WantGraphicToggle = False
        '
        'frmDesignMyNightWalkIn
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(791, 539)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Controls.Add(Me.comCovers)
        Me.Controls.Add(Me.LabelEx1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmDesignMyNightWalkIn"
        Me.Title = "Walk In"
        Me.Controls.SetChildIndex(Me.LabelEx1, 0)
        Me.Controls.SetChildIndex(Me.comCovers, 0)
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelEx1 As CustomControl.LabelEx
    Friend WithEvents comCovers As CustomControl.ComboBoxEx2
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
End Class
