<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectPreSalesBooking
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
        Me.RoundedListview1 = New CustomControl.RoundedListview()
        Me.lblSelectDate = New System.Windows.Forms.Label()
        Me.comDate = New CustomControl.ComboBoxEx2()
        Me.CalendarControl1 = New CustomControl.CalendarControl()
        Me.SuspendLayout()
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.RoundedListview1.BackColor = System.Drawing.Color.Transparent
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.ButtonTheme = CType(9, CustomControl.fsButton.Themes)
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 15
        Me.RoundedListview1.Location = New System.Drawing.Point(13, 294)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.ResizeColNo = 0
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowOkCancelKeys = True
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(725, 188)
        Me.RoundedListview1.TabIndex = 5
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        '
        'lblSelectDate
        '
        Me.lblSelectDate.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectDate.Location = New System.Drawing.Point(12, 58)
        Me.lblSelectDate.Name = "lblSelectDate"
        Me.lblSelectDate.Size = New System.Drawing.Size(156, 32)
        Me.lblSelectDate.TabIndex = 6
        Me.lblSelectDate.Text = "Select Date:"
        Me.lblSelectDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDate
        '
        Me.comDate.BackgroundColour = System.Drawing.Color.White
        Me.comDate.BeepDisabled = False
        Me.comDate.ButtonColour = System.Drawing.Color.Empty
        Me.comDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.comDate.ButtonTheme = CustomControl.fsButton.Themes.Standard
        Me.comDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comDate.Location = New System.Drawing.Point(174, 58)
        Me.comDate.MaxDropItems = 10
        Me.comDate.Name = "comDate"
        Me.comDate.SelectedIndex = 0
        Me.comDate.SelectedItem = Nothing
        Me.comDate.SingleClickSelection = True
        Me.comDate.Size = New System.Drawing.Size(264, 32)
        Me.comDate.TabIndex = 7
        '
        'CalendarControl1
        '
        Me.CalendarControl1.BeepDisabled = False
        Me.CalendarControl1.DetailRows = 0
        Me.CalendarControl1.Location = New System.Drawing.Point(13, 48)
        Me.CalendarControl1.Name = "CalendarControl1"
        Me.CalendarControl1.SelectedDate = New Date(2014, 1, 28, 0, 0, 0, 0)
        Me.CalendarControl1.Size = New System.Drawing.Size(725, 240)
        Me.CalendarControl1.TabIndex = 8
        Me.CalendarControl1.Text = "CalendarControl1"
        Me.CalendarControl1.ThemeColor = System.Drawing.Color.LightGray
        '
        'frmSelectPreSalesBooking
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(750, 494)
        Me.Controls.Add(Me.CalendarControl1)
        Me.Controls.Add(Me.comDate)
        Me.Controls.Add(Me.lblSelectDate)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmSelectPreSalesBooking"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.lblSelectDate, 0)
        Me.Controls.SetChildIndex(Me.comDate, 0)
        Me.Controls.SetChildIndex(Me.CalendarControl1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents lblSelectDate As System.Windows.Forms.Label
    Friend WithEvents comDate As CustomControl.ComboBoxEx2
    Friend WithEvents CalendarControl1 As CustomControl.CalendarControl

End Class
