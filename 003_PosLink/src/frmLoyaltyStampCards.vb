' Edits one loyalty stamp card, identified by m_lCurrentOffset, whose data lives in a header table
' and two child tables for qualifying items and rewards. LoadRecord fills the header controls,
' then InitQualifyView and InitRewardView read the child rows into two list views, with each
' ListViewItem's Tag holding its record object. The add buttons open dialogs that fill a new
' record and append it to a list only, without touching the database. SaveRecord writes the
' header, then SaveQualifyItems and SaveRewardItems delete every child row for the offset and
' insert them again from the list Tags. The base form's OK and delete events route to SaveRecord
' and DeleteRecord.
Option Strict Off
Option Explicit On
Imports EposDatabase
Public Class frmLoyaltyStampCards
    Inherits frmProgramBase
    ''' <summary>
    ''' These three record objects are shared by every method below; each Open is paired with a
    ''' Close before the same object is opened again.
    ''' </summary>
    Private m_rstLoyaltyStampCards As New cLoyaltyStampCardHeader
    Private m_rstLoyaltyStampCardQualifyItems As New cLoyaltyStampCardQualifyItems
    Private m_rstLoyaltyStampCardRewards As New cLoyaltyStampCardRewards

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The combos are filled here, before any LoadRecord call, so that setting SelectedItemData
        ' later can find a matching entry.
        m_rstLoyaltyStampCards.initQualifyMethodCombo(Me.comQualifyMethod)
        m_rstLoyaltyStampCards.initMaxRewardsPeriod(Me.comMaxRewardPeriod)
    End Sub
    ''' <summary>
    ''' Uses delete-then-insert for the current offset. If the delete fails, no rows are inserted
    ''' and False is returned. A failed insert only sets the result to False, and the loop goes on
    ''' with the next item. Items whose stamp position or adjustment number is zero or negative are
    ''' skipped and not saved. For example, a row with StampPos 0 and Adjustment 5 is dropped.
    ''' </summary>
    Public Function SaveRewardItems() As Boolean
        Dim bResult As Boolean = True
        If m_rstLoyaltyStampCardRewards.Execute("Delete From " & m_rstLoyaltyStampCardRewards.TableName & " Where Offset=" & m_lCurrentOffset, True) Then
            ' Drops the cached reward rows for this offset after the delete, so the cache does not
            ' still hold rows that are no longer in the table.
            m_rstLoyaltyStampCardRewards.ClearCache(m_lCurrentOffset)
            Dim lNdx As Integer
            Dim objLoyaltyStampCardRewardsRec As cLoyaltyStampCardRewardsRec
            For lNdx = 0 To lstRewards.Items.Count - 1
                ' The Tag is the record object put there by InitRewardListItem; an item without
                ' one is skipped.
                objLoyaltyStampCardRewardsRec = lstRewards.Items(lNdx).Tag
                If objLoyaltyStampCardRewardsRec IsNot Nothing Then
                    If objLoyaltyStampCardRewardsRec.m_iStampPos > 0 AndAlso objLoyaltyStampCardRewardsRec.m_lAdjustmentNo > 0 Then
                        ' Opens the table filtered on ID=-1 only to get a writable set for AddNew.
                        ' The set is reopened for each item and closed right after its Update.
                        If m_rstLoyaltyStampCardRewards.Open("Select * From " & m_rstLoyaltyStampCardRewards.TableName & " Where ID=-1", False) Then
                            m_rstLoyaltyStampCardRewards.AddNew()
                            m_rstLoyaltyStampCardRewards.SetFields("Offset", m_lCurrentOffset)
                            m_rstLoyaltyStampCardRewards.SetFields("StampPos", objLoyaltyStampCardRewardsRec.m_iStampPos)
                            m_rstLoyaltyStampCardRewards.SetFields("Adjustment", objLoyaltyStampCardRewardsRec.m_lAdjustmentNo)

                            If m_rstLoyaltyStampCardRewards.Update = False Then
                                bResult = False
                            End If
                            m_rstLoyaltyStampCardRewards.Close()
                        End If
                    End If
                End If
            Next
        Else
            bResult = False
        End If
        ' Runs whether or not the delete succeeded, so the object is left closed in both cases.
        m_rstLoyaltyStampCardRewards.Close()
        Return bResult
    End Function
    ''' <summary>
    ''' Same delete-then-insert pattern as SaveRewardItems. A row is kept only when its item offset
    ''' is positive and its item type is not None.
    ''' </summary>
    Public Function SaveQualifyItems() As Boolean
        Dim bResult As Boolean = True
        If m_rstLoyaltyStampCardQualifyItems.Execute("Delete From " & m_rstLoyaltyStampCardQualifyItems.TableName & " Where Offset=" & m_lCurrentOffset, True) Then
            ' Removes cached qualify rows for this offset after the delete.
            m_rstLoyaltyStampCardQualifyItems.ClearCache(m_lCurrentOffset)
            Dim lNdx As Integer
            Dim objLoyaltyStampCardQualifyItemsRec As cLoyaltyStampCardQualifyItemsRec
            For lNdx = 0 To lstQualifyItems.Items.Count - 1
                objLoyaltyStampCardQualifyItemsRec = lstQualifyItems.Items(lNdx).Tag
                If objLoyaltyStampCardQualifyItemsRec IsNot Nothing Then
                    If objLoyaltyStampCardQualifyItemsRec.m_lItemOffset > 0 AndAlso objLoyaltyStampCardQualifyItemsRec.m_eItemType <> cLoyaltyStampCardQualifyItemsRec.eNumItemType.None Then
                        If m_rstLoyaltyStampCardQualifyItems.Open("Select * From " & m_rstLoyaltyStampCardQualifyItems.TableName & " Where ID=-1", False) Then
                            m_rstLoyaltyStampCardQualifyItems.AddNew()
                            m_rstLoyaltyStampCardQualifyItems.SetFields("Offset", m_lCurrentOffset)
                            m_rstLoyaltyStampCardQualifyItems.SetFields("ItemType", objLoyaltyStampCardQualifyItemsRec.m_eItemType)
                            m_rstLoyaltyStampCardQualifyItems.SetFields("ItemOffset", objLoyaltyStampCardQualifyItemsRec.m_lItemOffset)
                            If m_rstLoyaltyStampCardQualifyItems.Update = False Then
                                bResult = False
                            End If
                            m_rstLoyaltyStampCardQualifyItems.Close()
                        End If
                    End If
                End If
            Next
        Else
            bResult = False
        End If
        m_rstLoyaltyStampCardQualifyItems.Close()
        Return bResult
    End Function
    ''' <summary>
    ''' Deletes header rows by offset, then removes the cache entry keyed by the offset as a string,
    ''' whatever DeleteALL returned.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Dim bResult As Boolean
        bResult = m_rstLoyaltyStampCards.DeleteALL("Offset = " & m_lCurrentOffset)
        m_rstLoyaltyStampCards.RemoveCacheRec(CStr(m_lCurrentOffset))
        Return bResult
    End Function
    Public Overrides Function SaveRecord() As Boolean
        Dim bResult As Boolean = True
        ' Opening by offset decides between insert and edit: EOF means no header row exists yet,
        ' so a new one is added with its Offset set; otherwise the existing row is edited.
        If m_rstLoyaltyStampCards.Open("Select * From LoyaltyStampCardHeader Where Offset=" & m_lCurrentOffset, False) Then
            If m_rstLoyaltyStampCards.EOF Then
                m_rstLoyaltyStampCards.AddNew()
                m_rstLoyaltyStampCards.SetFields("Offset", m_lCurrentOffset)
            Else
                m_rstLoyaltyStampCards.Edit()
            End If
            m_rstLoyaltyStampCards.SetFields("Description", txtDescription.Text)
            m_rstLoyaltyStampCards.SetFields("TotalStamps", txtTotalStamps.IntValue)
            m_rstLoyaltyStampCards.SetFields("StampDescription", txtStampName.Text)
            m_rstLoyaltyStampCards.SetFields("MinSpend", txtMinSpendForReward.DoubleValue())
            m_rstLoyaltyStampCards.SetFields("RewardActiveFrom", txtRewardActiveFrom.DateTimeValue)
            m_rstLoyaltyStampCards.SetFields("RewardActiveTo", txtRewardActiveTo.DateTimeValue)
            m_rstLoyaltyStampCards.SetFields("RewardVaildDays", txtRewardValidDays.IntValue)
            ' Stores the item data of the selected entry, from the list built by
            ' initQualifyMethodCombo in the constructor.
            m_rstLoyaltyStampCards.SetFields("QualifyMethod", Me.comQualifyMethod.SelectedItemData)
            m_rstLoyaltyStampCards.SetFields("MaxRewardsPerQty", txtMaxRewardsPerQty.IntValue)
            m_rstLoyaltyStampCards.SetFields("MaxRewardPerVisit", txtMaxRewardPerVisit.IntValue)
            m_rstLoyaltyStampCards.SetFields("MaxRewardMethod", Me.comMaxRewardPeriod.SelectedItemData)


            ' A failed header update sets the result to False, but the child tables below are
            ' still saved.
            If m_rstLoyaltyStampCards.Update() = False Then
                bResult = False
            End If

        End If
        m_rstLoyaltyStampCards.Close()
        ' Both child tables are rewritten from the list views on every save, even when nothing in
        ' them changed. The method returns False if the header or either child save fails.
        If SaveQualifyItems() = False Then
            bResult = False
        End If
        If SaveRewardItems() = False Then
            bResult = False
        End If
        Return bResult
    End Function
    Public Sub InitQualifyView()

        ' Columns are added only on the first call; later calls only clear and refill the items.
        If Me.lstQualifyItems.Columns.Count < 1 Then
            Me.lstQualifyItems.Columns.Clear()
            Me.lstQualifyItems.Columns.Add("Type", 100, HorizontalAlignment.Left)
            Me.lstQualifyItems.Columns.Add("Offset", 100, HorizontalAlignment.Left)
            Me.lstQualifyItems.Columns.Add("Description", 260, HorizontalAlignment.Left)
        End If
        Me.lstQualifyItems.Items.Clear()
        ' Each row for the current offset becomes a record through InitFromDatabase, and that
        ' record is placed in the Tag of a new list item.
        If m_rstLoyaltyStampCardQualifyItems.Open("Select * From " & m_rstLoyaltyStampCardQualifyItems.TableName & " Where Offset=" & m_lCurrentOffset, False) Then
            Do While m_rstLoyaltyStampCardQualifyItems.EOF = False
                Dim objDetRec As cLoyaltyStampCardQualifyItemsRec
                objDetRec = New cLoyaltyStampCardQualifyItemsRec
                objDetRec.InitFromDatabase(Me.m_rstLoyaltyStampCardQualifyItems)
                AddQualifyListItem(objDetRec, Me.lstQualifyItems)
                m_rstLoyaltyStampCardQualifyItems.MoveNext()
            Loop
        End If
        m_rstLoyaltyStampCardQualifyItems.Close()
    End Sub
    ''' <summary>
    ''' Mirrors InitQualifyView for reward rows, with its own column set.
    ''' </summary>
    Public Sub InitRewardView()

        If Me.lstRewards.Columns.Count < 1 Then
            Me.lstRewards.Columns.Clear()
            Me.lstRewards.Columns.Add("Reward Position", 200, HorizontalAlignment.Left)
            Me.lstRewards.Columns.Add("Adjustment", 100, HorizontalAlignment.Left)
            Me.lstRewards.Columns.Add("Description", 260, HorizontalAlignment.Left)
        End If
        Me.lstRewards.Items.Clear()
        If m_rstLoyaltyStampCardRewards.Open("Select * From " & m_rstLoyaltyStampCardRewards.TableName & " Where Offset=" & m_lCurrentOffset, False) Then
            Do While m_rstLoyaltyStampCardRewards.EOF = False
                Dim objDetRec As cLoyaltyStampCardRewardsRec
                objDetRec = New cLoyaltyStampCardRewardsRec
                objDetRec.InitFromDatabase(Me.m_rstLoyaltyStampCardRewards)
                AddRewardListItem(objDetRec, Me.lstRewards)
                m_rstLoyaltyStampCardRewards.MoveNext()
            Loop
        End If
        m_rstLoyaltyStampCardRewards.Close()
    End Sub
    ''' <summary>
    ''' Sets m_lCurrentOffset first, because every query here and every later save or delete uses
    ''' it. Returns True whether or not a header row was found.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        If m_rstLoyaltyStampCards.Open("Select * From LoyaltyStampCardHeader Where Offset=" & m_lCurrentOffset, False) Then
            If m_rstLoyaltyStampCards.EOF = False Then
                txtDescription.Text = m_rstLoyaltyStampCards.StringValue("Description")
                txtTotalStamps.Text = m_rstLoyaltyStampCards.IntValue("TotalStamps")
                txtStampName.Text = m_rstLoyaltyStampCards.StringValue("StampDescription")
                txtMinSpendForReward.Text = m_rstLoyaltyStampCards.DoubleValue("MinSpend")
                txtRewardActiveFrom.DateTimeValue = m_rstLoyaltyStampCards.DateValue("RewardActiveFrom")
                txtRewardActiveTo.DateTimeValue = m_rstLoyaltyStampCards.DateValue("RewardActiveTo")
                txtRewardValidDays.Text = m_rstLoyaltyStampCards.IntValue("RewardVaildDays")
                comQualifyMethod.SelectedItemData = m_rstLoyaltyStampCards.IntValue("QualifyMethod")
                txtMaxRewardsPerQty.Text = m_rstLoyaltyStampCards.IntValue("MaxRewardsPerQty")
                txtMaxRewardPerVisit.Text = m_rstLoyaltyStampCards.IntValue("MaxRewardPerVisit")
                comMaxRewardPeriod.SelectedItemData = m_rstLoyaltyStampCards.IntValue("MaxRewardMethod")
            End If
        End If
        m_rstLoyaltyStampCards.Close()
        ' The child views load after the header, using the same offset.
        InitQualifyView()
        InitRewardView()
        Return True
    End Function
    ''' <summary>
    ''' The Boolean result of DeleteRecord is ignored.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Me.DeleteRecord()
    End Sub
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        ' The Boolean result of SaveRecord is ignored.
        SaveRecord()
    End Sub
    ''' <summary>
    ''' The new record is preset with the card's offset and handed to the dialog, which fills it in
    ''' place. It is added to the list only on OK, and is written to the database only when
    ''' SaveRecord runs SaveQualifyItems.
    ''' </summary>
    Private Sub btnAddNewQualifyItem_Click(sender As Object, e As EventArgs) Handles btnAddNewQualifyItem.Click
        Dim objDetRec As New cLoyaltyStampCardQualifyItemsRec
        objDetRec.m_lOffset = Me.m_lCurrentOffset


        Dim objForm As New frmChangeLoyaltyStampCardQualifyItems(True, Me.m_lCurrentOffset, objDetRec)
        objForm.StartPosition = FormStartPosition.CenterScreen
        objForm.ShowDialog()
        If objForm.DialogResult = DialogResult.OK Then
            AddQualifyListItem(objDetRec, Me.lstQualifyItems)
        End If
        ' Disposed after DialogResult has been read, on both the OK and the cancel path.
        objForm.Dispose()
    End Sub
    ''' <summary>
    ''' Builds the item fully before adding it to the list view.
    ''' </summary>
    Public Sub AddQualifyListItem(objDetRec As cLoyaltyStampCardQualifyItemsRec, objListView As ListView)
        Dim cItem As New ListViewItem
        InitQualifyListItem(cItem, objDetRec)
        objListView.Items.Add(cItem)
    End Sub
    Public Sub AddRewardListItem(objDetRec As cLoyaltyStampCardRewardsRec, objListView As ListView)
        Dim cItem As New ListViewItem
        InitRewardListItem(cItem, objDetRec)
        objListView.Items.Add(cItem)
    End Sub
    ''' <summary>
    ''' Column 0 shows the type string. Subitems keyed "1" and "2" fill the Offset and Description
    ''' columns. The Tag keeps the record that SaveQualifyItems reads back.
    ''' </summary>
    Public Sub InitQualifyListItem(ByVal cItem As ListViewItem, ByVal objDetRec As cLoyaltyStampCardQualifyItemsRec)
        cItem.Text = objDetRec.ItemTypeString
        cItem.Tag = objDetRec
        Call UpdateListItem(cItem, "1", CStr(objDetRec.m_lItemOffset))
        Call UpdateListItem(cItem, "2", objDetRec.GetItemDesc)
    End Sub
    Public Sub InitRewardListItem(ByVal cItem As ListViewItem, ByVal objDetRec As cLoyaltyStampCardRewardsRec)
        ' The integer stamp position is converted to text implicitly, which Option Strict Off
        ' allows.
        cItem.Text = objDetRec.m_iStampPos
        cItem.Tag = objDetRec
        Call UpdateListItem(cItem, "1", CStr(objDetRec.m_lAdjustmentNo))
        Call UpdateListItem(cItem, "2", objDetRec.GetItemDesc)
    End Sub
    ''' <summary>
    ''' Updates the subitem named szKey if one exists, or else appends a new one with that name. On
    ''' a fresh item, calling with "1" and then "2" appends them in that order, so they line up with
    ''' the second and third columns.
    ''' </summary>
    Private Sub UpdateListItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)
        Dim cSubItem As ListViewItem.ListViewSubItem

        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
        Else
            cSubItem = New ListViewItem.ListViewSubItem
            cSubItem.Text = szText
            cSubItem.Name = szKey
            cItem.SubItems.Add(cSubItem)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as adding a qualify item: the dialog fills objDetRec, and on OK it is added to
    ''' lstRewards, to be saved later by SaveRewardItems.
    ''' </summary>
    Private Sub btnAddReward_Click(sender As Object, e As EventArgs) Handles btnAddReward.Click
        Dim objDetRec As New cLoyaltyStampCardRewardsRec
        objDetRec.m_lOffset = Me.m_lCurrentOffset


        Dim objForm As New frmChangeLoyaltyStampCardRewardItems(True, Me.m_lCurrentOffset, objDetRec)
        objForm.StartPosition = FormStartPosition.CenterScreen
        objForm.ShowDialog()
        If objForm.DialogResult = DialogResult.OK Then
            AddRewardListItem(objDetRec, Me.lstRewards)
        End If
        objForm.Dispose()
    End Sub
End Class
