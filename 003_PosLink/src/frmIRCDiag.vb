''' <summary>
''' Diagnostics of the link to one terminal.
''' </summary>
Partial Public Class frmIRCDiag
    Private m_szAppPath As String
    Private m_objEcr As EposDatabase.cECRRec

    Public Sub New(ByVal szAppPath As String, ByVal objEcr As EposDatabase.cECRRec)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_szAppPath = szAppPath
        m_objEcr = objEcr
    End Sub
End Class
