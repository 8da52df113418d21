''' <summary>
''' Shows a confirmation popup that lists backed-up tracking records whose backup file exists, and
''' lets the user view each one as a receipt before answering OK or Cancel. The constructor walks
''' the supplied recordset to its end and turns each record with a matching .Bin file into a row
''' carrying the record as ItemData. Double-clicking a row rebuilds the file path from that record,
''' deserialises the transaction and shows the rendered receipt in a modal viewer. OK and Cancel
''' only close the form with the matching result.
''' </summary>
Public Class frmShowBackupTracks

    Private Sub frmIRCTrackSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The timeout is applied at load time, after construction has filled the list.
        Me.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
    End Sub
    Sub New(ByVal rstTrackMaster As EposDatabase.cTrackingMaster)
        MyBase.New()
        InitializeComponent()
        SetControlFonts()
        ' The sample strings size each column. For example, "000.00XX" fits a two-decimal amount.
        ' The value and item-count columns are right-aligned.
        Me.RoundedListview1.AddCol(1, 1, "TrackTypeXXX", StringAlignment.Near, "Track")
        Me.RoundedListview1.AddCol(2, 1, "000.00XX", StringAlignment.Far, EposDatabase.cUsrTxt.Txt("Value"))
        Me.RoundedListview1.AddCol(3, 1, "XXXXXX", StringAlignment.Far, EposDatabase.cUsrTxt.Txt("Items"))
        Me.RoundedListview1.SizeToCols(1)
        Me.RoundedListview1.ShowHeaders = True
        Me.RoundedListview1.ItemPadding = 10
        Me.Title = "The Following Tracks Will Be Made Live Continue ?"
        Me.RoundedListview1.NoRecordsText = "No Backup Tracks Available"
        ' This consumes the recordset: when the constructor returns it sits at EOF, so the caller
        ' must reposition it before reusing it.
        If (Not rstTrackMaster.EOF) Then
            While Not rstTrackMaster.EOF
                Dim objTrackMasterRec As New EposDatabase.cTrackMasterRec
                objTrackMasterRec.InitFromDatabase(rstTrackMaster)
                ' The path is built by plain concatenation. A FileName of T1 gives szAppPath
                ' followed by TrackMasterBackup\T1.Bin, so szAppPath must already end with a
                ' separator.
                If (EposDatabase.cUtilities.FileExists(gblOptions.szAppPath & "TrackMasterBackup\" & objTrackMasterRec.FileName & ".Bin")) Then

                    Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, objTrackMasterRec.TypeString)
                    objItem.SetItem(2, 1, objTrackMasterRec.m_dSubTotal)
                    objItem.SetItem(3, 1, objTrackMasterRec.PLUCount)
                    objItem.ItemData = objTrackMasterRec
                    Me.RoundedListview1.AddItem(objItem)
                End If
                ' The advance sits outside the file check, so records without a backup file still
                ' move the cursor on and the loop cannot stall.
                rstTrackMaster.MoveNext()
            End While
        End If
    End Sub

    Private Sub frmShowBackupTracks_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Me.CloseForm(DialogResult.OK)
    End Sub

    Private Sub frmShowBackupTracks_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        Dim cListItem As CustomControl.RoundedListview.RoundedListViewItem = e.Item
        If (cListItem IsNot Nothing) Then
            Dim objTrackMasterRec As EposDatabase.cTrackMasterRec = CType(cListItem.ItemData, EposDatabase.cTrackMasterRec)
            Dim szTrackFile As String = gblOptions.szAppPath & "TrackMasterBackup\" & objTrackMasterRec.FileName & ".Bin"
            ' The file is checked again because it may have been removed since the list was built.
            If (EposDatabase.cUtilities.FileExists(szTrackFile)) Then
                Dim objTransaction As EposDatabase.cTransaction = EposDatabase.cTransaction.Deserialize(szTrackFile, False, Nothing)
                If (objTransaction IsNot Nothing) Then
                    ' PrintReceipt is used here to obtain a PrintDocument for on-screen viewing.
                    ' If it returns no document, nothing is shown.
                    Dim printResult As cPrinting.cPrintResult = cPrinting.PrintReceipt(objTransaction, False, False, False, Nothing, 0, 0, 0L, cPrinting.eNumTaxFormat.eNormal, 0, True, True, True, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, String.Empty, DateTime.Now, True, Nothing, Nothing, Nothing, False)
                    If (printResult.PrintDocument IsNot Nothing) Then
                        Dim frmView_ As New frmViewReceipt(printResult.PrintDocument, False, True)
                        frmView_.TopMost = True
                        frmView_.WantExitButton = True
                        frmView_.btnOK.Text = "OK"
                        frmView_.BringToFront()
                        ' The viewer runs modally over this form and is disposed as soon as it
                        ' closes.
                        frmView_.ShowDialog(Me)
                        Dim eResult As DialogResult = frmView_.DialogResult
                        frmView_.Dispose()
                    End If
                End If
            End If
        End If
    End Sub

End Class
