<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCommsChecker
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
        Me.Led1 = New CustomControl.Led()
        Me.Led2 = New CustomControl.Led()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblPingMs = New System.Windows.Forms.Label()
        Me.lblServerConnectTime = New System.Windows.Forms.Label()
        Me.lblRouterPingms = New System.Windows.Forms.Label()
        Me.ledRouterPing = New CustomControl.Led()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(85, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(147, 36)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Ping"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Led1
        '
        Me.Led1.Active = True
        Me.Led1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Led1.BackColor = System.Drawing.Color.Transparent
        Me.Led1.ColorOff = System.Drawing.Color.Red
        Me.Led1.ColorOn = System.Drawing.Color.Lime
        Me.Led1.Flash = False
        Me.Led1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Led1.Location = New System.Drawing.Point(603, 46)
        Me.Led1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Led1.Name = "Led1"
        Me.Led1.Size = New System.Drawing.Size(35, 36)
        Me.Led1.TabIndex = 12
        '
        'Led2
        '
        Me.Led2.Active = True
        Me.Led2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Led2.BackColor = System.Drawing.Color.Transparent
        Me.Led2.ColorOff = System.Drawing.Color.Red
        Me.Led2.ColorOn = System.Drawing.Color.Lime
        Me.Led2.Flash = False
        Me.Led2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Led2.Location = New System.Drawing.Point(603, 138)
        Me.Led2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Led2.Name = "Led2"
        Me.Led2.Size = New System.Drawing.Size(35, 36)
        Me.Led2.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(83, 138)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(147, 36)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Port Connect"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPingMs
        '
        Me.lblPingMs.BackColor = System.Drawing.Color.Transparent
        Me.lblPingMs.Location = New System.Drawing.Point(279, 46)
        Me.lblPingMs.Name = "lblPingMs"
        Me.lblPingMs.Size = New System.Drawing.Size(216, 36)
        Me.lblPingMs.TabIndex = 25
        Me.lblPingMs.Text = "0"
        Me.lblPingMs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblServerConnectTime
        '
        Me.lblServerConnectTime.BackColor = System.Drawing.Color.Transparent
        Me.lblServerConnectTime.Location = New System.Drawing.Point(279, 138)
        Me.lblServerConnectTime.Name = "lblServerConnectTime"
        Me.lblServerConnectTime.Size = New System.Drawing.Size(272, 36)
        Me.lblServerConnectTime.TabIndex = 27
        Me.lblServerConnectTime.Text = "0"
        Me.lblServerConnectTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRouterPingms
        '
        Me.lblRouterPingms.BackColor = System.Drawing.Color.Transparent
        Me.lblRouterPingms.Location = New System.Drawing.Point(279, 82)
        Me.lblRouterPingms.Name = "lblRouterPingms"
        Me.lblRouterPingms.Size = New System.Drawing.Size(216, 36)
        Me.lblRouterPingms.TabIndex = 31
        Me.lblRouterPingms.Text = "0"
        Me.lblRouterPingms.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ledRouterPing
        '
        Me.ledRouterPing.Active = True
        Me.ledRouterPing.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ledRouterPing.BackColor = System.Drawing.Color.Transparent
        Me.ledRouterPing.ColorOff = System.Drawing.Color.Red
        Me.ledRouterPing.ColorOn = System.Drawing.Color.Lime
        Me.ledRouterPing.Flash = False
        Me.ledRouterPing.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ledRouterPing.Location = New System.Drawing.Point(603, 82)
        Me.ledRouterPing.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ledRouterPing.Name = "ledRouterPing"
        Me.ledRouterPing.Size = New System.Drawing.Size(35, 36)
        Me.ledRouterPing.TabIndex = 30
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(85, 82)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(147, 36)
        Me.Label6.TabIndex = 29
        Me.Label6.Text = "Router Ping"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.ListView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Location = New System.Drawing.Point(12, 181)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(639, 245)
        Me.ListView1.TabIndex = 32
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Date"
        Me.ColumnHeader1.Width = 111
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Comms"
        Me.ColumnHeader2.Width = 86
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Message"
        Me.ColumnHeader3.Width = 421
        '
        'frmCommsChecker
        '
        Me.ClientSize = New System.Drawing.Size(666, 474)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.lblRouterPingms)
        Me.Controls.Add(Me.ledRouterPing)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblServerConnectTime)
        Me.Controls.Add(Me.lblPingMs)
        Me.Controls.Add(Me.Led2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Led1)
        Me.Controls.Add(Me.Label1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmCommsChecker"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Comms Test"
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Led1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Led2, 0)
        Me.Controls.SetChildIndex(Me.lblPingMs, 0)
        Me.Controls.SetChildIndex(Me.lblServerConnectTime, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.ledRouterPing, 0)
        Me.Controls.SetChildIndex(Me.lblRouterPingms, 0)
        Me.Controls.SetChildIndex(Me.ListView1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Led1 As CustomControl.Led
    Friend WithEvents Led2 As CustomControl.Led
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblPingMs As System.Windows.Forms.Label
    Friend WithEvents lblServerConnectTime As System.Windows.Forms.Label
    Friend WithEvents lblRouterPingms As System.Windows.Forms.Label
    Friend WithEvents ledRouterPing As CustomControl.Led
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
End Class
