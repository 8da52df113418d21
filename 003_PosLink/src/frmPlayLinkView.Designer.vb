<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlayLinkView
    Inherits frmPopupBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        'Required for Play Link Reports
        If Not m_objRefreshTimer Is Nothing Then
            m_objRefreshTimer.Enabled = False
            m_objRefreshTimer.Dispose()
            m_objRefreshTimer = Nothing
        End If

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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblCapacity = New System.Windows.Forms.Label()
        Me.lblCurrent = New System.Windows.Forms.Label()
        Me.lblAvailable = New System.Windows.Forms.Label()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RoundedListview1.BackColor = System.Drawing.Color.Transparent
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.EnableKineticScroll = False
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 15
        Me.RoundedListview1.Location = New System.Drawing.Point(11, 42)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowFooters = False
        Me.RoundedListview1.ShowHeaders = False
        Me.RoundedListview1.ShowOkCancelKeys = True
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(786, 413)
        Me.RoundedListview1.TabIndex = 7
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(10, 492)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 27)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Current:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(10, 519)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 27)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Available:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(10, 546)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 27)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "%:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(10, 465)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 27)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Capacity:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCapacity
        '
        Me.lblCapacity.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCapacity.BackColor = System.Drawing.Color.Transparent
        Me.lblCapacity.Location = New System.Drawing.Point(137, 465)
        Me.lblCapacity.Name = "lblCapacity"
        Me.lblCapacity.Size = New System.Drawing.Size(106, 27)
        Me.lblCapacity.TabIndex = 12
        Me.lblCapacity.Text = "Capacity:"
        Me.lblCapacity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCurrent
        '
        Me.lblCurrent.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCurrent.BackColor = System.Drawing.Color.Transparent
        Me.lblCurrent.Location = New System.Drawing.Point(137, 492)
        Me.lblCurrent.Name = "lblCurrent"
        Me.lblCurrent.Size = New System.Drawing.Size(106, 27)
        Me.lblCurrent.TabIndex = 13
        Me.lblCurrent.Text = "Capacity:"
        Me.lblCurrent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAvailable
        '
        Me.lblAvailable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAvailable.BackColor = System.Drawing.Color.Transparent
        Me.lblAvailable.Location = New System.Drawing.Point(137, 519)
        Me.lblAvailable.Name = "lblAvailable"
        Me.lblAvailable.Size = New System.Drawing.Size(106, 27)
        Me.lblAvailable.TabIndex = 14
        Me.lblAvailable.Text = "Capacity:"
        Me.lblAvailable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPercent
        '
        Me.lblPercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPercent.BackColor = System.Drawing.Color.Transparent
        Me.lblPercent.Location = New System.Drawing.Point(137, 546)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(106, 27)
        Me.lblPercent.TabIndex = 15
        Me.lblPercent.Text = "Capacity:"
        Me.lblPercent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmPlayLinkView
        '
        Me.ClientSize = New System.Drawing.Size(810, 600)
        Me.Controls.Add(Me.lblPercent)
        Me.Controls.Add(Me.lblAvailable)
        Me.Controls.Add(Me.lblCurrent)
        Me.Controls.Add(Me.lblCapacity)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPlayLinkView"
        Me.Text = "Current Customers"
        Me.Title = "Current Customers"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.lblCapacity, 0)
        Me.Controls.SetChildIndex(Me.lblCurrent, 0)
        Me.Controls.SetChildIndex(Me.lblAvailable, 0)
        Me.Controls.SetChildIndex(Me.lblPercent, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblCapacity As System.Windows.Forms.Label
    Friend WithEvents lblCurrent As System.Windows.Forms.Label
    Friend WithEvents lblAvailable As System.Windows.Forms.Label
    Friend WithEvents lblPercent As System.Windows.Forms.Label
End Class
