<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCaptureCreditCardDetails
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtCardNo = New CustomControl.InputBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtCustomerName = New CustomControl.InputBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtStartDate = New CustomControl.InputBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtEndDate = New CustomControl.InputBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtCV2 = New CustomControl.InputBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtIssueNo = New CustomControl.InputBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtToken = New CustomControl.InputBox
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(14, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(201, 30)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Card Number"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCardNo
        '
        Me.txtCardNo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCardNo.BackColor = System.Drawing.Color.Transparent
        Me.txtCardNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCardNo.Location = New System.Drawing.Point(221, 50)
        Me.txtCardNo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCardNo.Name = "txtCardNo"
        Me.txtCardNo.PopupType = CustomControl.InputBox.MaskOptions.NumericOnly
        Me.txtCardNo.Size = New System.Drawing.Size(382, 30)
        Me.txtCardNo.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(14, 82)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(201, 30)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Customer Name:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomerName
        '
        Me.txtCustomerName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCustomerName.BackColor = System.Drawing.Color.Transparent
        Me.txtCustomerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomerName.Location = New System.Drawing.Point(221, 82)
        Me.txtCustomerName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCustomerName.Name = "txtCustomerName"
        Me.txtCustomerName.PopupType = CustomControl.InputBox.MaskOptions.AllCharacters
        Me.txtCustomerName.Size = New System.Drawing.Size(382, 30)
        Me.txtCustomerName.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(14, 114)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(201, 30)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Start Date (MMYY)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStartDate
        '
        Me.txtStartDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStartDate.BackColor = System.Drawing.Color.Transparent
        Me.txtStartDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStartDate.Location = New System.Drawing.Point(221, 114)
        Me.txtStartDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtStartDate.MaxLength = 4
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.PopupType = CustomControl.InputBox.MaskOptions.NumericOnly
        Me.txtStartDate.Size = New System.Drawing.Size(123, 30)
        Me.txtStartDate.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(14, 146)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(201, 30)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "End Date (MMYY)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEndDate
        '
        Me.txtEndDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEndDate.BackColor = System.Drawing.Color.Transparent
        Me.txtEndDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEndDate.Location = New System.Drawing.Point(221, 146)
        Me.txtEndDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtEndDate.MaxLength = 4
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.PopupType = CustomControl.InputBox.MaskOptions.NumericOnly
        Me.txtEndDate.Size = New System.Drawing.Size(123, 30)
        Me.txtEndDate.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(14, 179)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(201, 30)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "CV2:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCV2
        '
        Me.txtCV2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCV2.BackColor = System.Drawing.Color.Transparent
        Me.txtCV2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCV2.Location = New System.Drawing.Point(221, 179)
        Me.txtCV2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCV2.MaxLength = 3
        Me.txtCV2.Name = "txtCV2"
        Me.txtCV2.PopupType = CustomControl.InputBox.MaskOptions.NumericOnly
        Me.txtCV2.Size = New System.Drawing.Size(123, 30)
        Me.txtCV2.TabIndex = 15
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(14, 213)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(201, 30)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Issue No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIssueNo
        '
        Me.txtIssueNo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIssueNo.BackColor = System.Drawing.Color.Transparent
        Me.txtIssueNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIssueNo.Location = New System.Drawing.Point(221, 213)
        Me.txtIssueNo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtIssueNo.MaxLength = 3
        Me.txtIssueNo.Name = "txtIssueNo"
        Me.txtIssueNo.PopupType = CustomControl.InputBox.MaskOptions.NumericOnly
        Me.txtIssueNo.Size = New System.Drawing.Size(123, 30)
        Me.txtIssueNo.TabIndex = 17
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(14, 248)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(201, 30)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Token:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtToken
        '
        Me.txtToken.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtToken.BackColor = System.Drawing.Color.Transparent
        Me.txtToken.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtToken.Location = New System.Drawing.Point(221, 248)
        Me.txtToken.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtToken.Name = "txtToken"
        Me.txtToken.PopupType = CustomControl.InputBox.MaskOptions.AllCharacters
        Me.txtToken.Size = New System.Drawing.Size(382, 30)
        Me.txtToken.TabIndex = 19
        '
        'frmCaptureCreditCardDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(663, 375)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtToken)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtIssueNo)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtCV2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtEndDate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtStartDate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtCustomerName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtCardNo)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmCaptureCreditCardDetails"
        Me.Title = "Enter Credit Card Details Or Swipe Card"
        Me.Controls.SetChildIndex(Me.txtCardNo, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtCustomerName, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtStartDate, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtEndDate, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtCV2, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtIssueNo, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtToken, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCardNo As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCustomerName As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtStartDate As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEndDate As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCV2 As CustomControl.InputBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtIssueNo As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtToken As CustomControl.InputBox
End Class
