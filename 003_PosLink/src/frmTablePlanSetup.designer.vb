<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTablePlanSetup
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
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.KeyboardControl1 = New CustomControl.KeyboardControl
        Me.txtDescription = New CustomControl.InputBox
        Me.TablePlan1 = New CustomControl.TablePlan
        Me.Label2 = New System.Windows.Forms.Label
        Me.comImage = New CustomControl.ComboBoxEx
        Me.chkIgnoreTableReservations = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(181, 647)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 23)
        Me.Label5.TabIndex = 81
        Me.Label5.Text = "Description:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtOffset.Location = New System.Drawing.Point(95, 647)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(79, 24)
        Me.txtOffset.TabIndex = 80
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(21, 647)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 25)
        Me.Label6.TabIndex = 79
        Me.Label6.Text = "Level:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'KeyboardControl1
        '
        Me.KeyboardControl1.AllowDrop = True
        Me.KeyboardControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyboardControl1.BackgroundImageFile = ""
        Me.KeyboardControl1.BeepDisabled = False
        Me.KeyboardControl1.CurrentPage = 0
        Me.KeyboardControl1.DecimalPlaces = 0
        Me.KeyboardControl1.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.KeyboardControl1.DefaultFontColor = System.Drawing.Color.Black
        Me.KeyboardControl1.DefaultFontName = Nothing
        Me.KeyboardControl1.DefaultFontSize = 0!
        Me.KeyboardControl1.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.EnableDragAwayKey = ""
        Me.KeyboardControl1.FlashWhenStockQtyBelow = 0
        Me.KeyboardControl1.ScreenMode = CustomControl.KeyboardControl.eScreenMode.NoHomeButtonNoPaging
        Me.KeyboardControl1.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.KeyboardControl1.HeaderBitMapImage = Nothing
        Me.KeyboardControl1.HeaderFontName = "Microsoft Sans Serif"
        Me.KeyboardControl1.HeaderFontSize = 9.0!
        Me.KeyboardControl1.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.HeaderSize = 40
        Me.KeyboardControl1.HeaderTextColour = System.Drawing.Color.Black
        Me.KeyboardControl1.HilightEnabled = True
        Me.KeyboardControl1.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.KeyboardControl1.IgnoreSetStickeyKey = False
        Me.KeyboardControl1.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.Default
        Me.KeyboardControl1.KeyboardGroupsKeyboard = False
        Me.KeyboardControl1.KeyboardTheme = CustomControl.fsButton.Themes.Custom
        Me.KeyboardControl1.KeyGap = 0
        Me.KeyboardControl1.KeysAccross = 2
        Me.KeyboardControl1.KeysDown = 10
        Me.KeyboardControl1.Location = New System.Drawing.Point(886, 2)
        Me.KeyboardControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyboardControl1.MouseEventsDisabled = False
        Me.KeyboardControl1.Name = "KeyboardControl1"
        Me.KeyboardControl1.OutlineStickeyKeys = False
        Me.KeyboardControl1.PaneText1 = ""
        Me.KeyboardControl1.PaneText2 = ""
        Me.KeyboardControl1.Password = False
        Me.KeyboardControl1.PriceLevel = 0
        Me.KeyboardControl1.QtyText = ""
        Me.KeyboardControl1.QuickService = False
        Me.KeyboardControl1.ShowInuseKeys = False
        Me.KeyboardControl1.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.LeftRight
        Me.KeyboardControl1.Size = New System.Drawing.Size(139, 612)
        Me.KeyboardControl1.SmallDevice = False
        Me.KeyboardControl1.SuspendUpdate = False
        Me.KeyboardControl1.TabIndex = 83
        Me.KeyboardControl1.TextPane = False
        Me.KeyboardControl1.Title = ""
        Me.KeyboardControl1.TitleBar = False
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(293, 646)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.NotTransparent
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AnyCharacter
        Me.txtDescription.Size = New System.Drawing.Size(329, 26)
        Me.txtDescription.TabIndex = 82
        '
        'TablePlan1
        '
        Me.TablePlan1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TablePlan1.BackColor = System.Drawing.Color.White
        Me.TablePlan1.BeepDisabled = False
        Me.TablePlan1.CurrentLevel = 0
        Me.TablePlan1.EnableTimer = True
        Me.TablePlan1.GridSpacing = 10
        Me.TablePlan1.InactivityBillTimeout = 5
        Me.TablePlan1.InactivityMainTimeout = 30
        Me.TablePlan1.Location = New System.Drawing.Point(3, 2)
        Me.TablePlan1.Margin = New System.Windows.Forms.Padding(4)
        Me.TablePlan1.MaxLevels = 0
        Me.TablePlan1.Mode = CustomControl.TablePlan.enumMode.ProgramMode
        Me.TablePlan1.MouseEventsDisabled = False
        Me.TablePlan1.MultiSelectMode = False
        Me.TablePlan1.Name = "TablePlan1"
        Me.TablePlan1.ProgramMode = False
        Me.TablePlan1.Running = True
        Me.TablePlan1.ScaleHeight = 0.0R
        Me.TablePlan1.ScaleWidth = 0.0R
        Me.TablePlan1.ShowDataMode = CustomControl.TablePlan.eShowDataMode.Default
        Me.TablePlan1.ShowTableNoOnTablePlan = False
        Me.TablePlan1.ShowTrackNameOnTablePlan = False
        Me.TablePlan1.Size = New System.Drawing.Size(876, 636)
        Me.TablePlan1.Status_BillPrintedColour = System.Drawing.Color.Blue
        Me.TablePlan1.Status_FlashColour = System.Drawing.Color.Yellow
        Me.TablePlan1.Status_HoldingColour = System.Drawing.Color.Green
        Me.TablePlan1.Status_InUseColour = System.Drawing.Color.Red
        Me.TablePlan1.Status_NotOpenColour = System.Drawing.Color.White
        Me.TablePlan1.Status_StoredColour = System.Drawing.Color.Green
        Me.TablePlan1.Status_StoredWithItemsColour = System.Drawing.Color.Green
        Me.TablePlan1.TabIndex = 1
        Me.TablePlan1.TableFontName = ""
        Me.TablePlan1.TableFontSize = 8.0!
        Me.TablePlan1.TableFontStyle = System.Drawing.FontStyle.Regular
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(4, 679)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 23)
        Me.Label2.TabIndex = 84
        Me.Label2.Text = "Image:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comImage
        '
        Me.comImage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.comImage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImage.FormattingEnabled = True
        Me.comImage.Location = New System.Drawing.Point(95, 678)
        Me.comImage.Margin = New System.Windows.Forms.Padding(4)
        Me.comImage.Name = "comImage"
        Me.comImage.Size = New System.Drawing.Size(318, 25)
        Me.comImage.TabIndex = 85
        '
        'chkIgnoreTableReservations
        '
        Me.chkIgnoreTableReservations.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkIgnoreTableReservations.AutoSize = True
        Me.chkIgnoreTableReservations.Location = New System.Drawing.Point(420, 679)
        Me.chkIgnoreTableReservations.Name = "chkIgnoreTableReservations"
        Me.chkIgnoreTableReservations.Size = New System.Drawing.Size(202, 22)
        Me.chkIgnoreTableReservations.TabIndex = 86
        Me.chkIgnoreTableReservations.Text = "Ignore Table Reservations"
        Me.chkIgnoreTableReservations.UseVisualStyleBackColor = True
        '
        'frmTablePlanSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(1029, 720)
        Me.Controls.Add(Me.chkIgnoreTableReservations)
        Me.Controls.Add(Me.comImage)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.KeyboardControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TablePlan1)
        Me.COPYButtonVisible = True
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmTablePlanSetup"
        Me.OKButtonVisible = True
        Me.Controls.SetChildIndex(Me.TablePlan1, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.KeyboardControl1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comImage, 0)
        Me.Controls.SetChildIndex(Me.chkIgnoreTableReservations, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TablePlan1 As CustomControl.TablePlan
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents KeyboardControl1 As CustomControl.KeyboardControl
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comImage As CustomControl.ComboBoxEx
    Friend WithEvents chkIgnoreTableReservations As System.Windows.Forms.CheckBox

End Class
