' Edits one loyalty scheme, keyed by m_lCurrentOffset, together with two child lists: card number
' ranges and stamp offers. LoadRecord fills the controls from the scheme row, or from defaults
' when there is none, and then rebuilds both list views from their tables. Each list item carries
' its record object in Tag, and the add, edit and remove handlers work on those list items.
' SaveRecord writes the scheme row first and then rewrites each child table from the matching list
' view. DeleteRecord removes the scheme and both child sets for the current offset and drops their
' cached entries.
Imports EposDatabase

Public Class frmLoyaltySchemes
    Inherits frmProgramBase

    ''' <summary>
    ''' These three record sets are shared by every method on the form. Each method opens or finds,
    ''' works on the rows, and then closes, so one method does not leave a record set open for the
    ''' next.
    ''' </summary>
    Private m_rstLoyaltySchemes As New cLoyaltyScheme
    Private m_rstLoyaltyCardRanges As New cLoyaltySchemeCardRange
    Private m_rstLoyaltySchemeStampOffers As New cLoyaltySchemeStampOffers

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The combos are filled here, before any LoadRecord, so that the later SelectedItemData
        ' assignments have entries to match against.
        Dim rsPriceLevels As New cPricelevels
        rsPriceLevels.InitCombo(comPriceLevel, "Dont Change")

        Dim rsadjustment As New cAdjustments
        rsadjustment.InitCombo(comAdjustment, "None")

        Dim rsLoyaltyScheme As New cLoyaltyScheme
        rsLoyaltyScheme.InitSchemeTypeCombo(comSchemeType)
        rsLoyaltyScheme.InitFlags(Flags1)

        Dim rsADJG As New cAdjustMentGroups
        rsADJG.InitCombo(ComRedeemBasket, "All Items")


    End Sub


    ''' <summary>
    ''' Deletes every row whose SchemeNo is the current offset from all three tables and clears the
    ''' matching cache entries. The return value comes only from the scheme-table delete; the
    ''' results of the two child deletes are not checked.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean

        DeleteRecord = m_rstLoyaltySchemes.DeleteALL("SchemeNo = " & m_lCurrentOffset)
        m_rstLoyaltySchemes.RemoveCacheRec(m_lCurrentOffset)

        m_rstLoyaltyCardRanges.DeleteALL("SchemeNo = " & m_lCurrentOffset)
        m_rstLoyaltyCardRanges.RemoveCacheRec(m_lCurrentOffset)

        m_rstLoyaltySchemeStampOffers.DeleteALL("SchemeNo = " & m_lCurrentOffset)
        m_rstLoyaltySchemeStampOffers.RemoveCacheRec(m_lCurrentOffset)
        ' Stamp offers get both RemoveCacheRec and ClearCache for the offset; the other two tables
        ' get only RemoveCacheRec.
        m_rstLoyaltySchemeStampOffers.ClearCache(m_lCurrentOffset)

    End Function


    ''' <summary>
    ''' Columns are added only the first time, when the view has none, but the items are cleared on
    ''' every call so that reloading another scheme does not mix in old rows.
    ''' </summary>
    Public Sub InitCardRangesView()
        If lstCardRanges.Columns.Count < 1 Then
            Call lstCardRanges.Columns.Clear()
            Call lstCardRanges.Columns.Add("From", 260, HorizontalAlignment.Left)
            Call lstCardRanges.Columns.Add("To", 260, HorizontalAlignment.Left)
        End If
        lstCardRanges.Items.Clear()

        Dim objDetRec As cLoyaltySchemeCardRangeRec
        ' Each row for the scheme becomes a new record object, which AddListItem stores in the
        ' item's Tag for later editing and saving. Close runs even if Open failed.
        If m_rstLoyaltyCardRanges.Open("Select * From " & m_rstLoyaltyCardRanges.TableName & " Where SchemeNo=" & m_lCurrentOffset, False) = True Then
            Do Until m_rstLoyaltyCardRanges.EOF
                objDetRec = New cLoyaltySchemeCardRangeRec
                Call objDetRec.InitFromDatabase(m_rstLoyaltyCardRanges)
                Call AddListItem(objDetRec, lstCardRanges)
                Call m_rstLoyaltyCardRanges.MoveNext()
            Loop
        End If
        Call m_rstLoyaltyCardRanges.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the stamp offer list the same way as the card range list: columns are added once,
    ''' and items are re-read for the current SchemeNo.
    ''' </summary>
    Public Sub InitStampCardView()


        If lstStampCards.Columns.Count < 1 Then
            Call lstStampCards.Columns.Clear()

            Call lstStampCards.Columns.Add("Offset", 100, HorizontalAlignment.Left)
            Call lstStampCards.Columns.Add("Description", 260, HorizontalAlignment.Left)


        End If
        lstStampCards.Items.Clear()

        Dim objDetRec As cLoyaltySchemeStampOffersRec
        If m_rstLoyaltySchemeStampOffers.Open("Select * From " & m_rstLoyaltySchemeStampOffers.TableName & " Where SchemeNo=" & m_lCurrentOffset, False) = True Then
            Do Until m_rstLoyaltySchemeStampOffers.EOF
                objDetRec = New cLoyaltySchemeStampOffersRec
                Call objDetRec.InitFromDatabase(m_rstLoyaltySchemeStampOffers)

                Call AddStampCardListItem(objDetRec, lstStampCards)


                Call m_rstLoyaltySchemeStampOffers.MoveNext()
            Loop
        End If

        Call m_rstLoyaltySchemeStampOffers.Close()


    End Sub


    ''' <summary>
    ''' Builds a fresh item and appends it, so calling this twice with the same record shows it
    ''' twice.
    ''' </summary>
    Public Sub AddStampCardListItem(ByVal objDetRec As cLoyaltySchemeStampOffersRec, ByVal objListView As ListView)

        Dim objItem As New ListViewItem
        Call InitStampCardItem(objItem, objDetRec)
        Call objListView.Items.Add(objItem)

    End Sub

    Public Sub AddListItem(ByVal objDetRec As cLoyaltySchemeCardRangeRec, ByVal objListView As ListView)

        Dim objItem As New ListViewItem
        Call InitItem(objItem, objDetRec)
        Call objListView.Items.Add(objItem)

    End Sub

    ''' <summary>
    ''' Used both for new items and to refresh an item after its record has been edited. The item's
    ''' text is the "from" card number, and subitem "1" is the "to" card number.
    ''' </summary>
    Public Sub InitItem(ByVal cItem As ListViewItem, ByVal objDetRec As cLoyaltySchemeCardRangeRec)

        cItem.Text = CStr(objDetRec.m_lCardFrom)

        cItem.Tag = objDetRec
        ' Passing the named key "1" makes a second call update the existing subitem instead of
        ' appending another column's worth of text.
        Call UpdateSubItem(cItem, "1", CStr(objDetRec.m_lCardTo))

    End Sub



    Public Sub InitStampCardItem(ByVal cItem As ListViewItem, ByVal objDetRec As cLoyaltySchemeStampOffersRec)

        cItem.Text = CStr(objDetRec.m_lLoyaltyStampOffset)

        cItem.Tag = objDetRec
        Call UpdateSubItem(cItem, "1", objDetRec.StampDescription)

    End Sub


    ''' <summary>
    ''' Looks a subitem up by name and either updates it or adds it. For example, on a new item
    ''' SubItems holds only index 0, the item text; the first call adds a subitem named "1" at index
    ''' 1, and a later call with "1" finds it and only changes its text.
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)

        Dim cSubItem As ListViewItem.ListViewSubItem
        If cItem.SubItems.ContainsKey(szKey) = True Then
            cItem.SubItems(szKey).Text = szText
        Else
            cSubItem = New ListViewItem.ListViewSubItem
            cSubItem.Text = szText
            cSubItem.Name = szKey
            cItem.SubItems.Add(cSubItem)
        End If

    End Sub

    ''' <summary>
    ''' Finds the scheme row by SchemeNo and edits it, or appends one and sets SchemeNo only on that
    ''' new row. It always returns True, whatever the two child saves report.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean

        If m_rstLoyaltySchemes.Find("SchemeNo = " & m_lCurrentOffset, False) = True Then
            Call m_rstLoyaltySchemes.Edit()
        Else
            Call m_rstLoyaltySchemes.AddNew()
            Call m_rstLoyaltySchemes.SetFields("SchemeNo", m_lCurrentOffset)
        End If
        Call m_rstLoyaltySchemes.SetFields("Description", txtDescription.Text)
        ' The money and points fields are read with DoubleValue. MaxPoints below is read with Val,
        ' which takes the leading number and gives 0 when there is none, so "12abc" saves 12 and
        ' "abc" saves 0.
        Call m_rstLoyaltySchemes.SetFields("MaxPointsPerTrans", txtMaxPointsPerTrans.DoubleValue())
        Call m_rstLoyaltySchemes.SetFields("MaxRedeemPerTrans", txtMaxRedeemPerTrans.DoubleValue())
        Call m_rstLoyaltySchemes.SetFields("MinSpend", txtMinSpend.DoubleValue())
        Call m_rstLoyaltySchemes.SetFields("AmountSpent", txtForEvery.DoubleValue())
        Call m_rstLoyaltySchemes.SetFields("Points", txtAward.DoubleValue())
        Call m_rstLoyaltySchemes.SetFields("RedValue", txtRedeemValue.DoubleValue())
        Call m_rstLoyaltySchemes.SetFields("LoyaltySchemeType", comSchemeType.SelectedItemData)
        Call m_rstLoyaltySchemes.SetFields("Message1", txtMessage1.Text)
        Call m_rstLoyaltySchemes.SetFields("Message2", txtMessage2.Text)
        Call m_rstLoyaltySchemes.SetFields("Message3", txtMessage3.Text)
        Call m_rstLoyaltySchemes.SetFields("Message4", txtMessage4.Text)
        Call m_rstLoyaltySchemes.SetFields("Message5", txtMessage5.Text)
        Call m_rstLoyaltySchemes.SetFields("SchemeNotUsedMessage1", txtNotUsedMessage1.Text)
        Call m_rstLoyaltySchemes.SetFields("SchemeNotUsedMessage2", txtNotUsedMessage2.Text)
        Call m_rstLoyaltySchemes.SetFields("SchemeNotUsedMessage3", txtNotUsedMessage3.Text)
        Call m_rstLoyaltySchemes.SetFields("SchemeNotUsedMessage4", txtNotUsedMessage4.Text)
        Call m_rstLoyaltySchemes.SetFields("SchemeNotUsedMessage5", txtNotUsedMessage5.Text)
        Call m_rstLoyaltySchemes.SetFields("RedeemBasketNo", ComRedeemBasket.SelectedItemData)


        Call m_rstLoyaltySchemes.SetFields("MaxPoints", Val(txtMaxPoints.Text))

        Call m_rstLoyaltySchemes.SetFields("PriceLevel", comPriceLevel.SelectedItemData)
        Call m_rstLoyaltySchemes.SetFields("AdjustmentNo", comAdjustment.SelectedItemData)

        Call m_rstLoyaltySchemes.SetFields("CustomerValidationRequired", chkEmailMustBeValidated.Checked())
        Call m_rstLoyaltySchemes.SetFields("AddPointsOnRedeem", chkAddPointsOnRedeemedValues.Checked())
        Call m_rstLoyaltySchemes.SetFields("Flags1", Flags1.Flag)
        ' The scheme row is written and closed before the child lists are saved; the child saves
        ' use their own record sets.
        Call m_rstLoyaltySchemes.Update()
        Call m_rstLoyaltySchemes.Close()

        Call SaveCardRanges()
        Call SaveStampCardView()

        Return True
    End Function


    ''' <summary>
    ''' m_lCurrentOffset is set first because every query here and in the save, delete and list
    ''' methods filters on it.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        txtOffset.Text = CStr(m_lCurrentOffset)

        If m_rstLoyaltySchemes.Find("SchemeNo = " & m_lCurrentOffset, False) = True Then
            txtMaxPointsPerTrans.Text = m_rstLoyaltySchemes.Fields("MaxPointsPerTrans")
            txtMaxRedeemPerTrans.Text = m_rstLoyaltySchemes.Fields("MaxRedeemPerTrans")
            txtDescription.Text = m_rstLoyaltySchemes.Fields("Description")
            txtMinSpend.Text = m_rstLoyaltySchemes.Fields("MinSpend")
            txtForEvery.Text = m_rstLoyaltySchemes.Fields("AmountSpent")
            txtAward.Text = m_rstLoyaltySchemes.DoubleValue("Points")
            txtRedeemValue.Text = m_rstLoyaltySchemes.Fields("RedValue")
            comSchemeType.SelectedItemData = m_rstLoyaltySchemes.LongValue("LoyaltySchemeType")

            txtMessage1.Text = m_rstLoyaltySchemes.StringValue("Message1")
            txtMessage2.Text = m_rstLoyaltySchemes.StringValue("Message2")
            txtMessage3.Text = m_rstLoyaltySchemes.StringValue("Message3")
            txtMessage4.Text = m_rstLoyaltySchemes.StringValue("Message4")
            txtMessage5.Text = m_rstLoyaltySchemes.StringValue("Message5")

            txtNotUsedMessage1.Text = m_rstLoyaltySchemes.StringValue("SchemeNotUsedMessage1")
            txtNotUsedMessage2.Text = m_rstLoyaltySchemes.StringValue("SchemeNotUsedMessage2")
            txtNotUsedMessage3.Text = m_rstLoyaltySchemes.StringValue("SchemeNotUsedMessage3")
            txtNotUsedMessage4.Text = m_rstLoyaltySchemes.StringValue("SchemeNotUsedMessage4")
            txtNotUsedMessage5.Text = m_rstLoyaltySchemes.StringValue("SchemeNotUsedMessage5")
            ComRedeemBasket.SelectedItemData = m_rstLoyaltySchemes.LongValue("RedeemBasketNo")

            txtMaxPoints.Text = CStr(m_rstLoyaltySchemes.Fields("MaxPoints"))

            comPriceLevel.SelectedItemData = m_rstLoyaltySchemes.Fields("PriceLevel")
            comAdjustment.SelectedItemData = m_rstLoyaltySchemes.Fields("AdjustmentNo")
            chkEmailMustBeValidated.Checked = m_rstLoyaltySchemes.Fields("CustomerValidationRequired")
            chkAddPointsOnRedeemedValues.Checked = m_rstLoyaltySchemes.Fields("AddPointsOnRedeem")
            Flags1.Flag = m_rstLoyaltySchemes.LongValue("Flags1")
            ' Delete is offered only when a stored row exists.
            DELETEButtonVisible = True
        Else
            ' record not found insert default values.
            txtDescription.Text = "Scheme " & m_lCurrentOffset
            comPriceLevel.SelectedItemData = 0
            comAdjustment.SelectedItemData = 0
            txtForEvery.Text = "1.00"
            txtAward.Text = "0.01"
            txtRedeemValue.Text = "0.01"
            comSchemeType.SelectedItemData = 0
            txtMinSpend.Text = "0.00"
            txtMaxPoints.Text = CStr(0)
            DELETEButtonVisible = False
            chkEmailMustBeValidated.Checked = False
            chkAddPointsOnRedeemedValues.Checked = False
            Flags1.Flag = 0
        End If


        ' Close runs whether or not Find matched.
        Call m_rstLoyaltySchemes.Close()

        ' The child views are loaded after the scheme so that they use the offset set above.
        Call InitCardRangesView()
        Call InitStampCardView()

        Return True
    End Function

    ''' <summary>
    ''' Both handlers discard the Boolean results of DeleteRecord and SaveRecord.
    ''' </summary>
    Private Sub LoyaltySchemes_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed

        Call DeleteRecord()

    End Sub

    Private Sub LoyaltySchemes_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub

    ''' <summary>
    ''' An empty range record is handed to the dialog, which fills it through the shared object
    ''' reference. It is added to the list only when the dialog returns OK, and nothing is written
    ''' to the table here; SaveCardRanges does that on save.
    ''' </summary>
    Private Sub btnAddNewRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewRestriction.Click
        Dim objNewRange As New cLoyaltySchemeCardRangeRec
        Dim frmfrm As New frmChangeLoyaltyCardRange(True, m_lCurrentOffset, objNewRange)
        frmfrm.StartPosition = FormStartPosition.CenterScreen
        Call frmfrm.ShowDialog()
        If frmfrm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Call AddListItem(objNewRange, lstCardRanges)
        End If
        ' ShowDialog does not dispose the form on close, so it is disposed explicitly.
        Call frmfrm.Dispose()
    End Sub

    ''' <summary>
    ''' Only the first selected item is removed. The matching table row goes when the list is saved,
    ''' because the save rewrites the table from the list.
    ''' </summary>
    Public Sub RemoveSelectedItem(ByVal objList As ListView)

        Dim cItem As ListViewItem
        If objList.SelectedItems.Count <> 0 Then
            cItem = objList.SelectedItems(0)
            If cItem Is Nothing = False Then
                Call RemoveItem(cItem, objList)

            End If
        End If

    End Sub

    Public Sub RemoveItem(ByVal cItem As ListViewItem, ByVal objListView As ListView)
        If cItem Is Nothing = False Then
            objListView.Items.Remove(cItem)
        End If
    End Sub

    Private Sub btnDeleteRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteRestriction.Click
        Call RemoveSelectedItem(lstCardRanges)
    End Sub


    ''' <summary>
    ''' Replaces the scheme's card ranges with exactly what the list holds. It deletes every row for
    ''' SchemeNo, then inserts one row per tagged item in list order. If the delete fails, nothing
    ''' is inserted and the result is False.
    ''' </summary>
    Public Function SaveCardRanges() As Boolean
        SaveCardRanges = True

        If m_rstLoyaltyCardRanges.Execute("Delete From " & m_rstLoyaltyCardRanges.TableName & " Where SchemeNo=" & m_lCurrentOffset, True) = True Then
            Dim iLpx As Integer
            Dim rDr As cLoyaltySchemeCardRangeRec
            For iLpx = 0 To lstCardRanges.Items.Count - 1
                rDr = CType(lstCardRanges.Items.Item(iLpx).Tag, cLoyaltySchemeCardRangeRec)
                If rDr Is Nothing = False Then
                    ' The ID=-1 filter opens the table for AddNew without loading existing rows. A
                    ' failed Update sets the result to False, but the loop goes on with the
                    ' remaining items.
                    If m_rstLoyaltyCardRanges.Open("Select * From " & m_rstLoyaltyCardRanges.TableName & " Where ID=-1", False) = True Then
                        Call m_rstLoyaltyCardRanges.AddNew()
                        Call m_rstLoyaltyCardRanges.SetFields("SchemeNo", m_lCurrentOffset)
                        Call m_rstLoyaltyCardRanges.SetFields("CardFrom", rDr.m_lCardFrom)
                        Call m_rstLoyaltyCardRanges.SetFields("CardTo", rDr.m_lCardTo)
                        If m_rstLoyaltyCardRanges.Update() = False Then
                            SaveCardRanges = False
                        End If
                        Call m_rstLoyaltyCardRanges.Close()
                    End If
                End If

            Next
        Else
            SaveCardRanges = False
        End If

    End Function

    ''' <summary>
    ''' Clears the stamp cache for this scheme, then rewrites the stamp offer rows in the same
    ''' delete-then-insert way as SaveCardRanges. Only SchemeNo and LoyaltyStampOffset are stored
    ''' for each row.
    ''' </summary>
    Public Function SaveStampCardView() As Boolean

        SaveStampCardView = True

        m_rstLoyaltySchemeStampOffers.ClearCache(m_lCurrentOffset)

        If m_rstLoyaltySchemeStampOffers.Execute("Delete From " & m_rstLoyaltySchemeStampOffers.TableName & " Where SchemeNo=" & m_lCurrentOffset, True) = True Then
            Dim iLpx As Integer
            Dim rDr As cLoyaltySchemeStampOffersRec
            For iLpx = 0 To lstStampCards.Items.Count - 1

                rDr = CType(lstStampCards.Items.Item(iLpx).Tag, cLoyaltySchemeStampOffersRec)
                If rDr Is Nothing = False Then

                    If m_rstLoyaltySchemeStampOffers.Open("Select * From " & m_rstLoyaltySchemeStampOffers.TableName & " Where ID=-1", False) = True Then

                        Call m_rstLoyaltySchemeStampOffers.AddNew()
                        Call m_rstLoyaltySchemeStampOffers.SetFields("SchemeNo", m_lCurrentOffset)
                        Call m_rstLoyaltySchemeStampOffers.SetFields("LoyaltyStampOffset", rDr.m_lLoyaltyStampOffset)
                        If m_rstLoyaltySchemeStampOffers.Update() = False Then
                            SaveStampCardView = False
                        End If
                        Call m_rstLoyaltySchemeStampOffers.Close()
                    End If
                End If

            Next
        Else
            SaveStampCardView = False
        End If
        ' This final Close runs even when the delete failed or the loop had already closed the
        ' record set.
        Call m_rstLoyaltySchemeStampOffers.Close()


    End Function

    ''' <summary>
    ''' Opens the range dialog in edit mode on the item's own record object. OK redraws the item
    ''' from the changed record, and Abort removes it from the list. Either way the table changes
    ''' only on the next save.
    ''' </summary>
    Private Sub lstCardRanges_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCardRanges.DoubleClick
        Dim cItem As ListViewItem = Nothing


        Dim rDr As cLoyaltySchemeCardRangeRec
        If lstCardRanges.SelectedItems.Count > 0 Then
            ' Reading the first selected item is guarded, so a failure leaves cItem as Nothing and
            ' the handler does nothing.
            Try
                cItem = lstCardRanges.SelectedItems(0)
            Catch ex As Exception
                cItem = Nothing
            End Try
        End If

        If Not cItem Is Nothing Then

            rDr = CType(cItem.Tag, cLoyaltySchemeCardRangeRec)
            If rDr Is Nothing = False Then
                Dim frmfrm As New frmChangeLoyaltyCardRange(False, m_lCurrentOffset, rDr)
                frmfrm.StartPosition = FormStartPosition.CenterScreen
                Call frmfrm.ShowDialog()
                If frmfrm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    Call InitItem(cItem, rDr)
                End If
                If frmfrm.DialogResult = System.Windows.Forms.DialogResult.Abort Then
                    Call RemoveItem(cItem, lstCardRanges)
                End If
                Call frmfrm.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like adding a card range: a new stamp record is filled by the dialog and listed only
    ''' on OK.
    ''' </summary>
    Private Sub btnAddStampCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddStampCard.Click

        Dim rDr As New cLoyaltySchemeStampOffersRec

        Dim frmfrm As New frmChangeLoyaltySchemeStamp(True, m_lCurrentOffset, rDr)

        frmfrm.StartPosition = FormStartPosition.CenterScreen
        Call frmfrm.ShowDialog()
        If frmfrm.DialogResult = Windows.Forms.DialogResult.OK Then
            AddStampCardListItem(rDr, lstStampCards)
        End If

        frmfrm.Dispose()

    End Sub

    ''' <summary>
    ''' Removes only the selected stamp item from the list; SaveStampCardView makes the table match
    ''' on save.
    ''' </summary>
    Private Sub btnRemoveStampCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveStampCard.Click
        Call RemoveSelectedItem(lstStampCards)

    End Sub


End Class
