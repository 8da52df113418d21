' Lists the open table tabs and customer account tabs with the clerk each one is locked to, and
' lets the user move that lock to another clerk or clear it. The constructor sets up the columns,
' fills the transaction list through InitList and the clerk combo through InitClerkList. Apply
' reads the tracking record stored on each selected row and passes the chosen clerk ID to
' cTracking.EditClerkLock, rebuilding the list after each success. OK and Cancel on the list close
' the dialog, with SelectedItem holding the pressed row or Nothing.
Imports EposDatabase

Public Class frmxFerClerkLock
    ''' <summary>
    ''' Set to the row from the OK event and cleared on Cancel, so callers reading SelectedItem
    ''' after Cancel get Nothing.
    ''' </summary>
    Private m_SelectedItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
    ''' <summary>
    ''' Passed unchanged to both GetTracksList calls in InitList.
    ''' </summary>
    Private m_objTrans As cTransaction

    Public ReadOnly Property SelectedItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return m_SelectedItem
        End Get
    End Property

    ''' <summary>
    ''' Only the reference is kept, and the constructor never reassigns the parameter, so ByRef has
    ''' no effect on the caller here.
    ''' </summary>
    Public Sub New(ByRef objTans As EposDatabase.cTransaction)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()
        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        Me.Title = cUsrTxt.Txt("Select Transaction")

        Me.m_objTrans = objTans

        ' Column numbers 1 to 4 must match the SetItem indices used in InitList.
        Me.lstTransactions.AddCol(1, 1, 200, StringAlignment.Near, "Type")
        Me.lstTransactions.AddCol(2, 1, 300, StringAlignment.Near, "Clerk Locked To")
        Me.lstTransactions.AddCol(3, 1, 150, StringAlignment.Near, "Total")
        Me.lstTransactions.AddCol(4, 1, 150, StringAlignment.Near, "Items")
        Me.lstTransactions.ItemPadding = 12

        InitList()
        ' With no row given there is no tracking record, so the clerk combo is built without
        ' reference to any transaction.
        InitClerkList(Nothing)

    End Sub

    ''' <summary>
    ''' Clears and rebuilds the list from two queries, table tabs first and then account tabs,
    ''' storing each cTrackMasterRec in ItemData so btnApply_Click can read it back; it is called
    ''' again after each successful lock change.
    ''' </summary>
    Private Sub InitList()
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

        Dim objClerkDetails As cClerkRec = Nothing
        Dim objClerks As cClerk = New cClerk

        Dim objFinder As cTracking = New cTracking
        Dim objFound As cTracking.GetTracksListResult

        Me.lstTransactions.ClearItems()
        ' Both queries pass the same arguments and differ only in the track type, so they cover
        ' the same clerk, terminal and transaction.
        objFound = objFinder.GetTracksList(cTransaction.eTrackType.Tabs, False, True, False, cLog.eLogType.DEBUG, gblOptions.objCurrentClerk, gblOptions.cThisECR, Me.m_objTrans, False, gblOptions.szAppPath, -1)
        If Not (objFound.m_arrTracks Is Nothing) Then
            For Each objTracking As EposDatabase.cTrackMasterRec In objFound.m_arrTracks
                objItem = New CustomControl.RoundedListview.RoundedListViewItem
                objItem.SetItem(1, 1, "Table " & objTracking.m_Offset)
                ' A positive lock ID shows the cached clerk description; if the clerk is not
                ' cached it shows the raw ID, so a lock of 7 becomes "Clerk 7", and zero or less
                ' shows NOT LOCKED.
                If objTracking.m_lLockedToClerk > 0 Then
                    objClerkDetails = objClerks.FindCache(objTracking.m_lLockedToClerk)
                Else
                    objClerkDetails = Nothing
                End If
                If Not objClerkDetails Is Nothing Then
                    objItem.SetItem(2, 1, objClerkDetails.Description)
                ElseIf objTracking.m_lLockedToClerk > 0 Then
                    objItem.SetItem(2, 1, "Clerk " & objTracking.m_lLockedToClerk)
                Else
                    objItem.SetItem(2, 1, "NOT LOCKED")
                End If
                ' Two decimals with at least one digit before the point, so 12.5 shows as "12.50"
                ' and 0.456 as "0.46".
                objItem.SetItem(3, 1, Format(objTracking.m_dSubTotal, "#0.00"))
                objItem.SetItem(4, 1, objTracking.PLUCount)
                objItem.ItemData = objTracking
                Me.lstTransactions.AddItem(objItem)
            Next
        End If

        ' Plus tabs on customers' accounts.
        objFound = objFinder.GetTracksList(cTransaction.eTrackType.AccountTabs, False, True, False, cLog.eLogType.DEBUG, gblOptions.objCurrentClerk, gblOptions.cThisECR, Me.m_objTrans, False, gblOptions.szAppPath, -1)
        ' Account tab rows follow the same layout as table rows, with the label "Tab" instead of
        ' "Table".
        If Not (objFound.m_arrTracks Is Nothing) Then
            For Each objTracking As EposDatabase.cTrackMasterRec In objFound.m_arrTracks
                objItem = New CustomControl.RoundedListview.RoundedListViewItem
                objItem.SetItem(1, 1, "Tab " & objTracking.m_Offset)
                If objTracking.m_lLockedToClerk > 0 Then
                    objClerkDetails = objClerks.FindCache(objTracking.m_lLockedToClerk)
                Else
                    objClerkDetails = Nothing
                End If
                If Not objClerkDetails Is Nothing Then
                    objItem.SetItem(2, 1, objClerkDetails.Description)
                ElseIf objTracking.m_lLockedToClerk > 0 Then
                    objItem.SetItem(2, 1, "Clerk " & objTracking.m_lLockedToClerk)
                Else
                    objItem.SetItem(2, 1, "NOT LOCKED")
                End If
                objItem.SetItem(3, 1, Format(objTracking.m_dSubTotal, "#0.00"))
                objItem.SetItem(4, 1, objTracking.PLUCount)
                objItem.ItemData = objTracking
                Me.lstTransactions.AddItem(objItem)
            Next
        End If

        ' Multi-select lets one Apply press change the lock on several rows.
        Me.lstTransactions.MultiSelectMode = True

        Me.lstTransactions.AutoSetColWidths()
        ' The finder stays connected until both queries have been read.
        objFinder.Disconnect()
    End Sub

    Private Sub lstGuests_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstTransactions.OnCancelPressed
        Me.m_SelectedItem = Nothing
        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub lstTransactions_OnItemSelChanged(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstTransactions.OnItemSelChanged

    End Sub

    ''' <summary>
    ''' Builds the clerk combo with a NOT LOCKED entry first and then one entry per enabled clerk,
    ''' in ClerkID order.
    ''' </summary>
    Private Sub InitClerkList(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        Dim objClerks As cClerk
        Dim objTracking As cTrackMasterRec = Nothing
        Dim szDescription As String
        Dim objComboItem As CustomControl.ComboBoxExItem

        objClerks = New cClerk
        Me.comClerks.Items.Clear()


        Me.comClerks.AddCol(1, 30)
        Me.comClerks.AddCol(2, 620)

        objComboItem = New CustomControl.ComboBoxExItem
        objComboItem.SetItem(1, "0")
        objComboItem.SetItem(2, "NOT LOCKED")
        ' ItemData 0 means that choosing this entry and pressing Apply sets the lock to 0, which
        ' InitList then shows as NOT LOCKED.
        objComboItem.ItemData = 0
        Me.comClerks.Items.Add(objComboItem)

        If Not objItem Is Nothing Then
            objTracking = objItem.ItemData
        End If

        Dim iSelected As Integer
        ' 20Dec2013
        If Not objTracking Is Nothing Then
            iSelected = objTracking.m_lLockedToClerk
        End If

        objClerks.OrderBy = "ClerkID"
        ' A ClerkDisabled value of 0 or NULL both count as enabled.
        If (objClerks.Open("SELECT ClerkID, Description, SecurityLevel FROM Clerks WHERE (ClerkDisabled = 0) OR (ClerkDisabled IS NULL) ORDER BY ClerkID", True)) Then
            While objClerks.EOF = False
                szDescription = CStr(objClerks.Fields("Description"))
                ' Clerks with an empty description are left out of the combo.
                If szDescription.Length > 0 Then
                    objComboItem = New CustomControl.ComboBoxExItem
                    objComboItem.SetItem(1, objClerks.Fields("ClerkID"))
                    objComboItem.SetItem(2, szDescription)
                    objComboItem.ItemData = objClerks.Fields("ClerkID")
                    Me.comClerks.Items.Add(objComboItem)
                End If
                objClerks.MoveNext()
            End While
        End If
        objClerks.Close()


    End Sub

    ''' <summary>
    ''' Records the row carried in the event arguments rather than the list's own selection.
    ''' </summary>
    Private Sub lstGuests_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstTransactions.OnOkPressed
        '' DONT USE SELECTED ITEM
        Me.m_SelectedItem = e.Item
        Me.CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Applies the clerk chosen in the combo to every selected row, one row at a time.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Dim objTrack As cTrackMasterRec
        Dim objussrTrack As cTracking

        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
        Dim szFileName As String
        Dim bOK As Boolean

        objussrTrack = New cTracking

        ' With no clerk chosen, a message is shown and nothing is changed.
        If Me.comClerks.SelectedItemData Is Nothing Then
            Dim objMsgBox As frmMsgBox = New frmMsgBox("Error", "Select Clerk To Change")
            objMsgBox.initOK()
            objMsgBox.ShowDialog()
            objMsgBox.Dispose()
            Exit Sub
        End If

        ' The combo ItemData is either the 0 from the NOT LOCKED entry or a ClerkID field value,
        ' converted here to Long.
        Dim lClerkID As Long = Me.comClerks.SelectedItemData

        For Each objItem In Me.lstTransactions.SelectedItems
            szFileName = String.Empty
            bOK = False

            objTrack = Nothing
            If Not (objItem Is Nothing) Then objTrack = objItem.ItemData
            If Not objTrack Is Nothing Then szFileName = objTrack.m_szFileName

            ' A row with no tracking record or an empty file name is treated as a failure and gets
            ' the error message.
            If szFileName.Length > 0 Then
                ' EditClerkLock is called only when the ID differs, so choosing the clerk a row is
                ' already locked to counts as success without a write.
                If lClerkID <> objTrack.m_lLockedToClerk Then
                    bOK = objussrTrack.EditClerkLock(objTrack, lClerkID, Nothing, gblOptions.cThisECR, False, gblOptions.szAppPath)
                Else
                    bOK = True
                End If
            Else
                bOK = False
            End If

            If bOK Then
                ' Rebuilding the list makes the new lock show in the Clerk Locked To column.
                Me.InitList()
                Me.lstTransactions.SafeInvalidate()
                objItem = Me.lstTransactions.SelectedItem
            Else
                Dim objMsgBox As frmMsgBox = New frmMsgBox("Error", "Failed To Change Clerk Lock")
                objMsgBox.initOK()
                objMsgBox.ShowDialog()
                objMsgBox.Dispose()
            End If
        Next

        ' One tracking connection serves every row and is closed after the loop.
        objussrTrack.Disconnect()
    End Sub
End Class
