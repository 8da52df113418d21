<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmJournalQuery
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.comFromClerk = New CustomControl.ComboBoxEx
        Me.dtFromDate = New System.Windows.Forms.DateTimePicker
        Me.lblFromDate = New System.Windows.Forms.Label
        Me.lblToDate = New System.Windows.Forms.Label
        Me.dtToDate = New System.Windows.Forms.DateTimePicker
        Me.chkSearchDates = New System.Windows.Forms.CheckBox
        Me.chkSearchTimes = New System.Windows.Forms.CheckBox
        Me.lblToTime = New System.Windows.Forms.Label
        Me.dtToTime = New System.Windows.Forms.DateTimePicker
        Me.lblFromTime = New System.Windows.Forms.Label
        Me.dtFromTime = New System.Windows.Forms.DateTimePicker
        Me.chkSearchClerks = New System.Windows.Forms.CheckBox
        Me.comToClerk = New CustomControl.ComboBoxEx
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(145, 146)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 24)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "From Clerk:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFromClerk
        '
        Me.comFromClerk.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFromClerk.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFromClerk.FormattingEnabled = True
        Me.comFromClerk.Location = New System.Drawing.Point(236, 145)
        Me.comFromClerk.Name = "comFromClerk"
        Me.comFromClerk.SelectedItemData = Nothing
        Me.comFromClerk.SelectedItemData2 = Nothing
        Me.comFromClerk.Size = New System.Drawing.Size(145, 23)
        Me.comFromClerk.TabIndex = 80
        '
        'dtFromDate
        '
        Me.dtFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFromDate.Location = New System.Drawing.Point(236, 87)
        Me.dtFromDate.Name = "dtFromDate"
        Me.dtFromDate.Size = New System.Drawing.Size(145, 22)
        Me.dtFromDate.TabIndex = 82
        '
        'lblFromDate
        '
        Me.lblFromDate.BackColor = System.Drawing.Color.Transparent
        Me.lblFromDate.Location = New System.Drawing.Point(142, 87)
        Me.lblFromDate.Name = "lblFromDate"
        Me.lblFromDate.Size = New System.Drawing.Size(88, 24)
        Me.lblFromDate.TabIndex = 83
        Me.lblFromDate.Text = "From Date:"
        Me.lblFromDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblToDate
        '
        Me.lblToDate.BackColor = System.Drawing.Color.Transparent
        Me.lblToDate.Location = New System.Drawing.Point(415, 87)
        Me.lblToDate.Name = "lblToDate"
        Me.lblToDate.Size = New System.Drawing.Size(65, 24)
        Me.lblToDate.TabIndex = 85
        Me.lblToDate.Text = "To Date:"
        Me.lblToDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtToDate
        '
        Me.dtToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtToDate.Location = New System.Drawing.Point(486, 88)
        Me.dtToDate.Name = "dtToDate"
        Me.dtToDate.Size = New System.Drawing.Size(145, 22)
        Me.dtToDate.TabIndex = 84
        '
        'chkSearchDates
        '
        Me.chkSearchDates.AutoSize = True
        Me.chkSearchDates.BackColor = System.Drawing.Color.Transparent
        Me.chkSearchDates.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSearchDates.Location = New System.Drawing.Point(21, 89)
        Me.chkSearchDates.Name = "chkSearchDates"
        Me.chkSearchDates.Size = New System.Drawing.Size(109, 20)
        Me.chkSearchDates.TabIndex = 86
        Me.chkSearchDates.Text = "Search Dates"
        Me.chkSearchDates.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSearchDates.UseVisualStyleBackColor = False
        '
        'chkSearchTimes
        '
        Me.chkSearchTimes.AutoSize = True
        Me.chkSearchTimes.BackColor = System.Drawing.Color.Transparent
        Me.chkSearchTimes.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSearchTimes.Location = New System.Drawing.Point(18, 118)
        Me.chkSearchTimes.Name = "chkSearchTimes"
        Me.chkSearchTimes.Size = New System.Drawing.Size(111, 20)
        Me.chkSearchTimes.TabIndex = 91
        Me.chkSearchTimes.Text = "Search Times"
        Me.chkSearchTimes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSearchTimes.UseVisualStyleBackColor = False
        '
        'lblToTime
        '
        Me.lblToTime.BackColor = System.Drawing.Color.Transparent
        Me.lblToTime.Location = New System.Drawing.Point(415, 116)
        Me.lblToTime.Name = "lblToTime"
        Me.lblToTime.Size = New System.Drawing.Size(65, 24)
        Me.lblToTime.TabIndex = 90
        Me.lblToTime.Text = "To Time:"
        Me.lblToTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtToTime
        '
        Me.dtToTime.CustomFormat = "HH:mm"
        Me.dtToTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtToTime.Location = New System.Drawing.Point(486, 117)
        Me.dtToTime.Name = "dtToTime"
        Me.dtToTime.ShowUpDown = True
        Me.dtToTime.Size = New System.Drawing.Size(145, 22)
        Me.dtToTime.TabIndex = 89
        '
        'lblFromTime
        '
        Me.lblFromTime.BackColor = System.Drawing.Color.Transparent
        Me.lblFromTime.Location = New System.Drawing.Point(142, 116)
        Me.lblFromTime.Name = "lblFromTime"
        Me.lblFromTime.Size = New System.Drawing.Size(88, 24)
        Me.lblFromTime.TabIndex = 88
        Me.lblFromTime.Text = "From Time:"
        Me.lblFromTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtFromTime
        '
        Me.dtFromTime.CustomFormat = "HH:mm"
        Me.dtFromTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtFromTime.Location = New System.Drawing.Point(236, 116)
        Me.dtFromTime.Name = "dtFromTime"
        Me.dtFromTime.ShowUpDown = True
        Me.dtFromTime.Size = New System.Drawing.Size(145, 22)
        Me.dtFromTime.TabIndex = 87
        '
        'chkSearchClerks
        '
        Me.chkSearchClerks.AutoSize = True
        Me.chkSearchClerks.BackColor = System.Drawing.Color.Transparent
        Me.chkSearchClerks.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSearchClerks.Location = New System.Drawing.Point(18, 148)
        Me.chkSearchClerks.Name = "chkSearchClerks"
        Me.chkSearchClerks.Size = New System.Drawing.Size(111, 20)
        Me.chkSearchClerks.TabIndex = 92
        Me.chkSearchClerks.Text = "Search Clerks"
        Me.chkSearchClerks.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSearchClerks.UseVisualStyleBackColor = False
        '
        'comToClerk
        '
        Me.comToClerk.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comToClerk.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comToClerk.FormattingEnabled = True
        Me.comToClerk.Location = New System.Drawing.Point(486, 145)
        Me.comToClerk.Name = "comToClerk"
        Me.comToClerk.SelectedItemData = Nothing
        Me.comToClerk.SelectedItemData2 = Nothing
        Me.comToClerk.Size = New System.Drawing.Size(145, 23)
        Me.comToClerk.TabIndex = 94
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(395, 146)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 24)
        Me.Label3.TabIndex = 93
        Me.Label3.Text = "To Clerk:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmJournalQuery
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(653, 369)
        Me.Controls.Add(Me.comToClerk)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkSearchClerks)
        Me.Controls.Add(Me.chkSearchTimes)
        Me.Controls.Add(Me.lblToTime)
        Me.Controls.Add(Me.dtToTime)
        Me.Controls.Add(Me.lblFromTime)
        Me.Controls.Add(Me.dtFromTime)
        Me.Controls.Add(Me.chkSearchDates)
        Me.Controls.Add(Me.lblToDate)
        Me.Controls.Add(Me.dtToDate)
        Me.Controls.Add(Me.lblFromDate)
        Me.Controls.Add(Me.dtFromDate)
        Me.Controls.Add(Me.comFromClerk)
        Me.Controls.Add(Me.Label2)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmJournalQuery"
        Me.Title = "Journal Query"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comFromClerk, 0)
        Me.Controls.SetChildIndex(Me.dtFromDate, 0)
        Me.Controls.SetChildIndex(Me.lblFromDate, 0)
        Me.Controls.SetChildIndex(Me.dtToDate, 0)
        Me.Controls.SetChildIndex(Me.lblToDate, 0)
        Me.Controls.SetChildIndex(Me.chkSearchDates, 0)
        Me.Controls.SetChildIndex(Me.dtFromTime, 0)
        Me.Controls.SetChildIndex(Me.lblFromTime, 0)
        Me.Controls.SetChildIndex(Me.dtToTime, 0)
        Me.Controls.SetChildIndex(Me.lblToTime, 0)
        Me.Controls.SetChildIndex(Me.chkSearchTimes, 0)
        Me.Controls.SetChildIndex(Me.chkSearchClerks, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comToClerk, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comFromClerk As CustomControl.ComboBoxEx
    Friend WithEvents dtFromDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFromDate As System.Windows.Forms.Label
    Friend WithEvents lblToDate As System.Windows.Forms.Label
    Friend WithEvents dtToDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkSearchDates As System.Windows.Forms.CheckBox
    Friend WithEvents chkSearchTimes As System.Windows.Forms.CheckBox
    Friend WithEvents lblToTime As System.Windows.Forms.Label
    Friend WithEvents dtToTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFromTime As System.Windows.Forms.Label
    Friend WithEvents dtFromTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkSearchClerks As System.Windows.Forms.CheckBox
    Friend WithEvents comToClerk As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
