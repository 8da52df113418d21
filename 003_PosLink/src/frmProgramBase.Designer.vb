<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgramBase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (m_objTitlePromptFormat IsNot Nothing) Then
            m_objTitlePromptFormat.Dispose()
            m_objTitlePromptFormat = Nothing
        End If

        If (m_objTitleBrush IsNot Nothing) Then
            m_objTitleBrush.Dispose()
            m_objTitleBrush = Nothing
        End If

        If (m_objBaseDraw IsNot Nothing) Then
            m_objBaseDraw.Dispose()
            m_objBaseDraw = Nothing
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
        Me.btnCancel = New CustomControl.fsButton()
        Me.btnOK = New CustomControl.fsButton()
        Me.btnDelete = New CustomControl.fsButton()
        Me.btnCopy = New CustomControl.fsButton()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.BackColor = System.Drawing.Color.Transparent
        Me.btnCancel.BeepDisabled = False
        Me.btnCancel.ButtonImage = Nothing
        Me.btnCancel.ButtonTheme = CustomControl.fsButton.Themes.eStyle8
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ImagePosition = CustomControl.Theme.ImagePosition.eTextWithImage
        Me.btnCancel.IsButtonDown = False
        Me.btnCancel.Location = New System.Drawing.Point(373, 300)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(84, 33)
        Me.btnCancel.StickyKey = False
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnCancel.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnOK.BackColor = System.Drawing.Color.Transparent
        Me.btnOK.BeepDisabled = False
        Me.btnOK.ButtonImage = Nothing
        Me.btnOK.ButtonTheme = CustomControl.fsButton.Themes.eStyle8
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ImagePosition = CustomControl.Theme.ImagePosition.eTextWithImage
        Me.btnOK.IsButtonDown = False
        Me.btnOK.Location = New System.Drawing.Point(461, 300)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(2)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(84, 33)
        Me.btnOK.StickyKey = False
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "Save"
        Me.btnOK.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnOK.Visible = False
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnDelete.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete.BeepDisabled = False
        Me.btnDelete.ButtonImage = Nothing
        Me.btnDelete.ButtonTheme = CustomControl.fsButton.Themes.eStyle8
        Me.btnDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelete.ImagePosition = CustomControl.Theme.ImagePosition.eTextWithImage
        Me.btnDelete.IsButtonDown = False
        Me.btnDelete.Location = New System.Drawing.Point(285, 300)
        Me.btnDelete.Margin = New System.Windows.Forms.Padding(2)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(84, 33)
        Me.btnDelete.StickyKey = False
        Me.btnDelete.TabIndex = 5
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnDelete.Visible = False
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCopy.BackColor = System.Drawing.Color.Transparent
        Me.btnCopy.BeepDisabled = False
        Me.btnCopy.ButtonImage = Nothing
        Me.btnCopy.ButtonTheme = CustomControl.fsButton.Themes.eStyle8
        Me.btnCopy.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopy.ImagePosition = CustomControl.Theme.ImagePosition.eTextWithImage
        Me.btnCopy.IsButtonDown = False
        Me.btnCopy.Location = New System.Drawing.Point(197, 300)
        Me.btnCopy.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(84, 33)
        Me.btnCopy.StickyKey = False
        Me.btnCopy.TabIndex = 6
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnCopy.Visible = False
        '
        'frmProgramBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(556, 344)
        Me.Controls.Add(Me.btnCopy)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "frmProgramBase"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As CustomControl.fsButton
    Friend WithEvents btnCancel As CustomControl.fsButton
    Friend WithEvents btnDelete As CustomControl.fsButton
    Friend WithEvents btnCopy As CustomControl.fsButton

End Class
