<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlayLinkBooking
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
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.CalendarControl1 = New CustomControl.CalendarControl
        Me.lstBookings = New CustomControl.RoundedListview
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 48)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(720, 593)
        Me.TabControl1.TabIndex = 6
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.CalendarControl1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(712, 564)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Calender"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstBookings)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(712, 564)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "List"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CalendarControl1
        '
        Me.CalendarControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.CalendarControl1.BackColor = System.Drawing.Color.Transparent
        Me.CalendarControl1.DetailRows = 6
        Me.CalendarControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CalendarControl1.Location = New System.Drawing.Point(7, 7)
        Me.CalendarControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.CalendarControl1.Name = "CalendarControl1"
        Me.CalendarControl1.SelectedDate = New Date(2013, 1, 17, 0, 0, 0, 0)
        Me.CalendarControl1.Size = New System.Drawing.Size(698, 550)
        Me.CalendarControl1.TabIndex = 2
        Me.CalendarControl1.ThemeColor = System.Drawing.Color.LightGray
        '
        'lstBookings
        '
        Me.lstBookings.AllowHilightItem = True
        Me.lstBookings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstBookings.BackColor = System.Drawing.Color.Transparent
        Me.lstBookings.BackGroundColour = System.Drawing.Color.Black
        Me.lstBookings.BeepDisabled = False
        Me.lstBookings.CancelButtonText = "ESC"
        Me.lstBookings.ClearBufferDelay = 3
        Me.lstBookings.EnableKineticScroll = False
        Me.lstBookings.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstBookings.HeaderHeight = 30
        Me.lstBookings.HilightBackColour = System.Drawing.Color.White
        Me.lstBookings.HilightForeColour = System.Drawing.Color.Black
        Me.lstBookings.ItemPadding = 0
        Me.lstBookings.Location = New System.Drawing.Point(6, 6)
        Me.lstBookings.MultiSelectMode = False
        Me.lstBookings.MultiToggleMode = False
        Me.lstBookings.Name = "lstBookings"
        Me.lstBookings.NoRecordsText = ""
        Me.lstBookings.OKButtonText = "OK"
        Me.lstBookings.SearchCol = 2
        Me.lstBookings.SelectedIndex = 0
        Me.lstBookings.ShowFooters = False
        Me.lstBookings.ShowHeaders = True
        Me.lstBookings.ShowOkCancelKeys = False
        Me.lstBookings.ShowScrollKeys = True
        Me.lstBookings.Size = New System.Drawing.Size(700, 552)
        Me.lstBookings.TabIndex = 6
        Me.lstBookings.TopIndex = CType(0, Long)
        Me.lstBookings.UseFilteredSearch = False
        '
        'frmPlayLinkBooking
        '
        Me.ClientSize = New System.Drawing.Size(747, 689)
        Me.Controls.Add(Me.TabControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPlayLinkBooking"
        Me.Title = "Booking"
        Me.WantAddNewButton = True
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents CalendarControl1 As CustomControl.CalendarControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstBookings As CustomControl.RoundedListview
End Class
