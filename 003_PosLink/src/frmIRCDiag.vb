''' <summary>
''' Diagnostics of the link to one terminal: what the terminal network holds on it.
''' </summary>
Partial Public Class frmIRCDiag
    Private m_szAppPath As String
    Private m_objEcr As EposDatabase.cECRRec

    Public Sub New(ByVal szAppPath As String, ByVal objEcr As EposDatabase.cECRRec)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_szAppPath = szAppPath
        m_objEcr = objEcr

        ' The list is filled once, at construction, so it shows the terminal's record as it was
        ' when the form opened.
        Title = m_objEcr.FormattedDescriptionWithNo
        ' Column 1 holds each detail's name and column 2 its value, the order AddDetail fills them
        ' in.
        lstDetails.AddCol(1, 1, "XXXXXXXXXXXXXXXXXX", StringAlignment.Near, String.Empty)
        lstDetails.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, String.Empty)
        lstDetails.ItemPadding = 10
        AddDetail("Status", m_objEcr.OnLineString)
        AddDetail("Type", m_objEcr.MasterSlaveString)
        AddDetail("IP", m_objEcr.IPAddress)
        AddDetail("Licence", CStr(m_objEcr.LicenceNo))
        AddDetail("Version", m_objEcr.PosLinkVersion)
        AddDetail("Platform", m_objEcr.PlatFormString)
        ' A year of 1900 or earlier shows as blank rather than as a date, so an unset time such as
        ' 01/01/0001 shows an empty value.
        AddDetail("Last Table Stored", If(m_objEcr.LastTableStoredTime.Year > 1900, m_objEcr.LastTableStoredTime.ToString("dd/MM/yyyy HH:mm:ss"), String.Empty))
    End Sub

    Private Sub AddDetail(ByVal szName As String, ByVal szValue As String)
        Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
        ' Only the name is passed through cUsrTxt.Txt, and the value is shown exactly as given.
        objItem.SetItem(1, 1, EposDatabase.cUsrTxt.Txt(szName))
        objItem.SetItem(2, 1, szValue)
        lstDetails.AddItem(objItem)
    End Sub

    Private Sub frmIRCDiag_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub
End Class
