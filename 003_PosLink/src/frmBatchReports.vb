' Edits one batch report definition, which is a header row of options plus an ordered list of
' report sections held as detail rows. LoadRecord fills the header controls for the number in
' m_lCurrentOffset and rebuilds the list from the detail rows. Each list item carries its
' cBatchReportsDetRec in Tag. The add, edit, delete and move buttons change only the list. Nothing
' reaches the database until SaveRecord writes the header, deletes every detail row for the number
' and reinserts the list in its on-screen order. Copy writes the current screen state under a new
' number, and delete removes both tables' rows and their cache entries.
Option Explicit On

Imports EposDatabase
Imports CustomControl

Public Class frmBatchReports : Inherits frmProgramBase

    ''' <summary>
    ''' Header recordset shared by LoadRecord, SaveRecord, DeleteRecord and the copy handler; each
    ''' of them closes it after use.
    ''' </summary>
    Private m_rstBatchReportsHead As New cBatchReportsHead
    ''' <summary>
    ''' Detail recordset, read by InitReportsListView and rewritten row by row in SaveDetails.
    ''' </summary>
    Private m_rstBatchReportsDet As New cBatchReportsDet

    ''' <summary>
    ''' Moves the first selected item up one place by removing it and reinserting the same
    ''' ListViewItem object one index lower, e.g. A,B,C with C (index 2) selected becomes A,C,B. An
    ''' item already at index 0 stays put. List order is what SaveDetails turns into ReportSeq.
    ''' </summary>
    Private Sub btnMoveUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseDown

        Dim cSelectedItem As ListViewItem = Nothing
        Dim lSelectedIndex As Integer

        If (lstReports.SelectedItems.Count > 0) Then
            cSelectedItem = lstReports.SelectedItems(0)
        End If

        If (cSelectedItem Is Nothing) = False Then
            If cSelectedItem.Index > 0 Then
                lSelectedIndex = cSelectedItem.Index
                Dim lNewItemIndex As Integer = cSelectedItem.Index - 1

                If (lstReports.Items.Item(lNewItemIndex) Is Nothing = False) Then
                    Dim cChangeItem As ListViewItem = cSelectedItem

                    ' Removing first shifts only the items after the old index, so the lower
                    ' insert index still points to the intended slot.
                    lstReports.Items.RemoveAt(lSelectedIndex)
                    lstReports.Items.Insert(lNewItemIndex, cChangeItem)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Puts keyboard focus back on the list after the button press, so the moved item stays the
    ''' active selection for repeated moves.
    ''' </summary>
    Private Sub btnMoveUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseUp
        lstReports.Focus()
    End Sub

    ''' <summary>
    ''' Mirror of the move-up handler; the guard Index + 1 &lt; Count leaves the last item in place.
    ''' </summary>
    Private Sub btnMoveDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseDown

        Dim cSelectedItem As ListViewItem = Nothing
        Dim lSelectedIndex As Integer

        If (lstReports.SelectedItems.Count > 0) Then
            cSelectedItem = lstReports.SelectedItems(0)
        End If

        If (cSelectedItem Is Nothing) = False Then
            If cSelectedItem.Index + 1 < lstReports.Items.Count Then
                lSelectedIndex = cSelectedItem.Index
                Dim lNewItemIndex As Integer = cSelectedItem.Index + 1

                If (lstReports.Items.Item(lNewItemIndex) Is Nothing = False) Then
                    Dim cChangeItem As ListViewItem = cSelectedItem

                    ' After RemoveAt(i) the old next item sits at i, so inserting at i + 1 puts
                    ' the selected item after it, e.g. A,B,C with A selected becomes B,A,C.
                    lstReports.Items.RemoveAt(lSelectedIndex)
                    lstReports.Items.Insert(lNewItemIndex, cChangeItem)
                End If

            End If
        End If

    End Sub

    Private Sub btnMoveDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp
        lstReports.Focus()
    End Sub

    ''' <summary>
    ''' Sets a subitem's text by name, adding a named subitem when none exists, so InitItem can be
    ''' run again on an existing row without duplicating columns. New subitems are appended, so on a
    ''' fresh item the columns follow the call order "1" to "6".
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)
        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
        Else
            Dim subItem As New ListViewItem.ListViewSubItem

            subItem.Text = szText
            subItem.Name = szKey
            cItem.SubItems.Add(subItem)
        End If
    End Sub


    ''' <summary>
    ''' Fills one list row from a detail record and stores the record in Tag. It is used both for
    ''' new rows and for refreshing a row after its edit dialog returns OK.
    ''' </summary>
    Private Sub InitItem(ByVal cItem As ListViewItem, ByVal objDetRec As cBatchReportsDetRec)

        Dim szReportType As String = String.Empty

        ' A fresh cReportTotals is created for each lookup; when the type is not found the row
        ' shows "Unknown Report Type" instead of failing.
        Dim cReport As cReportTotals.cReports = New cReportTotals().GetReport(objDetRec.m_eReportType)

        cItem.Text = objDetRec.m_szReportDesc
        ' Tag is the only link from a row back to its record; the edit handlers and SaveDetails
        ' read the record from here.
        cItem.Tag = objDetRec

        If (cReport Is Nothing) = False Then
            szReportType = cReport.Description
        Else
            szReportType = "Unknown Report Type"
        End If

        UpdateSubItem(cItem, "1", szReportType)
        ' Offsets go through MakeText so the special values -2 and -1 appear as <Prompt> and
        ' <ALL>.
        UpdateSubItem(cItem, "2", MakeText(objDetRec.m_lReportOffset))
        UpdateSubItem(cItem, "3", MakeText(objDetRec.m_lReportSubOffset))
        UpdateSubItem(cItem, "4", MakeText(objDetRec.m_lReportSubOffset2))
        UpdateSubItem(cItem, "5", MakeYesNo(objDetRec.m_bHideSection))
        UpdateSubItem(cItem, "6", objDetRec.TotalizerText)


    End Sub

    Private Function MakeYesNo(bVal As Boolean) As String
        If (bVal) Then
            Return "Yes"
        End If
        Return "No"
    End Function

    Private Sub AddListItem(ByVal objDetRec As cBatchReportsDetRec)

        Dim cItem As New ListViewItem

        InitItem(cItem, objDetRec)

        lstReports.Items.Add(cItem)
    End Sub

    ''' <summary>
    ''' Clears the list and adds one row per detail row of the current report number in ReportSeq
    ''' order, so the list reproduces the saved order. m_lCurrentOffset must already be set, which
    ''' LoadRecord does before calling this.
    ''' </summary>
    Private Sub InitReportsListView()

        lstReports.Items.Clear()

        ' The ORDER BY clause travels inside the filter text given to Find, after the ReportNo
        ' condition.
        m_rstBatchReportsDet.Find("ReportNo = " & m_lCurrentOffset & " ORDER BY ReportSeq", False)

        Do While m_rstBatchReportsDet.EOF() = False

            Dim objDetRec As New cBatchReportsDetRec

            objDetRec.InitFromDatabase(m_rstBatchReportsDet)
            AddListItem(objDetRec)

            m_rstBatchReportsDet.MoveNext()
        Loop

        ' The detail recordset is closed once the loop has run, which leaves it free for
        ' SaveDetails to reuse.
        m_rstBatchReportsDet.Close()

    End Sub
    ''' <summary>
    ''' Maps the two special offsets to labels and prints any other value as its number, e.g. -2
    ''' gives "&lt;Prompt&gt;", -1 gives "&lt;ALL&gt;", 7 gives "7" and -3 gives "-3".
    ''' </summary>
    Private Function MakeText(ByVal lOffset As Long) As String

        Select Case True

            Case lOffset = -2
                Return "<Prompt>"

            Case lOffset = -1
                Return "<ALL>"

        End Select

        Return CStr(lOffset)

    End Function
    ''' <summary>
    ''' Opens frmChangeBatchReport in edit mode (first argument False) on the selected row's own
    ''' record object. OK redraws the row from that object, Abort removes the row, and any other
    ''' result leaves the row as it was. Changes reach the database only through SaveRecord.
    ''' </summary>
    Private Sub btnEdit_Click(sender As System.Object, e As System.EventArgs) Handles btnEdit.Click

        Dim cItem As ListViewItem = Nothing
        If lstReports.SelectedItems.Count > 0 Then
            cItem = lstReports.SelectedItems(0)
            If (cItem Is Nothing = False) Then

                Dim objDetRec As cBatchReportsDetRec = cItem.Tag
                If (objDetRec Is Nothing = False) Then

                    Dim dialogBatchReport As New frmChangeBatchReport(False, m_lCurrentOffset, objDetRec)
                    dialogBatchReport.StartPosition = FormStartPosition.CenterScreen
                    dialogBatchReport.ShowDialog()
                    If dialogBatchReport.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        InitItem(cItem, objDetRec)
                    End If

                    If dialogBatchReport.DialogResult = System.Windows.Forms.DialogResult.Abort Then
                        RemoveItem(cItem)
                    End If

                    ' A form shown with ShowDialog is not disposed when it closes, so it is
                    ' disposed here after its result has been read.
                    dialogBatchReport.Dispose()

                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Removes only the list row; the matching database row disappears on the next save, because
    ''' SaveDetails deletes all detail rows before reinserting.
    ''' </summary>
    Private Sub RemoveItem(ByVal cItem As ListViewItem)
        If (cItem Is Nothing = False) Then
            lstReports.Items.Remove(cItem)
        End If
    End Sub
    ''' <summary>
    ''' Removes the first selected row at once, with no confirmation; with nothing selected it
    ''' returns without doing anything.
    ''' </summary>
    Private Sub btnDeleteDetail_Click(sender As System.Object, e As System.EventArgs) Handles btnDeleteDetail.Click
        Dim cItem As ListViewItem = Nothing
        If lstReports.SelectedItems.Count.Equals(0) Then
            Return
        End If
        cItem = lstReports.SelectedItems(0)
        RemoveItem(cItem)
    End Sub

    ''' <summary>
    ''' Opens the dialog in add mode on a new empty record and appends it to the end of the list
    ''' only on OK; any other result discards the record.
    ''' </summary>
    Private Sub btnAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnAdd.Click
        Dim objDetRec As New cBatchReportsDetRec

        Dim dialogBatchReport As New frmChangeBatchReport(True, m_lCurrentOffset, objDetRec)
        dialogBatchReport.StartPosition = FormStartPosition.CenterScreen
        dialogBatchReport.ShowDialog()
        If dialogBatchReport.DialogResult = System.Windows.Forms.DialogResult.OK Then
            AddListItem(objDetRec)
        End If
        dialogBatchReport.Dispose()
    End Sub


    ''' <summary>
    ''' Single-column location picker with two fixed entries first: ItemData 0 for all locations and
    ''' -1 for this location. After them comes one entry per location row carrying its LocationNo.
    ''' DoDataExchange stores the selected ItemData in SelectLocation.
    ''' </summary>
    Public Sub InitLocationCombo()

        comLocation.BeginUpdate()
        comLocation.Items.Clear()

        comLocation.AddCol(1, 600)

        Dim comItem As ComboBoxExItem
        Dim m_rstLoc As New cLocations

        comItem = New ComboBoxExItem
        comItem.SetItem(1, "All Locations")
        comItem.ItemData = 0
        comLocation.Items.Add(comItem)

        comItem = New ComboBoxExItem
        comItem.SetItem(1, "This Location")
        comItem.ItemData = -1
        comLocation.Items.Add(comItem)

        If (m_rstLoc.Open("SELECT LocationNo,Description FROM " & m_rstLoc.TableName &
                      " ORDER BY LocationNo", True) = True) Then

            Do While m_rstLoc.EOF = False
                comItem = New ComboBoxExItem
                comItem.SetItem(1, m_rstLoc.Fields("Description"))
                comItem.ItemData = m_rstLoc.Fields("LocationNo")
                comLocation.Items.Add(comItem)
                m_rstLoc.MoveNext()
            Loop

        End If

        ' Close is called whether or not Open succeeded.
        m_rstLoc.Close()
        comLocation.EndUpdate()

    End Sub



    ''' <summary>
    ''' Fills every combo before any LoadRecord runs, so the SelectedItemData values assigned there
    ''' have entries to match.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        FunctionFlags.cBaseFunctionFlags.InitDrawerCombo(comOpensDrawer)

        comLevel.Items.Clear()
        comLevel.AddCol(1, 25)
        comLevel.AddCol(2, 120)


        InitLocationCombo()

        Dim i As Integer
        Dim item As ComboBoxExItem
        ' Levels 1 to 3, with ItemData equal to the level number; LoadRecord lifts any stored
        ' level below 1 to 1 so it lands on one of these.
        For i = 1 To 3
            item = New ComboBoxExItem
            item.SetItem(1, i)
            item.SetItem(2, "Level " & i)
            item.ItemData = i
            item.ItemData2 = 0
            comLevel.Items.Add(item)
        Next

        comViewType.Items.Clear()
        comViewType.AddCol(1, 200)

        ' Each label stores an eNumViewTypes value in ItemData, e.g. "Screen" stores CURRENT_only,
        ' which LoadRecord also uses as the default for a new number.
        item = New ComboBoxExItem
        item.SetItem(1, "Screen And Printer")
        item.ItemData = cBatchReportsHead.eNumViewTypes.POS_VIEW
        comViewType.Items.Add(item)

        item = New ComboBoxExItem
        item.SetItem(1, "Printer")
        item.ItemData = cBatchReportsHead.eNumViewTypes.PRINT_ONLY
        comViewType.Items.Add(item)

        item = New ComboBoxExItem
        item.SetItem(1, "Screen")
        item.ItemData = cBatchReportsHead.eNumViewTypes.CURRENT_only
        comViewType.Items.Add(item)

        item = New ComboBoxExItem
        item.SetItem(1, "Choose")
        item.ItemData = cBatchReportsHead.eNumViewTypes.PRINT_AND_CURRENT_SAVE_ACCOUNTING
        comViewType.Items.Add(item)


    End Sub


    ''' <summary>
    ''' Deletes the header and detail rows for the current number, then drops the cache entries
    ''' keyed by the number as text. Only the detail delete's result is returned; the header
    ''' delete's result is not checked.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean


        m_rstBatchReportsHead.DeleteALL("ReportNo = " & m_lCurrentOffset)
        Dim retVal As Boolean = m_rstBatchReportsDet.DeleteALL("ReportNo = " & m_lCurrentOffset)


        m_rstBatchReportsHead.RemoveCacheRec(CStr(m_lCurrentOffset))
        m_rstBatchReportsDet.RemoveCacheRec(CStr(m_lCurrentOffset))

        Return retVal

    End Function
    ''' <summary>
    ''' Copies every header control into the current row of the given recordset. The caller must
    ''' already have positioned the recordset with Edit or AddNew and must call Update afterwards.
    ''' SaveRecord and the copy handler share it, so a copy stores exactly what is on screen.
    ''' </summary>
    Private Sub DoDataExchange(ByVal objRecSetHeader As cRecordset)

        objRecSetHeader.SetFields("Description", txtDescription.Text)
        objRecSetHeader.SetFields("LevelNo", comLevel.SelectedItemData)
        objRecSetHeader.SetFields("ViewType", comViewType.SelectedItemData)
        objRecSetHeader.SetFields("ZClearLevel", chkZClear.Checked)
        objRecSetHeader.SetFields("Consolidate", chkConsolidate.Checked)
        objRecSetHeader.SetFields("CashDec", chkCashDec.Checked)
        objRecSetHeader.SetFields("CashDrawer", comOpensDrawer.SelectedItemData)
        objRecSetHeader.SetFields("NoTerminalSelection", chkNoTerminalSelection.Checked)
        objRecSetHeader.SetFields("ShowDateOnHeader", chkDateOnheader.Checked)
        objRecSetHeader.SetFields("SelectLocation", comLocation.SelectedItemData)

        objRecSetHeader.SetFields("CheckForOpenTracks", chkWarnIfOpenTracks.Checked)
        objRecSetHeader.SetFields("DontAllowIfOpenTracks", chkDontAllowIfOpenTracks.Checked)
        objRecSetHeader.SetFields("DontAllowIfOpenWastageEntrys", chkDontAllowIfWastageBookOpen.Checked)
        objRecSetHeader.SetFields("ZResetAllReports", chkZClearAllReportsForLevel.Checked)
        objRecSetHeader.SetFields("CheckForUnallocatedTables", chkWarnIfUnallocatedResTables.Checked)
        objRecSetHeader.SetFields("PrintReportCopies", txtPrintReportCopies.LongValue)
        objRecSetHeader.SetFields("EMailReportTo", txtEMailReportTo.Text)
        objRecSetHeader.SetFields("SendToStockNet", chkSendToStockNet.Checked)
        objRecSetHeader.SetFields("CheckForOpenDeposits", chkWarnIfOpenDeposits.Checked)


    End Sub

    ''' <summary>
    ''' Edits the existing header row for the number or adds one with ReportNo set, writes the
    ''' controls into it and closes it, then rewrites the details. It returns True whatever the
    ''' header update or SaveDetails report.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean

        If m_rstBatchReportsHead.Find("ReportNo=" & m_lCurrentOffset, False) Then
            m_rstBatchReportsHead.Edit()
        Else
            m_rstBatchReportsHead.AddNew()
            m_rstBatchReportsHead.SetFields("ReportNo", m_lCurrentOffset)
        End If

        DoDataExchange(m_rstBatchReportsHead)
        m_rstBatchReportsHead.Update()
        m_rstBatchReportsHead.Close()

        'Should never fail
        SaveDetails(m_rstBatchReportsDet, m_lCurrentOffset)

        Return True

    End Function

    ''' <summary>
    ''' Deletes every detail row for lReportNo, then inserts one row per list item that has a record
    ''' in Tag, numbering ReportSeq from 1 in list order. Items without a record are skipped and use
    ''' no number, so three valid rows always get 1, 2 and 3. If the delete fails nothing is
    ''' inserted and False is returned. A failed Update sets the result to False but the loop
    ''' carries on with the rest.
    ''' </summary>
    Private Function SaveDetails(ByVal objDetRecSet As cRecordset, ByVal lReportNo As Long) As Boolean

        Dim bOK As Boolean = True
        Dim lReportSeq As Long = 1

        If objDetRecSet.Execute("Delete From BatchReportsDet Where ReportNo=" & lReportNo, False) Then

            For lIndex As Integer = 0 To lstReports.Items.Count - 1
                Dim objDetRec As cBatchReportsDetRec = lstReports.Items(lIndex).Tag
                If objDetRec Is Nothing = False Then

                    ' The recordset is reopened before every row because Close runs after each
                    ' Update further down.
                    objDetRecSet.Find("ID=-1", False) 'READWRITE MUST BE SET ONCE
                    objDetRecSet.AddNew()
                    objDetRecSet.SetFields("ReportNo", lReportNo)
                    objDetRecSet.SetFields("ReportSeq", lReportSeq)
                    objDetRecSet.SetFields("ReportDesc", objDetRec.m_szReportDesc)
                    objDetRecSet.SetFields("ReportType", objDetRec.m_eReportType)
                    objDetRecSet.SetFields("ReportOffset", objDetRec.m_lReportOffset)
                    objDetRecSet.SetFields("ReportSubOffset", objDetRec.m_lReportSubOffset)
                    objDetRecSet.SetFields("ReportSubOffset2", objDetRec.m_lReportSubOffset2)
                    objDetRecSet.SetFields("ShowTotal", objDetRec.m_bShowTotal)
                    objDetRecSet.SetFields("ShowPercent", objDetRec.m_bShowPercent)
                    objDetRecSet.SetFields("CustomOperator", objDetRec.m_eCustomOperator)
                    objDetRecSet.SetFields("CustomTotalizer", objDetRec.m_lCustomTotalizer)
                    objDetRecSet.SetFields("HideSection", objDetRec.m_bHideSection)
                    objDetRecSet.SetFields("MultiSelectOffset1", objDetRec.m_bMultiSelectOffset1)
                    objDetRecSet.SetFields("MultiSelectOffset2", objDetRec.m_bMultiSelectOffset2)
                    objDetRecSet.SetFields("MultiSelectOffset3", objDetRec.m_bMultiSelectOffset3)
                    objDetRecSet.SetFields("HideQty", objDetRec.m_bHideQty)


                    If (objDetRecSet.Update() = False) Then
                        bOK = False
                    End If
                    objDetRecSet.Close()

                    lReportSeq += 1
                End If
            Next

        Else
            bOK = False
        End If

        Return bOK

    End Function

    ''' <summary>
    ''' Double-clicking a row does the same as the Edit button: OK redraws the row, Abort removes
    ''' it.
    ''' </summary>
    Private Sub lstWatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstReports.DoubleClick

        Dim cItem As ListViewItem = Nothing
        If lstReports.SelectedItems.Count > 0 Then

            ' If reading the selection throws, cItem stays Nothing and the handler does nothing.
            Try
                cItem = lstReports.SelectedItems(0)
            Catch objException As Exception
                cItem = Nothing
            End Try


            If (cItem Is Nothing = False) Then

                Dim objDetRec As cBatchReportsDetRec = cItem.Tag
                If (objDetRec Is Nothing = False) Then

                    Dim dialogBatchReport As New frmChangeBatchReport(False, m_lCurrentOffset, objDetRec)
                    dialogBatchReport.StartPosition = FormStartPosition.CenterScreen
                    dialogBatchReport.ShowDialog()
                    If dialogBatchReport.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        InitItem(cItem, objDetRec)
                    End If

                    If dialogBatchReport.DialogResult = System.Windows.Forms.DialogResult.Abort Then
                        RemoveItem(cItem)
                    End If

                    dialogBatchReport.Dispose()

                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Records the number, shows it, and clears the e-mail field so a missing header leaves it
    ''' blank. It then fills the controls from the header row or from defaults, and rebuilds the
    ''' section list from the detail rows. It returns True whether or not a header row exists.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        txtEMailReportTo.Text = String.Empty

        If (m_rstBatchReportsHead.Find("ReportNo=" & m_lCurrentOffset, False) = True) Then
            txtDescription.Text = m_rstBatchReportsHead.Fields("Description")

            ' A stored level below 1, e.g. 0, is raised to 1 on the recordset field before it is
            ' read, so the combo shows Level 1 instead of no selection.
            If (m_rstBatchReportsHead.LongValue("LevelNo") < 1) Then
                m_rstBatchReportsHead.SetFields("LevelNo", 1)
            End If
            comLevel.SelectedItemData = m_rstBatchReportsHead.Fields("LevelNo")
            comViewType.SelectedItemData = m_rstBatchReportsHead.Fields("ViewType")
            chkZClear.Checked = m_rstBatchReportsHead.BoolValue("ZClearLevel")
            chkConsolidate.Checked = m_rstBatchReportsHead.BoolValue("Consolidate")
            chkDateOnheader.Checked = m_rstBatchReportsHead.BoolValue("ShowDateOnHeader")
            chkCashDec.Checked = m_rstBatchReportsHead.BoolValue("CashDec")
            comOpensDrawer.SelectedItemData = m_rstBatchReportsHead.Fields("CashDrawer")
            chkNoTerminalSelection.Checked = m_rstBatchReportsHead.BoolValue("NoTerminalSelection")


            comLocation.SelectedItemData = m_rstBatchReportsHead.Fields("SelectLocation")
            chkWarnIfOpenTracks.Checked = m_rstBatchReportsHead.BoolValue("CheckForOpenTracks")
            chkWarnIfOpenDeposits.Checked = m_rstBatchReportsHead.BoolValue("CheckForOpenDeposits")
            chkDontAllowIfOpenTracks.Checked = m_rstBatchReportsHead.BoolValue("DontAllowIfOpenTracks")
            chkDontAllowIfWastageBookOpen.Checked = m_rstBatchReportsHead.BoolValue("DontAllowIfOpenWastageEntrys")
            chkWarnIfUnallocatedResTables.Checked = m_rstBatchReportsHead.BoolValue("CheckForUnallocatedTables")
            chkZClearAllReportsForLevel.Checked = m_rstBatchReportsHead.BoolValue("ZResetAllReports")

            txtPrintReportCopies.Text = m_rstBatchReportsHead.IntValue("PrintReportCopies")

            txtEMailReportTo.Text = m_rstBatchReportsHead.StringValue("EMailReportTo")
            chkSendToStockNet.Checked = m_rstBatchReportsHead.BoolValue("SendToStockNet")

        Else
            chkDontAllowIfWastageBookOpen.Checked = False
            chkSendToStockNet.Checked = False
            chkWarnIfUnallocatedResTables.Checked = False
            comLevel.SelectedItemData = 1
            comViewType.SelectedItemData = cBatchReportsHead.eNumViewTypes.CURRENT_only
            chkZClear.Checked = False
            chkConsolidate.Checked = False
            chkCashDec.Checked = False
            comOpensDrawer.SelectedItemData = 0
            chkNoTerminalSelection.Checked = False
            DELETEButtonVisible = False
            comLocation.SelectedItemData = 0
            chkWarnIfOpenTracks.Checked = False
            chkZClearAllReportsForLevel.Checked = False
            txtPrintReportCopies.Text = "1"
        End If

        ' Closed after either branch so the header recordset is free for the next Find.
        m_rstBatchReportsHead.Close()

        InitReportsListView()

        Return True

    End Function

    ''' <summary>
    ''' Prompts for a new number. Text that CLng cannot convert becomes 0, and 0 or anything
    ''' negative ends the handler silently. An existing number produces an error message. Otherwise
    ''' the current screen state, not the stored record, is written as a new header plus details
    ''' under that number, and the form stays on the current number.
    ''' </summary>
    Private Sub frmBatchReports_OnCopyPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCopyPressed
        Dim dialogEntry As New frmEntry("Enter New Number", cMagCardConfig.eNumCardTypes.NO_CARD_SWIPE, 6, False, False, String.Empty)
        Dim lNewOffset As Long = 0
        Dim bTaken As Boolean = False

        dialogEntry.ShowDialog()

        If dialogEntry.DialogResult = System.Windows.Forms.DialogResult.OK Then

            Try
                lNewOffset = CLng(dialogEntry.ReturnValue)
            Catch ex As Exception
                lNewOffset = 0
            End Try

            If lNewOffset > 0 Then
                bTaken = m_rstBatchReportsHead.Find("ReportNo=" & lNewOffset, False)
                ' Closed straight after the existence check, because the copy branch below runs
                ' its own Find on the same recordset.
                m_rstBatchReportsHead.Close()
            End If

        End If

        dialogEntry.Dispose()
        dialogEntry = Nothing

        If (lNewOffset > 0) Then

            If bTaken = True Then
                Dim dialogMsg As New frmMsgBox("Error", lNewOffset & " Already Exists")

                dialogMsg.initOK()
                dialogMsg.ShowDialog()
                dialogMsg.Dispose()
            Else
                Dim bCopyOk As Boolean = True
                ' The new number is checked again just before AddNew, and any failure in the
                ' header update or the details marks the copy as failed.
                If m_rstBatchReportsHead.Find("ReportNo=" & lNewOffset, False) = False Then
                    m_rstBatchReportsHead.AddNew()
                    m_rstBatchReportsHead.SetFields("ReportNo", lNewOffset)
                    DoDataExchange(m_rstBatchReportsHead)
                    If m_rstBatchReportsHead.Update() = False Then bCopyOk = False
                    If SaveDetails(m_rstBatchReportsDet, lNewOffset) = False Then bCopyOk = False
                Else
                    bCopyOk = False
                End If

                m_rstBatchReportsHead.Close()

                If bCopyOk = True Then
                    Dim dialogMsg As New frmMsgBox("Copy Complete", "Item Copied To Number " & lNewOffset)

                    dialogMsg.initOK()
                    dialogMsg.ShowDialog()
                    dialogMsg.Dispose()
                Else
                    Dim dialogMsg As New frmMsgBox("Error", "Failed To Copy To Number " & lNewOffset)

                    dialogMsg.initOK()
                    dialogMsg.ShowDialog()
                    dialogMsg.Dispose()
                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Deletes the current definition; the result is not shown to the user.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed

        DeleteRecord()

    End Sub

    ''' <summary>
    ''' OK saves the header and detail list for the current number through SaveRecord.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        SaveRecord()

    End Sub

End Class
