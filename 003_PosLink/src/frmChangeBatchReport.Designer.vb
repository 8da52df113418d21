<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeBatchReport
    Inherits frmProgramBase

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
        Me.txtAdjID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.ComReportSubOffset01 = New CustomControl.ComboBoxEx()
        Me.ComReportOffset01 = New CustomControl.ComboBoxEx()
        Me.comReportType01 = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkShowTotal = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComReportSubOffset02 = New CustomControl.ComboBoxEx()
        Me.chkShowPercentage = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.comCustomOperator = New CustomControl.ComboBoxEx()
        Me.comCustomTotalizer = New CustomControl.ComboBoxEx()
        Me.chkHideSection = New System.Windows.Forms.CheckBox()
        Me.chkMultiSelectOffset1 = New System.Windows.Forms.CheckBox()
        Me.chkMultiSelectOffset2 = New System.Windows.Forms.CheckBox()
        Me.chkMultiSelectOffset3 = New System.Windows.Forms.CheckBox()
        Me.chkHideQty = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'txtAdjID
        '
        Me.txtAdjID.AcceptsReturn = True
        Me.txtAdjID.Location = New System.Drawing.Point(145, 34)
        Me.txtAdjID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtAdjID.Name = "txtAdjID"
        Me.txtAdjID.ReadOnly = True
        Me.txtAdjID.Size = New System.Drawing.Size(102, 21)
        Me.txtAdjID.TabIndex = 49
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(40, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 17)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Report No:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(45, 69)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(89, 22)
        Me.Label12.TabIndex = 47
        Me.Label12.Text = "Title:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(145, 69)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.eNewLook
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.eAllChrs
        Me.txtDescription.Size = New System.Drawing.Size(258, 22)
        Me.txtDescription.TabIndex = 103
        '
        'ComReportSubOffset01
        '
        Me.ComReportSubOffset01.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComReportSubOffset01.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComReportSubOffset01.FormattingEnabled = True
        Me.ComReportSubOffset01.Location = New System.Drawing.Point(145, 164)
        Me.ComReportSubOffset01.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComReportSubOffset01.Name = "ComReportSubOffset01"
        Me.ComReportSubOffset01.Size = New System.Drawing.Size(258, 22)
        Me.ComReportSubOffset01.TabIndex = 146
        '
        'ComReportOffset01
        '
        Me.ComReportOffset01.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComReportOffset01.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComReportOffset01.FormattingEnabled = True
        Me.ComReportOffset01.Location = New System.Drawing.Point(145, 138)
        Me.ComReportOffset01.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComReportOffset01.Name = "ComReportOffset01"
        Me.ComReportOffset01.Size = New System.Drawing.Size(258, 22)
        Me.ComReportOffset01.TabIndex = 145
        '
        'comReportType01
        '
        Me.comReportType01.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comReportType01.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comReportType01.FormattingEnabled = True
        Me.comReportType01.Location = New System.Drawing.Point(145, 95)
        Me.comReportType01.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comReportType01.Name = "comReportType01"
        Me.comReportType01.Size = New System.Drawing.Size(258, 22)
        Me.comReportType01.TabIndex = 144
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(45, 95)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 22)
        Me.Label3.TabIndex = 147
        Me.Label3.Text = "Report Type:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(45, 138)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(89, 22)
        Me.Label4.TabIndex = 148
        Me.Label4.Text = "Offset 1:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(45, 164)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 22)
        Me.Label5.TabIndex = 149
        Me.Label5.Text = "Offset 2:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkShowTotal
        '
        Me.chkShowTotal.AutoSize = True
        Me.chkShowTotal.Location = New System.Drawing.Point(66, 229)
        Me.chkShowTotal.Name = "chkShowTotal"
        Me.chkShowTotal.Size = New System.Drawing.Size(87, 19)
        Me.chkShowTotal.TabIndex = 150
        Me.chkShowTotal.Text = "Show Total"
        Me.chkShowTotal.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(45, 190)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(89, 22)
        Me.Label6.TabIndex = 152
        Me.Label6.Text = "Offset 3:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ComReportSubOffset02
        '
        Me.ComReportSubOffset02.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComReportSubOffset02.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComReportSubOffset02.FormattingEnabled = True
        Me.ComReportSubOffset02.Location = New System.Drawing.Point(145, 190)
        Me.ComReportSubOffset02.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComReportSubOffset02.Name = "ComReportSubOffset02"
        Me.ComReportSubOffset02.Size = New System.Drawing.Size(258, 22)
        Me.ComReportSubOffset02.TabIndex = 151
        '
        'chkShowPercentage
        '
        Me.chkShowPercentage.AutoSize = True
        Me.chkShowPercentage.Location = New System.Drawing.Point(159, 229)
        Me.chkShowPercentage.Name = "chkShowPercentage"
        Me.chkShowPercentage.Size = New System.Drawing.Size(123, 19)
        Me.chkShowPercentage.TabIndex = 153
        Me.chkShowPercentage.Text = "Show Percentage"
        Me.chkShowPercentage.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(49, 285)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(358, 22)
        Me.Label7.TabIndex = 155
        Me.Label7.Text = "Custom Totalizer"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'comCustomOperator
        '
        Me.comCustomOperator.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCustomOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCustomOperator.FormattingEnabled = True
        Me.comCustomOperator.Location = New System.Drawing.Point(48, 309)
        Me.comCustomOperator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comCustomOperator.Name = "comCustomOperator"
        Me.comCustomOperator.Size = New System.Drawing.Size(148, 22)
        Me.comCustomOperator.TabIndex = 154
        '
        'comCustomTotalizer
        '
        Me.comCustomTotalizer.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCustomTotalizer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCustomTotalizer.FormattingEnabled = True
        Me.comCustomTotalizer.Location = New System.Drawing.Point(202, 309)
        Me.comCustomTotalizer.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comCustomTotalizer.Name = "comCustomTotalizer"
        Me.comCustomTotalizer.Size = New System.Drawing.Size(243, 22)
        Me.comCustomTotalizer.TabIndex = 156
        '
        'chkHideSection
        '
        Me.chkHideSection.AutoSize = True
        Me.chkHideSection.Location = New System.Drawing.Point(285, 229)
        Me.chkHideSection.Name = "chkHideSection"
        Me.chkHideSection.Size = New System.Drawing.Size(96, 19)
        Me.chkHideSection.TabIndex = 157
        Me.chkHideSection.Text = "Hide Section"
        Me.chkHideSection.UseVisualStyleBackColor = True
        '
        'chkMultiSelectOffset1
        '
        Me.chkMultiSelectOffset1.AutoSize = True
        Me.chkMultiSelectOffset1.Location = New System.Drawing.Point(418, 141)
        Me.chkMultiSelectOffset1.Name = "chkMultiSelectOffset1"
        Me.chkMultiSelectOffset1.Size = New System.Drawing.Size(134, 19)
        Me.chkMultiSelectOffset1.TabIndex = 158
        Me.chkMultiSelectOffset1.Text = "Multi Select Offset 1"
        Me.chkMultiSelectOffset1.UseVisualStyleBackColor = True
        '
        'chkMultiSelectOffset2
        '
        Me.chkMultiSelectOffset2.AutoSize = True
        Me.chkMultiSelectOffset2.Location = New System.Drawing.Point(418, 166)
        Me.chkMultiSelectOffset2.Name = "chkMultiSelectOffset2"
        Me.chkMultiSelectOffset2.Size = New System.Drawing.Size(134, 19)
        Me.chkMultiSelectOffset2.TabIndex = 159
        Me.chkMultiSelectOffset2.Text = "Multi Select Offset 2"
        Me.chkMultiSelectOffset2.UseVisualStyleBackColor = True
        '
        'chkMultiSelectOffset3
        '
        Me.chkMultiSelectOffset3.AutoSize = True
        Me.chkMultiSelectOffset3.Location = New System.Drawing.Point(418, 191)
        Me.chkMultiSelectOffset3.Name = "chkMultiSelectOffset3"
        Me.chkMultiSelectOffset3.Size = New System.Drawing.Size(134, 19)
        Me.chkMultiSelectOffset3.TabIndex = 160
        Me.chkMultiSelectOffset3.Text = "Multi Select Offset 3"
        Me.chkMultiSelectOffset3.UseVisualStyleBackColor = True
        '
        'chkHideQty
        '
        Me.chkHideQty.AutoSize = True
        Me.chkHideQty.Location = New System.Drawing.Point(66, 259)
        Me.chkHideQty.Name = "chkHideQty"
        Me.chkHideQty.Size = New System.Drawing.Size(72, 19)
        Me.chkHideQty.TabIndex = 161
        Me.chkHideQty.Text = "Hide Qty"
        Me.chkHideQty.UseVisualStyleBackColor = True
        '
        'frmChangeBatchReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(575, 385)
        Me.Controls.Add(Me.chkHideQty)
        Me.Controls.Add(Me.chkMultiSelectOffset3)
        Me.Controls.Add(Me.chkMultiSelectOffset2)
        Me.Controls.Add(Me.chkMultiSelectOffset1)
        Me.Controls.Add(Me.chkHideSection)
        Me.Controls.Add(Me.comCustomTotalizer)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.comCustomOperator)
        Me.Controls.Add(Me.chkShowPercentage)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ComReportSubOffset02)
        Me.Controls.Add(Me.chkShowTotal)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ComReportSubOffset01)
        Me.Controls.Add(Me.ComReportOffset01)
        Me.Controls.Add(Me.comReportType01)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.txtAdjID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label12)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeBatchReport"
        Me.OKButtonVisible = True
        Me.Title = "Change Batch Report"
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtAdjID, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.comReportType01, 0)
        Me.Controls.SetChildIndex(Me.ComReportOffset01, 0)
        Me.Controls.SetChildIndex(Me.ComReportSubOffset01, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.chkShowTotal, 0)
        Me.Controls.SetChildIndex(Me.ComReportSubOffset02, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.chkShowPercentage, 0)
        Me.Controls.SetChildIndex(Me.comCustomOperator, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.comCustomTotalizer, 0)
        Me.Controls.SetChildIndex(Me.chkHideSection, 0)
        Me.Controls.SetChildIndex(Me.chkMultiSelectOffset1, 0)
        Me.Controls.SetChildIndex(Me.chkMultiSelectOffset2, 0)
        Me.Controls.SetChildIndex(Me.chkMultiSelectOffset3, 0)
        Me.Controls.SetChildIndex(Me.chkHideQty, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtAdjID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents ComReportSubOffset01 As CustomControl.ComboBoxEx
    Friend WithEvents ComReportOffset01 As CustomControl.ComboBoxEx
    Friend WithEvents comReportType01 As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkShowTotal As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ComReportSubOffset02 As CustomControl.ComboBoxEx
    Friend WithEvents chkShowPercentage As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents comCustomOperator As CustomControl.ComboBoxEx
    Friend WithEvents comCustomTotalizer As CustomControl.ComboBoxEx
    Friend WithEvents chkHideSection As System.Windows.Forms.CheckBox
    Friend WithEvents chkMultiSelectOffset1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMultiSelectOffset2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMultiSelectOffset3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkHideQty As System.Windows.Forms.CheckBox
End Class
