''' <summary>
''' Shows the print spooler: the reports kept under SpooledFiles (PrintSpooler rows), newest first;
''' Print sends the chosen one to the terminal's receipt printer.
''' </summary>
Partial Public Class frmPrintSpooler
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        lstSpooled.AddCol(1, 1, "XX/XX/XXXX XX:XX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Date"))
        lstSpooled.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Report"))
        lstSpooled.AddCol(3, 1, "XXXXXX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Clerk"))
        lstSpooled.ItemPadding = 10
        lstSpooled.NoRecordsText = EposDatabase.cUsrTxt.Txt("No Spooled Reports")
        Dim objSpooler As New EposDatabase.cPrintSpooler
        If objSpooler.Open("SELECT * FROM PrintSpooler ORDER BY ReportDateTime DESC", True) Then
            Do While Not objSpooler.EOF
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                objItem.SetItem(1, 1, objSpooler.DateValue("ReportDateTime").ToString("dd/MM/yyyy HH:mm"))
                objItem.SetItem(2, 1, objSpooler.StringValue("ReportTitle"))
                objItem.SetItem(3, 1, objSpooler.LongValue("SpooledByClerk"))
                objItem.ItemData = objSpooler.StringValue("ReportFileName")
                lstSpooled.AddItem(objItem)
                objSpooler.MoveNext()
            Loop
        End If
        objSpooler.Close()
    End Sub

    Private Sub frmPrintSpooler_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Reads the chosen report back from its file and prints it; a failure is shown and the list
    ''' stays open.
    ''' </summary>
    Private Sub frmPrintSpooler_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = lstSpooled.SelectedItem
        If objItem Is Nothing Then Exit Sub
        Dim objDoc As cPrintDocument = cPrintDocument.DeSerialize(gblOptions.szAppPath & "SpooledFiles\" & CStr(objItem.ItemData) & ".Bin")
        Dim szError As String = EposDatabase.cUsrTxt.Txt("Report File Not Found")
        If objDoc IsNot Nothing Then
            objDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
            If objDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR, True, szError) Then Exit Sub
        End If
        ShowError(EposDatabase.cUsrTxt.Txt("Print Spooler"), szError)
    End Sub
End Class
