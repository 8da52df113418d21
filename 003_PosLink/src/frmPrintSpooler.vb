''' <summary>
''' Shows the print spooler.
''' </summary>
Partial Public Class frmPrintSpooler
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
End Class
