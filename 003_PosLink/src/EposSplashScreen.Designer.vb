<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EposSplashScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not (Me.BackgroundImage Is Nothing) Then
            Me.BackgroundImage.Dispose()
            Me.BackgroundImage = Nothing
        End If
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EposSplashScreen))
        Me.lblStatus = New System.Windows.Forms.Label
        Me.MyProgBar4 = New CustomControl.MyProgBar
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(9, 532)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(594, 28)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Please Wait..."
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MyProgBar4
        '
        Me.MyProgBar4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MyProgBar4.BarBackColor = System.Drawing.Color.Honeydew
        Me.MyProgBar4.BarColorA = System.Drawing.Color.ForestGreen
        Me.MyProgBar4.BarColorB = System.Drawing.Color.Honeydew
        Me.MyProgBar4.BarColorC = System.Drawing.Color.Red
        Me.MyProgBar4.BarColorCenterPoint = 0.5!
        Me.MyProgBar4.BarColorCenterPtOffset = 0.5!
        Me.MyProgBar4.BarLength = CustomControl.MyProgBar.eBarLength.HalfShapeWidth
        Me.MyProgBar4.BarLengthValue = CType(25, Short)
        Me.MyProgBar4.BarStyle = CustomControl.MyProgBar.eBarStyle.DeepEdge
        Me.MyProgBar4.BarStyleHatch = System.Drawing.Drawing2D.HatchStyle.SmallCheckerBoard
        Me.MyProgBar4.BarStyleTexture = Nothing
        Me.MyProgBar4.BarStyleWrapMode = System.Drawing.Drawing2D.WrapMode.Clamp
        Me.MyProgBar4.BarType = CustomControl.MyProgBar.eBarType.FillSizing
        Me.MyProgBar4.BarTypeCylonSpeed = 5
        Me.MyProgBar4.BellFocus = 0.5!
        Me.MyProgBar4.BellScale = 1.0!
        Me.MyProgBar4.Border = True
        Me.MyProgBar4.BorderColor = System.Drawing.Color.DarkGreen
        Me.MyProgBar4.BorderWidth = CType(3, Short)
        Me.MyProgBar4.Corners = CType(resources.GetObject("MyProgBar4.Corners"), CustomControl.CornersProperty)
        Me.MyProgBar4.CornersApply = CustomControl.MyProgBar.eCornersApply.All
        Me.MyProgBar4.FillDirection = CustomControl.MyProgBar.eFillDirection.LeftToRight
        Me.MyProgBar4.Interval = CType(1, Short)
        Me.MyProgBar4.Location = New System.Drawing.Point(6, 487)
        Me.MyProgBar4.Margin = New System.Windows.Forms.Padding(4)
        Me.MyProgBar4.Max = 100
        Me.MyProgBar4.Min = 0
        Me.MyProgBar4.Name = "MyProgBar4"
        Me.MyProgBar4.Orientation = CustomControl.MyProgBar.eOrientation.Horizontal
        Me.MyProgBar4.RotateText = CustomControl.MyProgBar.eRotateText.None
        Me.MyProgBar4.RunCylon = False
        Me.MyProgBar4.Shadow = False
        Me.MyProgBar4.ShadowColor = System.Drawing.Color.White
        Me.MyProgBar4.Shape = CustomControl.MyProgBar.eShape.ShapeUsingBorders
        Me.MyProgBar4.ShapeText = "MyProgBar"
        Me.MyProgBar4.ShapeTextFont = New System.Drawing.Font("Microsoft Sans Serif", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyProgBar4.ShapeTextRotate = CustomControl.MyProgBar.eRotateText.None
        Me.MyProgBar4.ShowDesignBorder = False
        Me.MyProgBar4.Size = New System.Drawing.Size(605, 39)
        Me.MyProgBar4.TabIndex = 4
        Me.MyProgBar4.TextAlignment = System.Drawing.StringAlignment.Center
        Me.MyProgBar4.TextAlignmentVert = System.Drawing.StringAlignment.Center
        Me.MyProgBar4.TextFormat = "Process {0}% Done"
        Me.MyProgBar4.TextPlacement = CustomControl.MyProgBar.eTextPlacement.Inside
        Me.MyProgBar4.TextShow = CustomControl.MyProgBar.eTextShow.Percentage
        Me.MyProgBar4.TextValue = ""
        Me.MyProgBar4.TextWrap = True
        Me.MyProgBar4.UseWaitCursor = True
        Me.MyProgBar4.Value = 0
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(19, 13)
        Me.lblVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(199, 28)
        Me.lblVersion.TabIndex = 5
        Me.lblVersion.Text = "Label1"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCopyright
        '
        Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.Location = New System.Drawing.Point(226, 13)
        Me.lblCopyright.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(367, 28)
        Me.lblCopyright.TabIndex = 6
        Me.lblCopyright.Text = "Label1"
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EposSplashScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.access_splash_image
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(616, 569)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.MyProgBar4)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EposSplashScreen"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TransparencyKey = System.Drawing.SystemColors.Control
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents MyProgBar4 As CustomControl.MyProgBar
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
End Class
