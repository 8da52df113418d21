''' <summary>
''' Edits one seating area, keyed by its area number, together with the table ranges and default
''' keyboards that belong to it. LoadRecord fills the controls from the seating-area row, or sets
''' defaults when no row exists, and then fills both lists. SaveRecord writes the controls back,
''' inserting a row when none matches, and then saves the default-keyboard list. The OK and Delete
''' events call SaveRecord and DeleteRecord, which both key on m_lCurrentOffset as set by
''' LoadRecord. After each range dialog closes, the table-range list is reloaded from the zone
''' table, while default-keyboard edits only change list items until saving.
''' </summary>
Public Class frmSeatingAreas

    ''' <summary>
    ''' These table wrappers live as long as the form. LoadRecord and SaveRecord close the
    ''' seating-area wrapper after each use.
    ''' </summary>
    Dim m_rstSeatingAreas As New EposDatabase.cSeatingAreas
    Dim m_rstSeatingAreaZones As New EposDatabase.cSeatingAreaTableZones
    Dim m_rstSeatingAreaDefaultKeyboards As New EposDatabase.cSeatingAreaDefaultKeyboards

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        lstTableRanges.AddCol(1, 1, 120, System.Drawing.StringAlignment.Near)
        lstTableRanges.AddCol(2, 1, 120, System.Drawing.StringAlignment.Near)

        Dim rsPriceLevels As New EposDatabase.cPricelevels

        ' The combos are filled once here so that LoadRecord can select entries and SaveRecord can
        ' read them by item data.
        rsPriceLevels.InitCombo(comPriceLevel, "<Dont Change Level>")

        m_rstSeatingAreas.InitTransactionPrintType(comTransactionPrint)

        Dim rstPrinters As New EposDatabase.cPrinters

        rstPrinters.InitCombo(comTransactionPrinter, "No Printer")

        ' Flag controls 1 and 2 get descriptions for the bits stored in the Flags1 and Flags2
        ' fields.
        m_rstSeatingAreas.InitFlagDescriptions(Me.Flags1, 1)
        m_rstSeatingAreas.InitFlagDescriptions(Me.Flags2, 2)

        With New EposDatabase.cKeyboardHead
            ' The main combo lists floor-plan keyboards and the quick-service combo lists
            ' quick-serve keyboards, each with a leading "No Change" entry.
            .InitCombo(EposDatabase.cKeyboardHeadRec.eKeyBoardType.FLOORPLAN, comMainKeyboard, "No Change")
            .InitCombo(EposDatabase.cKeyboardHeadRec.eKeyBoardType.QUICKSERVE, comQuickServiceKeyboard, "No Change")
        End With
    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        ' The result comes only from deleting the area row; the zone and default-keyboard deletes
        ' below do not change it.
        DeleteRecord = m_rstSeatingAreas.DeleteALL("AreaNo = " & m_lCurrentOffset)

        ' Also drops the area from the seating-area cache, not just from the table.
        m_rstSeatingAreas.RemoveCacheRec(m_lCurrentOffset)

        m_rstSeatingAreaZones.DeleteALL("AreaNo = " & m_lCurrentOffset)

        m_rstSeatingAreaDefaultKeyboards.DeleteALL("AreaNo = @p0", m_lCurrentOffset)

        ' Rebuilds the zone cache after that area's zone rows are removed.
        m_rstSeatingAreaZones.Cache()

    End Function

    Public Overrides Function SaveRecord() As Boolean


        ' Acts as an upsert: an existing row is edited, otherwise a new row is added with this
        ' AreaNo. For example, area 7 with no row is inserted as AreaNo 7.
        If m_rstSeatingAreas.Find("AreaNo = " & m_lCurrentOffset, False) Then
            m_rstSeatingAreas.Edit()
        Else
            m_rstSeatingAreas.AddNew()
            m_rstSeatingAreas.SetFields("AreaNo", m_lCurrentOffset)
        End If
        m_rstSeatingAreas.SetFields("ResCode", txtResCode.Text)
        m_rstSeatingAreas.SetFields("Description", txtDescription.Text)
        m_rstSeatingAreas.SetFields("PriceLevelNo", comPriceLevel.SelectedItemData)
        m_rstSeatingAreas.SetFields("AdjustPreviousPrices", chkAdjustPreviousPrices.Checked)
        m_rstSeatingAreas.SetFields("Flags1", Me.Flags1.Flag)
        m_rstSeatingAreas.SetFields("Flags2", Me.Flags2.Flag)
        m_rstSeatingAreas.SetFields("TransPrintMode", comTransactionPrint.SelectedItemData)
        m_rstSeatingAreas.SetFields("TransPrinterNo", comTransactionPrinter.SelectedItemData)
        m_rstSeatingAreas.SetFields("MainKeyboardNo", comMainKeyboard.SelectedItemData)
        m_rstSeatingAreas.SetFields("QuickServiceKeyboardNo", comQuickServiceKeyboard.SelectedItemData)
        m_rstSeatingAreas.Update()
        ' Closes the seating-area table once the row is committed and before the default keyboards
        ' are saved.
        m_rstSeatingAreas.Close()

        ' Saves the default keyboards from the list items as they stand after any
        ' OnEditDefaultKeyboard edits. The method then returns True whatever happened.
        m_rstSeatingAreaDefaultKeyboards.SaveListView(m_lCurrentOffset, lstDefaultKeyboards)

        Return True

    End Function


    Private Sub lstDefaultKeyboards_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDefaultKeyboards.DoubleClick
        OnEditDefaultKeyboard()
    End Sub

    Private Sub OnEditDefaultKeyboard()

        Dim lvi As ListViewItem = Nothing

        If lstDefaultKeyboards.SelectedItems.Count > 0 Then
            ' If reading the selection throws, it is treated as no selection.
            Try
                lvi = lstDefaultKeyboards.SelectedItems(0)
            Catch ex As Exception
                lvi = Nothing
            End Try
        End If

        If lvi IsNot Nothing Then

            ' Takes the record from the item's Tag; an item without one is ignored.
            Dim rec As EposDatabase.cSeatingAreaDefaultKeyboards.cSeatingAreaDefaultKeyboardsRec = lvi.Tag

            If rec IsNot Nothing Then
                Dim frm As New frmChangeSeatingAreaDefaultKeyboard(m_lCurrentOffset, rec)
                frm.StartPosition = FormStartPosition.CenterScreen

                frm.ShowDialog()

                If frm.DialogResult = DialogResult.OK Then
                    ' When the dialog returns OK, the item is refreshed from rec. The list is only
                    ' written out later by SaveListView in SaveRecord.
                    m_rstSeatingAreaDefaultKeyboards.InitItem(lvi, rec)
                End If
                frm.Dispose()
            End If

        End If
    End Sub
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' Stored first because every other method keys on this area number.
        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        If m_rstSeatingAreas.Find("AreaNo = " & m_lCurrentOffset, False) Then
            txtDescription.Text = m_rstSeatingAreas.StringValue("Description")
            txtResCode.Text = m_rstSeatingAreas.StringValue("ResCode")
            comPriceLevel.SelectedItemData = m_rstSeatingAreas.Fields("PriceLevelNo")
            chkAdjustPreviousPrices.Checked = m_rstSeatingAreas.BoolValue("AdjustPreviousPrices")
            Me.Flags1.Flag = m_rstSeatingAreas.LongValue("Flags1")
            Me.Flags2.Flag = m_rstSeatingAreas.LongValue("Flags2")
            comTransactionPrint.SelectedItemData = m_rstSeatingAreas.LongValue("TransPrintMode")
            comTransactionPrinter.SelectedItemData = m_rstSeatingAreas.LongValue("TransPrinterNo")
            comMainKeyboard.SelectedItemData = m_rstSeatingAreas.LongValue("MainKeyboardNo")
            comQuickServiceKeyboard.SelectedItemData = m_rstSeatingAreas.LongValue("QuickServiceKeyboardNo")
        Else
            ' With no row the area is new, so defaults are applied and the Delete button is
            ' hidden.
            comPriceLevel.SelectedItemData = 0
            chkAdjustPreviousPrices.Checked = False
            DELETEButtonVisible = False
        End If

        m_rstSeatingAreas.Close()

        ' Both lists are filled whether or not the area row exists, so a new area still shows any
        ' zone or keyboard rows carrying its number.
        m_rstSeatingAreaZones.InitListView(lstTableRanges, m_lCurrentOffset)

        m_rstSeatingAreaDefaultKeyboards.InitListView(m_lCurrentOffset, lstDefaultKeyboards)

        Return True

    End Function

    Private Sub btnAddRange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRange.Click
        ' Passes -1 where a double-click passes the selected item's ItemData. The list is reloaded
        ' after the dialog closes, whatever its result.
        Dim frm As New frmAddTableRange(-1, m_lCurrentOffset, lstTableRanges)
        frm.ShowDialog()
        m_rstSeatingAreaZones.InitListView(lstTableRanges, m_lCurrentOffset)
        frm.Dispose()

    End Sub

    Private Sub lstTableRanges_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTableRanges.DoubleClick

        Dim itm As CustomControl.ListBoxEx.ListBoxExItem = lstTableRanges.SelectedItem

        If itm IsNot Nothing Then

            Dim frm As New frmAddTableRange(itm.ItemData, m_lCurrentOffset, lstTableRanges)
            frm.ShowDialog()
            m_rstSeatingAreaZones.InitListView(lstTableRanges, m_lCurrentOffset)
            frm.Dispose()

        End If


    End Sub

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' The Boolean result is ignored here and in the OK handler.
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub btnEditDefaultKeyboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDefaultKeyboard.Click
        OnEditDefaultKeyboard()
    End Sub
End Class
