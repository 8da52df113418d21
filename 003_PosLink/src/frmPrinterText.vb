' Edits the printed text lines for one text type, identified by m_lCurrentOffset, as rows of
' lstLines whose Tag holds each detail record. LoadRecord reads the head row and then the detail
' rows, ordered by LineNum, into the list. The add, edit, delete and move handlers change only the
' list. SaveRecord writes the head row and replaces all detail rows from the list's order.
' Selecting TabPage2 runs OnPreview, which copies the list into the detail cache with new line
' numbers and prints a sample transaction into ReportView1. LoadRecord sets m_lCurrentOffset,
' which every other path reads, so it has to run first.
Imports EposDatabase

Public Class frmPrinterText

   ''' <summary>
   ''' Head-table wrapper, opened and closed within each load or save call rather than kept open
   ''' between calls.
   ''' </summary>
   Dim m_rstPrinterTextHead As New cPrinterTextHead
   ''' <summary>
   ''' Detail-table wrapper, used as a recordset in LoadRecord and for its cache in OnPreview and
   ''' SaveRecord.
   ''' </summary>
   Dim m_rstPrinterTextDet As New cPrinterTextDetail

   Public Sub New()

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

   End Sub

   ''' <summary>
   ''' Builds a sample receipt from the unsaved list and renders it into ReportView1, so the
   ''' operator sees the lines before saving.
   ''' </summary>
   Private Sub OnPreview()

      ' Clears the cached detail rows for this text type before they are added back from the list,
      ' so the cache reflects the list's lines rather than older ones.
      m_rstPrinterTextDet.RemoveCacheRec(m_lCurrentOffset)

      Dim cDetRec As cPrinterTextDetail.cPrinterTextDetailRec

      Dim iLineNum As Integer = 1
      For Each itm As ListViewItem In Me.lstLines.Items
         cDetRec = itm.Tag
         If cDetRec IsNot Nothing Then
            cDetRec.m_iLineNum = iLineNum
            m_rstPrinterTextDet.UpdateCacheRec(cDetRec)
            iLineNum = iLineNum + 1
         End If
      Next

        'Setup Report
      Me.ReportView1.Font = CustomControl.cFonts.GetFont("Courier New", 8, FontStyle.Regular)
      Me.ReportView1.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
      Me.ReportView1.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
        
        'Load Dummy Report
      Dim szDummy As String = String.Empty
      ' Pads an empty string to 52 'X' characters, giving a fixed-length sample whose rendered
      ' width can be measured.
      szDummy = szDummy.PadLeft(52, "X"c)
      Dim iWidth As Single = Me.ReportView1.GetCharWidth(szDummy, -1, FontStyle.Regular)
      Dim dblCharSize As Single
      Try
         ' Divides the measured width by 47 to get the per-character size passed to Preview, so a
         ' width of 470 gives 10; if the division raises an exception, 10 is used instead.
         dblCharSize = iWidth / 47
      Catch ex As Exception
         dblCharSize = 10
      End Try

        'Create a fake transaction item...
      Dim cTrans As New cTransaction(cTransaction.eTrackType.ENormalTrade, _
                  gblOptions.objCurrentClerk.ClerkID, _
                  gblOptions.objCurrentClerk.ClerkID, _
                  gblOptions.cThisECR.EcrNo, _
                  False, _
                  gblOptions.cThisECR.EcrLocation, _
                  False, _
                  0)

        'Add items from here...
      Dim rstPlu As cPluRec() = New cPlu().GetCache
      ' Only the first ten PLUs with a sales group above zero are added, and the loop counter is
      ' passed in the price and quantity positions.
      Dim rstRec As cPluRec
      Dim iCount As Integer = 0
      Dim dblTransTotal As Double = 0.0
      Dim dblMediaTotal As Double = 0.0
      Dim objCurrencySet As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.ECurrency)

      For Each rstRec In rstPlu
         If rstRec.m_iSalesGroup > 0 Then
            cTrans.AddPlu(gblOptions.szAppPath, Nothing, objCurrencySet.CurrencySymbolFormatted, iCount, iCount, rstRec, iCount, gblOptions.objCurrentClerk, gblOptions.cThisECR, _
                          String.Empty, Nothing, String.Empty, False, False, Nothing, 1, Nothing, Nothing, 0, False, 0, 0, _
                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAutoCondiment), _
                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAutoMixMatch), _
                          String.Empty, 0, 0, 0, Nothing, String.Empty, False, Nothing, _
                          String.Empty, False, 0, 0, False, Date.MinValue, String.Empty, String.Empty, 0, False, String.Empty, True, _
                          gblOptions.cThisECR.EcrLocation, cTransItem.eAddSource.eKeyboard, 0, False, String.Empty, 0, True, Date.MinValue, False, String.Empty, 0, 0, 0)
            ' The running total adds the counter value for each added item, so ten items give
            ' 0+1+...+9 = 45.
            dblTransTotal = dblTransTotal + iCount
            iCount = iCount + 1
            If iCount >= 10 Then Exit For
         End If
      Next

      Dim rstRec1 As cMediaRec
      Dim iMediaCount As Integer = 0
      Dim rstFirstMediaItem As cMediaRec = Nothing
      ' Hashtable enumeration order is not defined, so which cash media come first does not follow
      ' key order.
      Dim objDic As Hashtable = New cMedia().GetCache
      For Each dEntry As DictionaryEntry In objDic
         rstRec1 = dEntry.Value
         ' Only cash media with a non-empty description are tendered, and each tender is for the
         ' full transaction total.
         If rstRec1.MediaType = cMediaRec.eNumMediaTypes.eCash AndAlso rstRec1.Description.Length > 0 Then
            cTrans.AddMedia(Nothing, objCurrencySet.CurrencySymbolFormatted, rstRec1, dblTransTotal, gblOptions.objCurrentClerk, gblOptions.cThisECR, _
                            Nothing, Nothing, Nothing, 0, String.Empty, 0, Nothing, Now, String.Empty, 0, String.Empty, String.Empty, String.Empty, _
                            0, 0, 0, 0, String.Empty, 1, False, gblOptions.cThisECR.EcrLocation, 0, cTransItem.eAddSource.eKeyboard, _
                            String.Empty, String.Empty, 0, String.Empty, 0, 0, cKeyboardWedge.ReaderTypes.None, String.Empty, objCurrencySet.BaseCurrency, _
                            FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.None, String.Empty, String.Empty, String.Empty, Date.MinValue, _
                            String.Empty, String.Empty, String.Empty, 0, String.Empty)
            iMediaCount = iMediaCount + 1
            ' The media total grows by one full transaction total per tender; three tenders
            ' against 45 give 135.
            dblMediaTotal = dblMediaTotal + dblTransTotal
            If rstFirstMediaItem Is Nothing Then rstFirstMediaItem = rstRec1
            ' Exits once the third matching media has been added, so there are at most three
            ' tenders.
            If iMediaCount > 2 Then Exit For
         End If
      Next

      If rstFirstMediaItem IsNot Nothing Then
         ' With one tender the difference is 0 and no change line is added; with three tenders of
         ' 45 it is 135 - 45 = 90, which is given as change against the first media found.
         Dim dblDIFF As Double = dblMediaTotal - dblTransTotal
         If Not dblDIFF = 0 Then
            cTrans.AddChangeLine(Nothing, objCurrencySet.CurrencySymbolFormatted, rstFirstMediaItem, gblOptions.objCurrentClerk, gblOptions.cThisECR, dblDIFF, Nothing, Nothing, Nothing, Nothing, dblMediaTotal, dblTransTotal, objCurrencySet.BaseCurrency)
         End If
      Else
                  'No suitable items
      End If

      ' Sends the sample transaction through the receipt printing path to the ECR's receipt
      ' printer, then renders the result into ReportView1 using the character size measured above.
      cPrinting.PrintReceipt(cTrans, False, False, False, gblOptions.objCurrentClerk, 0, 0, 0, cPrinting.eNumTaxFormat.eNormal, gblOptions.cThisECR.ReceiptPrinter, True, True, True, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, String.Empty, Now, True, Nothing, Nothing, Nothing, False).PrintDocument.Preview(Me.ReportView1, 8, dblCharSize)
      ' If anything above throws, this call is skipped, because the tab handler catches and
      ' discards the exception.
      m_rstPrinterTextDet.ReCache(m_lCurrentOffset)

   End Sub

   ''' <summary>
   ''' Edits the head row for the text type, or adds it with its TextType if it is missing. It then
   ''' deletes every detail row for that type and writes the list back in display order with LineNum
   ''' numbered from 1. The result reflects only the detail phase.
   ''' </summary>
   Public Overrides Function SaveRecord() As Boolean
      Dim bSaveOK As Boolean = False
      'Phase 1: Perform the SQL save
      If m_rstPrinterTextHead.Open("Select * From " & m_rstPrinterTextHead.TableName & " Where TextType=" & m_lCurrentOffset, False) Then
         If Not m_rstPrinterTextHead.EOF Then
            m_rstPrinterTextHead.Edit()
         Else
            m_rstPrinterTextHead.AddNew()
            m_rstPrinterTextHead.SetFields("TextType", m_lCurrentOffset)
         End If
         m_rstPrinterTextHead.Update()
         m_rstPrinterTextHead.Close()

         Dim iNewLineNum As Integer = 1
         Dim bDetOK As Boolean = False
         ' Delete-then-rewrite makes the list order become the stored LineNum order; if the delete
         ' fails, no rows are written and the save returns False.
         If m_rstPrinterTextDet.DeleteALL("TextType=" & m_lCurrentOffset) Then
            m_rstPrinterTextDet.RemoveCacheRec(m_lCurrentOffset)
            bDetOK = True

            Dim cDetRec As cPrinterTextDetail.cPrinterTextDetailRec
            For Each itm As ListViewItem In Me.lstLines.Items
               cDetRec = itm.Tag
               If cDetRec IsNot Nothing Then
                  cDetRec.m_iLineNum = iNewLineNum
                  If cDetRec.UpdateRec Then
                     iNewLineNum = iNewLineNum + 1
                  Else
                     bDetOK = False
                  End If
               End If
            Next
         End If
         ' The result also depends on the detail delete and every row write succeeding.
         bSaveOK = bDetOK
      Else
         bSaveOK = False
      End If
      ' This close also runs when Open failed, so the head recordset is closed on both paths.
      m_rstPrinterTextHead.Close()

      Return (bSaveOK)

   End Function

   ''' <summary>
   ''' Sets m_lCurrentOffset before anything else, because the later queries and every dialog opened
   ''' from this form use it.
   ''' </summary>
   Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
      m_lCurrentOffset = lOffset
      Me.txtOffset.Text = lOffset

      Dim bResult As Boolean = True
      Me.DELETEButtonVisible = False

      'Phase 1: Open the SQL Recordset
      If m_rstPrinterTextHead.Open("Select * From " & m_rstPrinterTextHead.TableName & " Where TextType=" & m_lCurrentOffset, False) Then
      Else
         bResult = False
      End If
      m_rstPrinterTextHead.Close()

      'Phase 2: Load
      If bResult = True Then
         Dim cDetRec As New cPrinterTextDetail.cPrinterTextDetailRec

         ' Ordering by LineNum fills the list in the same order that SaveRecord numbered it.
         If m_rstPrinterTextDet.Open("Select * From " & m_rstPrinterTextDet.TableName & " WHERE TextType=" & m_lCurrentOffset & " Order By LineNum", False) Then
            'Load the Fixed Items
            Do While Not m_rstPrinterTextDet.EOF

               cDetRec = New cPrinterTextDetail.cPrinterTextDetailRec
               cDetRec.InitFromDatabase(m_rstPrinterTextDet)
               ' Each record is appended as a new list row, with the record kept in the row's Tag.
               Me.AddListItem(cDetRec)

               m_rstPrinterTextDet.MoveNext()
            Loop
         End If
         m_rstPrinterTextDet.Close()
      End If

      Return (bResult)
   End Function

   Private Sub frmVoucherDesign_OnDeletePressed(ByVal sender As Object, _
                                             ByVal e As System.EventArgs) Handles Me.OnDeletePressed
      Me.DeleteRecord()
   End Sub

   Private Sub frmCID_OnOKPressed(ByVal sender As Object, _
                                  ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
      ' The Boolean returned by SaveRecord is not used here.
      Me.SaveRecord()
   End Sub

   Private Sub btnDeleteDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDetail.Click
      If Me.lstLines.SelectedItems.Count <> 0 Then
         Dim lstItem As ListViewItem = Me.lstLines.SelectedItems(0)
         Me.RemoveItem(lstItem)
      End If
   End Sub

   ''' <summary>
   ''' Changes only the list; the database row goes away when SaveRecord rewrites all detail rows.
   ''' </summary>
   Private Sub RemoveItem(ByVal cItem As ListViewItem)
      If cItem IsNot Nothing Then
         Me.lstLines.Items.Remove(cItem)
      End If
   End Sub

   ''' <summary>
   ''' The dialog fills the new record object it is given; that record is added to the list only on
   ''' OK, and the dialog is disposed in either case.
   ''' </summary>
   Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
      Dim cDetRec As New cPrinterTextDetail.cPrinterTextDetailRec
      Dim cSMD As New frmChangePrinterTextDetail(True, m_lCurrentOffset, cDetRec)
      cSMD.StartPosition = FormStartPosition.CenterScreen
      cSMD.ShowDialog()
      If cSMD.DialogResult = Windows.Forms.DialogResult.OK Then
         Me.AddListItem(cDetRec)
      End If
      cSMD.Dispose()
   End Sub

   ''' <summary>
   ''' Stores the record in Tag, which is where save and preview read each line back from.
   ''' </summary>
   Private Sub InitItem(ByVal cItem As ListViewItem, ByVal objDetRec As cPrinterTextDetail.cPrinterTextDetailRec)
      Dim strItem As String = String.Empty
      Dim objtotals As New cReportTotals

      cItem.Text = objDetRec.m_szText
      cItem.Tag = objDetRec

      ' The sub-items are keyed "1" to "4", so re-initialising a row after an edit replaces the
      ' existing columns instead of appending more.
      Me.UpdateSubItem(cItem, "1", cUtilities.BoolToYesNO(objDetRec.m_bBold))
      Me.UpdateSubItem(cItem, "2", cUtilities.BoolToYesNO(objDetRec.m_bDBLWidth))
      Me.UpdateSubItem(cItem, "3", cUtilities.BoolToYesNO(objDetRec.m_bDBLHeight))
      Me.UpdateSubItem(cItem, "4", objDetRec.JustificationString)

   End Sub

   ''' <summary>
   ''' Looks the sub-item up by its Name key, so the first call adds the column and later calls
   ''' update its text.
   ''' </summary>
   Private Sub UpdateSubItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)
      If cItem.SubItems.ContainsKey(szKey) Then
         cItem.SubItems(szKey).Text = szText
      Else
         Dim cSubItem As New ListViewItem.ListViewSubItem
         cSubItem.Text = szText
         cSubItem.Name = szKey
         cItem.SubItems.Add(cSubItem)
      End If
   End Sub

   Private Sub AddListItem(ByVal objDetRec As cPrinterTextDetail.cPrinterTextDetailRec)
      Dim itmItem As New ListViewItem
      Me.InitItem(itmItem, objDetRec)
      Me.lstLines.Items.Add(itmItem)
   End Sub

   ''' <summary>
   ''' Gives focus back to the list after the move done on MouseDown, so the selected row stays
   ''' highlighted.
   ''' </summary>
   Private Sub btnMoveDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp
      Me.lstLines.Focus()
   End Sub

   Private Sub btnMoveUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseUp
      Me.lstLines.Focus()
   End Sub

   ''' <summary>
   ''' Works like the Edit button: OK refreshes the row from the edited record, and Abort from the
   ''' dialog removes the row.
   ''' </summary>
   Private Sub lstWatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLines.DoubleClick
      Dim lstItem As ListViewItem = Nothing
      If lstLines.SelectedItems.Count > 0 Then
         Try
            lstItem = lstLines.SelectedItems(0)
         Catch ex As Exception
            lstItem = Nothing
         End Try
      End If

      If lstItem IsNot Nothing Then
         Dim cDetRec As cPrinterTextDetail.cPrinterTextDetailRec = lstItem.Tag
         If cDetRec IsNot Nothing Then
            Dim cSMD As New frmChangePrinterTextDetail(False, m_lCurrentOffset, cDetRec)
            cSMD.StartPosition = FormStartPosition.CenterScreen
            cSMD.ShowDialog()
            If cSMD.DialogResult = Windows.Forms.DialogResult.OK Then
               Me.InitItem(lstItem, cDetRec)
            End If
            If cSMD.DialogResult = Windows.Forms.DialogResult.Abort Then
               Me.RemoveItem(lstItem)
            End If
            cSMD.Dispose()
         End If
      End If
   End Sub

   ''' <summary>
   ''' Moves the selected row down one place by removing it and inserting it at the old index plus
   ''' 1: [A,B,C] with B selected becomes [A,C,B]. The last row is left where it is.
   ''' </summary>
   Private Sub btnMoveDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseDown
      Dim cSelectedItem As ListViewItem = Nothing
      If Me.lstLines.SelectedItems.Count > 0 Then
         cSelectedItem = Me.lstLines.SelectedItems(0)
      End If
      If cSelectedItem IsNot Nothing Then
         If cSelectedItem.Index + 1 < Me.lstLines.Items.Count Then
            Dim iOldIndex As Integer = cSelectedItem.Index
            Dim iNewIndex As Integer = cSelectedItem.Index + 1
            If Me.lstLines.Items(iNewIndex) IsNot Nothing Then
               Dim cTemp As ListViewItem = cSelectedItem
               Me.lstLines.Items.RemoveAt(iOldIndex)
               Me.lstLines.Items.Insert(iNewIndex, cTemp)
            End If
         End If
      End If
   End Sub

   ''' <summary>
   ''' Moves the selected row up one place by removing it and inserting it at the old index minus 1:
   ''' [A,B,C] with B selected becomes [B,A,C]. The first row is left where it is.
   ''' </summary>
   Private Sub btnMoveUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseDown
      Dim cSelectedItem As ListViewItem = Nothing
      If Me.lstLines.SelectedItems.Count > 0 Then
         cSelectedItem = Me.lstLines.SelectedItems(0)
      End If
      If cSelectedItem IsNot Nothing Then
         If cSelectedItem.Index > 0 Then
            Dim iOldIndex As Integer = cSelectedItem.Index
            Dim iNewIndex As Integer = cSelectedItem.Index - 1
            If Me.lstLines.Items(iNewIndex) IsNot Nothing Then
               Dim cTemp As ListViewItem = cSelectedItem
               Me.lstLines.Items.RemoveAt(iOldIndex)
               Me.lstLines.Items.Insert(iNewIndex, cTemp)
            End If
         End If
      End If
   End Sub

   ''' <summary>
   ''' Edits the first selected row in place; an Abort result from the dialog removes the row from
   ''' the list.
   ''' </summary>
   Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
      If lstLines.SelectedItems.Count > 0 Then
         Dim lstItem As ListViewItem = lstLines.SelectedItems.Item(0)
         If lstItem IsNot Nothing Then
            Dim cDetRec As cPrinterTextDetail.cPrinterTextDetailRec = lstItem.Tag
            If cDetRec IsNot Nothing Then
               Dim cSMD As New frmChangePrinterTextDetail(False, m_lCurrentOffset, cDetRec)
               cSMD.StartPosition = FormStartPosition.CenterScreen
               cSMD.ShowDialog()
               If cSMD.DialogResult = Windows.Forms.DialogResult.OK Then
                  Me.InitItem(lstItem, cDetRec)
               End If
               If cSMD.DialogResult = Windows.Forms.DialogResult.Abort Then
                  Me.RemoveItem(lstItem)
               End If
               cSMD.Dispose()
            End If
         End If
      End If
   End Sub

   ''' <summary>
   ''' The preview is rebuilt each time the second tab is selected; any exception is discarded, so a
   ''' failed build leaves the view as it was.
   ''' </summary>
   Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
      If Me.TabControl1.SelectedTab Is Me.TabPage2 Then
         Try
            Me.OnPreview()
         Catch ex As Exception

         End Try
      End If
   End Sub

   Private Sub ReportView1_OnScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportView1.OnScroll

   End Sub
End Class
