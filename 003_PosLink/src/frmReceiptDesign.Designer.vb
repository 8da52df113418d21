<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReceiptDesign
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
        Me.ReceiptDesign1 = New CustomControl.ReceiptDesign
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDescription = New CustomControl.InputBox
        Me.TriStateTreeViewEx1 = New CustomControl.TriStateTreeViewEx
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblCols = New System.Windows.Forms.Label
        Me.lblRows = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ReceiptDesign1
        '
        Me.ReceiptDesign1.AllowDrop = True
        Me.ReceiptDesign1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReceiptDesign1.AutoScroll = True
        Me.ReceiptDesign1.AutoScrollMinSize = New System.Drawing.Size(702, 786)
        Me.ReceiptDesign1.Cols = 47
        Me.ReceiptDesign1.GridSpacing = 14
        Me.ReceiptDesign1.Location = New System.Drawing.Point(12, 97)
        Me.ReceiptDesign1.Name = "ReceiptDesign1"
        Me.ReceiptDesign1.Rows = 47
        Me.ReceiptDesign1.Size = New System.Drawing.Size(456, 376)
        Me.ReceiptDesign1.TabIndex = 6
        Me.ReceiptDesign1.Text = "ReceiptDesign1"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(5, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 19)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.BeepDisabled = False
        Me.txtDescription.DallasFilterEnabled = False
        Me.txtDescription.DecimalPlaces = 0
        Me.txtDescription.Location = New System.Drawing.Point(113, 47)
        Me.txtDescription.MaxLength = 0
        Me.txtDescription.MultiLine = False
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDescription.PopupFontName = Nothing
        Me.txtDescription.PopupFontSize = 0.0!
        Me.txtDescription.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDescription.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupTheme = CType(0, CustomControl.fsButton.Themes)
        Me.txtDescription.PopupType = CType(2, CustomControl.InputBox.MaskOptions)
        Me.txtDescription.Size = New System.Drawing.Size(262, 22)
        Me.txtDescription.SwipeCardFilterEnabled = False
        Me.txtDescription.TabIndex = 10
        Me.txtDescription.Title = ""
        Me.txtDescription.WantButton = True
        '
        'TriStateTreeViewEx1
        '
        Me.TriStateTreeViewEx1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TriStateTreeViewEx1.ColStartPosition = 100
        Me.TriStateTreeViewEx1.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.TriStateTreeViewEx1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TriStateTreeViewEx1.FullRowSelect = True
        Me.TriStateTreeViewEx1.Location = New System.Drawing.Point(474, 97)
        Me.TriStateTreeViewEx1.Name = "TriStateTreeViewEx1"
        Me.TriStateTreeViewEx1.Size = New System.Drawing.Size(248, 376)
        Me.TriStateTreeViewEx1.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(381, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 21)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Rows:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(381, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 21)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Cols:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCols
        '
        Me.lblCols.Location = New System.Drawing.Point(457, 70)
        Me.lblCols.Name = "lblCols"
        Me.lblCols.Size = New System.Drawing.Size(70, 21)
        Me.lblCols.TabIndex = 15
        Me.lblCols.Text = "0"
        Me.lblCols.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRows
        '
        Me.lblRows.Location = New System.Drawing.Point(457, 49)
        Me.lblRows.Name = "lblRows"
        Me.lblRows.Size = New System.Drawing.Size(70, 21)
        Me.lblRows.TabIndex = 14
        Me.lblRows.Text = "0"
        Me.lblRows.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmReceiptDesign
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(738, 526)
        Me.Controls.Add(Me.lblCols)
        Me.Controls.Add(Me.lblRows)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TriStateTreeViewEx1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ReceiptDesign1)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmReceiptDesign"
        Me.OKButtonVisible = True
        Me.Title = "Receipt Design"
        Me.Controls.SetChildIndex(Me.ReceiptDesign1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TriStateTreeViewEx1, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.lblRows, 0)
        Me.Controls.SetChildIndex(Me.lblCols, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReceiptDesign1 As CustomControl.ReceiptDesign
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents TriStateTreeViewEx1 As CustomControl.TriStateTreeViewEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblCols As System.Windows.Forms.Label
    Friend WithEvents lblRows As System.Windows.Forms.Label
End Class
