''' <summary>
''' Chooses programs to print and fills the report viewer passed in; OK prints what it holds.
''' </summary>
Partial Public Class frmPrintProgram
    Private m_objReportViewer As CustomControl.ReportView

    Public Sub New(ByVal objReportViewer As CustomControl.ReportView)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objReportViewer = objReportViewer
    End Sub
End Class
