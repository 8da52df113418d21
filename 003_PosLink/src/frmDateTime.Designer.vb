<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDateTime
    Inherits PosLink.frmProgramBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        m_bRunning = False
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDateTime))
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.btnSyncFromMaster = New System.Windows.Forms.Button
        Me.lblCurrent = New System.Windows.Forms.Label
        Me.txtDay = New CustomControl.UpDownEx
        Me.txtMonth = New CustomControl.UpDownEx
        Me.txtYear = New CustomControl.UpDownEx
        Me.txtHour = New CustomControl.UpDownEx
        Me.txtMinute = New CustomControl.UpDownEx
        Me.txtSecond = New CustomControl.UpDownEx
        Me.btnSyncFromTimeServer = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(13, 114)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 15)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Day"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(89, 114)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 15)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Month"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(165, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 15)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Year"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(439, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 15)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Second"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.Location = New System.Drawing.Point(368, 114)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 15)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Minute"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.Location = New System.Drawing.Point(289, 114)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 15)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Hour"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSyncFromMaster
        '
        Me.btnSyncFromMaster.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSyncFromMaster.Location = New System.Drawing.Point(12, 331)
        Me.btnSyncFromMaster.Name = "btnSyncFromMaster"
        Me.btnSyncFromMaster.Size = New System.Drawing.Size(119, 33)
        Me.btnSyncFromMaster.TabIndex = 18
        Me.btnSyncFromMaster.Text = "Sync From Master"
        Me.btnSyncFromMaster.UseVisualStyleBackColor = True
        '
        'lblCurrent
        '
        Me.lblCurrent.Location = New System.Drawing.Point(10, 53)
        Me.lblCurrent.Name = "lblCurrent"
        Me.lblCurrent.Size = New System.Drawing.Size(502, 28)
        Me.lblCurrent.TabIndex = 19
        Me.lblCurrent.Text = "Day"
        Me.lblCurrent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtDay
        '
        Me.txtDay.BeepDisabled = False
        Me.txtDay.ButtonColour = System.Drawing.Color.Empty
        Me.txtDay.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDay.ButtonTheme = CustomControl.fsButton.Themes.ThemeBlue
        Me.txtDay.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDay.Location = New System.Drawing.Point(16, 138)
        Me.txtDay.Name = "txtDay"
        Me.txtDay.Size = New System.Drawing.Size(67, 116)
        Me.txtDay.TabIndex = 20
        Me.txtDay.Text = "UpDownEx1"
        Me.txtDay.Value = CType(2, Long)
        '
        'txtMonth
        '
        Me.txtMonth.BeepDisabled = False
        Me.txtMonth.ButtonColour = System.Drawing.Color.Empty
        Me.txtMonth.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMonth.ButtonTheme = CustomControl.fsButton.Themes.ThemeBlue
        Me.txtMonth.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMonth.Location = New System.Drawing.Point(92, 138)
        Me.txtMonth.Name = "txtMonth"
        Me.txtMonth.Size = New System.Drawing.Size(67, 116)
        Me.txtMonth.TabIndex = 21
        Me.txtMonth.Text = "UpDownEx1"
        Me.txtMonth.Value = CType(2, Long)
        '
        'txtYear
        '
        Me.txtYear.BeepDisabled = False
        Me.txtYear.ButtonColour = System.Drawing.Color.Empty
        Me.txtYear.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtYear.ButtonTheme = CustomControl.fsButton.Themes.ThemeBlue
        Me.txtYear.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtYear.Location = New System.Drawing.Point(168, 138)
        Me.txtYear.Name = "txtYear"
        Me.txtYear.Size = New System.Drawing.Size(100, 116)
        Me.txtYear.TabIndex = 22
        Me.txtYear.Text = "UpDownEx1"
        Me.txtYear.Value = CType(2, Long)
        '
        'txtHour
        '
        Me.txtHour.BeepDisabled = False
        Me.txtHour.ButtonColour = System.Drawing.Color.Empty
        Me.txtHour.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtHour.ButtonTheme = CustomControl.fsButton.Themes.ThemeBlue
        Me.txtHour.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHour.Location = New System.Drawing.Point(298, 138)
        Me.txtHour.Name = "txtHour"
        Me.txtHour.Size = New System.Drawing.Size(67, 116)
        Me.txtHour.TabIndex = 23
        Me.txtHour.Text = "UpDownEx1"
        Me.txtHour.Value = CType(2, Long)
        '
        'txtMinute
        '
        Me.txtMinute.BeepDisabled = False
        Me.txtMinute.ButtonColour = System.Drawing.Color.Empty
        Me.txtMinute.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinute.ButtonTheme = CustomControl.fsButton.Themes.ThemeBlue
        Me.txtMinute.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMinute.Location = New System.Drawing.Point(371, 138)
        Me.txtMinute.Name = "txtMinute"
        Me.txtMinute.Size = New System.Drawing.Size(67, 116)
        Me.txtMinute.TabIndex = 24
        Me.txtMinute.Text = "UpDownEx1"
        Me.txtMinute.Value = CType(2, Long)
        '
        'txtSecond
        '
        Me.txtSecond.BeepDisabled = False
        Me.txtSecond.ButtonColour = System.Drawing.Color.Empty
        Me.txtSecond.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSecond.ButtonTheme = CustomControl.fsButton.Themes.ThemeBlue
        Me.txtSecond.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSecond.Location = New System.Drawing.Point(445, 138)
        Me.txtSecond.Name = "txtSecond"
        Me.txtSecond.Size = New System.Drawing.Size(67, 116)
        Me.txtSecond.TabIndex = 25
        Me.txtSecond.Text = "UpDownEx1"
        Me.txtSecond.Value = CType(2, Long)
        '
        'btnSyncFromTimeServer
        '
        Me.btnSyncFromTimeServer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSyncFromTimeServer.Location = New System.Drawing.Point(137, 331)
        Me.btnSyncFromTimeServer.Name = "btnSyncFromTimeServer"
        Me.btnSyncFromTimeServer.Size = New System.Drawing.Size(146, 33)
        Me.btnSyncFromTimeServer.TabIndex = 26
        Me.btnSyncFromTimeServer.Text = "Sync From TimeServer"
        Me.btnSyncFromTimeServer.UseVisualStyleBackColor = True
        '
        'frmDateTime
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(527, 374)
        Me.Controls.Add(Me.btnSyncFromTimeServer)
        Me.Controls.Add(Me.txtSecond)
        Me.Controls.Add(Me.txtMinute)
        Me.Controls.Add(Me.txtHour)
        Me.Controls.Add(Me.txtYear)
        Me.Controls.Add(Me.txtMonth)
        Me.Controls.Add(Me.txtDay)
        Me.Controls.Add(Me.lblCurrent)
        Me.Controls.Add(Me.btnSyncFromMaster)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmDateTime"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Title = "Change Date Time"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.btnSyncFromMaster, 0)
        Me.Controls.SetChildIndex(Me.lblCurrent, 0)
        Me.Controls.SetChildIndex(Me.txtDay, 0)
        Me.Controls.SetChildIndex(Me.txtMonth, 0)
        Me.Controls.SetChildIndex(Me.txtYear, 0)
        Me.Controls.SetChildIndex(Me.txtHour, 0)
        Me.Controls.SetChildIndex(Me.txtMinute, 0)
        Me.Controls.SetChildIndex(Me.txtSecond, 0)
        Me.Controls.SetChildIndex(Me.btnSyncFromTimeServer, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnSyncFromMaster As System.Windows.Forms.Button
    Friend WithEvents lblCurrent As System.Windows.Forms.Label
    Friend WithEvents txtDay As CustomControl.UpDownEx
    Friend WithEvents txtMonth As CustomControl.UpDownEx
    Friend WithEvents txtYear As CustomControl.UpDownEx
    Friend WithEvents txtHour As CustomControl.UpDownEx
    Friend WithEvents txtMinute As CustomControl.UpDownEx
    Friend WithEvents txtSecond As CustomControl.UpDownEx
    Friend WithEvents btnSyncFromTimeServer As System.Windows.Forms.Button
End Class
