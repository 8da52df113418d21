Imports System.Windows.Forms
Imports CustomControl

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRoomChargeCodeMappingsEdit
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
        Me.comSeatingArea = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comShiftNo = New CustomControl.ComboBoxEx()
        Me.lblShiftNo = New System.Windows.Forms.Label()
        Me.comMapping = New CustomControl.ComboBoxEx()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'comSeatingArea
        '
        Me.comSeatingArea.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSeatingArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSeatingArea.FormattingEnabled = True
        Me.comSeatingArea.Location = New System.Drawing.Point(172, 51)
        Me.comSeatingArea.Name = "comSeatingArea"
        Me.comSeatingArea.Size = New System.Drawing.Size(255, 22)
        Me.comSeatingArea.TabIndex = 92
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(26, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(140, 22)
        Me.Label4.TabIndex = 91
        Me.Label4.Text = "Seating Area:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comShiftNo
        '
        Me.comShiftNo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comShiftNo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comShiftNo.FormattingEnabled = True
        Me.comShiftNo.Location = New System.Drawing.Point(172, 79)
        Me.comShiftNo.Name = "comShiftNo"
        Me.comShiftNo.Size = New System.Drawing.Size(255, 22)
        Me.comShiftNo.TabIndex = 94
        '
        'lblShiftNo
        '
        Me.lblShiftNo.Location = New System.Drawing.Point(26, 79)
        Me.lblShiftNo.Name = "lblShiftNo"
        Me.lblShiftNo.Size = New System.Drawing.Size(140, 22)
        Me.lblShiftNo.TabIndex = 93
        Me.lblShiftNo.Text = "Shift No:"
        Me.lblShiftNo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMapping
        '
        Me.comMapping.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comMapping.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comMapping.FormattingEnabled = True
        Me.comMapping.Location = New System.Drawing.Point(172, 107)
        Me.comMapping.Name = "comMapping"
        Me.comMapping.Size = New System.Drawing.Size(255, 22)
        Me.comMapping.TabIndex = 96
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(26, 107)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(140, 22)
        Me.Label1.TabIndex = 95
        Me.Label1.Text = "Mapping:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmRoomChargeCodeMappingsEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(449, 204)
        Me.Controls.Add(Me.comMapping)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comShiftNo)
        Me.Controls.Add(Me.lblShiftNo)
        Me.Controls.Add(Me.comSeatingArea)
        Me.Controls.Add(Me.Label4)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmRoomChargeCodeMappingsEdit"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Title = "Tax Group Link"
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.comSeatingArea, 0)
        Me.Controls.SetChildIndex(Me.lblShiftNo, 0)
        Me.Controls.SetChildIndex(Me.comShiftNo, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comMapping, 0)
        Me.ResumeLayout(False)

End Sub
    Friend WithEvents comSeatingArea As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comShiftNo As CustomControl.ComboBoxEx
    Friend WithEvents lblShiftNo As System.Windows.Forms.Label
    Friend WithEvents comMapping As CustomControl.ComboBoxEx
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
