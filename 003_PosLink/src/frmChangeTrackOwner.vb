' Shows a dialog that lists open tracks of the chosen kinds (clerk, table, tab) and lets the user
' hand the selected ones over to the current clerk. The constructor stores the kind flags, the
' excluded transaction and the current clerk's ID, and the Load handler then reads them to query
' the tracking service and fill the list. Tracks are left out if they belong to the excluded
' transaction, are not valid open tracks, or are already owned by the current clerk. Pressing OK
' sets the owner of each selected track, updates its row, and broadcasts an update built from the
' reloaded track file. The first failure stops the batch.
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.cTransaction

Public Class frmChangeTrackOwner

    ''' <summary>
    ''' Turns a clerk ID into display text for the owner and track columns. An ID of zero or less
    ''' gives an empty string, so unowned tracks show a blank owner. A positive ID not found in the
    ''' clerk cache gives the localized word plus the number, so ID 7 shows as "Clerk 7".
    ''' </summary>
    Private Function ClerkDesc(ByVal lClerkID As Int64) As String
        Dim szAns As String
        Dim objUser As cClerkRec = Nothing

        If lClerkID > 0 Then
            objUser = m_RstClerk.FindCache(lClerkID)
            If objUser IsNot Nothing Then
                szAns = objUser.Description
            Else
                szAns = cUsrTxt.Txt("Clerk") & " " & lClerkID
            End If
        Else
            szAns = String.Empty
        End If

        Return szAns
    End Function

    Private Sub frmIRCTrackSelect_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim objTracking As New cTracking

        RoundedListview1.ShowHeaders = True
        RoundedListview1.AddCol(1, 1, "Table 12345", StringAlignment.Near, "Track")
        RoundedListview1.AddCol(2, 1, "Total:", StringAlignment.Near, "Total")
        RoundedListview1.AddCol(3, 1, "Items:", StringAlignment.Near, "Items")
        RoundedListview1.AddCol(4, 1, "XXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Owner")

        RoundedListview1.AddCol(5, 1, "Change Owner:", StringAlignment.Near, "")

        RoundedListview1.NoRecordsText = "No Tracks"
        ' Column 5 is the toggle column, and its ticked rows are what the OK handler reads through
        ' SelectedItems.
        RoundedListview1.SetToggleCol(5, "Change Owner", "")

        RoundedListview1.DisableDoubleClick = True
        RoundedListview1.SizeToCols(4)
        If gblOptions.cThisECR IsNot Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableRoundedButtonBeep)
        End If

        RoundedListview1.ItemPadding = 10
        ' Several rows can be toggled at once, which is why the OK handler loops over every
        ' selected item.
        RoundedListview1.MultiToggleMode = True

        Dim objSettings As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.TypeCurrency)

        Dim bDONTShow As Boolean

        Dim objTrack As cTrackMasterRec
        Dim bOK As Boolean
        Dim objItem As RoundedListview.RoundedListViewItem
        Dim szDesc As String
        Dim arrTypes As New ArrayList
        ' The order of these checks sets the list order: clerk tracks first, then tables, then
        ' tabs. With no flag set, the loop never runs and the list shows "No Tracks".
        If m_bClerks Then arrTypes.Add(eTrackType.Clerk)
        If m_bTables Then arrTypes.Add(eTrackType.Table)
        If m_bTabs Then arrTypes.Add(eTrackType.Tab)

        ' The connection is dropped before the queries and again after them. The OK handler uses a
        ' separate cTracking instance.
        objTracking.Disconnect()

        For Each eType As eTrackType In arrTypes
            With objTracking.GetTracksList(eType,
                                           bDONTShow,
                                           True,
                                           True,
                                           cLog.eLogType.Tracking,
                                           gblOptions.objCurrentClerk,
                                           gblOptions.cThisECR,
                                           m_objTrans,
                                           False,
                                           gblOptions.szAppPath,
                                           -1L)
                If .m_arrTracks IsNot Nothing Then
                    ' The loop runs from 1 to Count, so it relies on m_arrTracks being indexed
                    ' from 1.
                    For i As Integer = 1 To .m_arrTracks.Count
                        objTrack = .m_arrTracks(i)
                        bOK = True

                        'don't show track that were orignally in this transaction
                        If m_objDontShowTransaction IsNot Nothing Then
                            ' A track is matched to the excluded transaction by comparing the
                            ' transaction GUID with the track's file name.
                            If m_objDontShowTransaction.TransactionGUID = objTrack.m_szFileName Then bOK = False
                        End If

                        'dont show invalids open tracks
                        If objTrack.ValidOpenTrack = False Then bOK = False

                        'Dont show clerks that are the curent owners
                        If objTrack.m_lFirstClerkSoldItem = m_iCurrentClerk Then bOK = False

                        If bOK Then
                            objItem = New CustomControl.RoundedListview.RoundedListViewItem
                            ' For any type not handled below, the description is just the raw
                            ' offset.
                            szDesc = objTrack.m_Offset
                            Select Case objTrack.m_Type
                                Case eTrackType.Clerk
                                    ' For clerk tracks the offset is a clerk ID, so it is resolved
                                    ' to a name.
                                    szDesc = ClerkDesc(objTrack.m_Offset)
                                Case eTrackType.Table
                                    szDesc = cUsrTxt.Txt("Table") & ": " & objTrack.m_Offset
                                Case eTrackType.Tab
                                    szDesc = cUsrTxt.Txt("Tab") & ": " & objTrack.m_Offset
                            End Select

                            objItem.SetItem(1, 1, szDesc)
                            ' The format always keeps two decimals and a leading digit, so a
                            ' subtotal of 0.5 with symbol "$" shows as "$0.50".
                            objItem.SetItem(2, 1, objSettings.CurrencySymbol & Format(objTrack.m_dSubTotal, "#0.00"))
                            objItem.SetItem(3, 1, objTrack.PLUCount)
                            objItem.SetItem(4, 1, ClerkDesc(objTrack.m_lFirstClerkSoldItem))
                            objItem.SetItem(5, 1, "Select Owner")
                            ' The track record is attached to the row so the OK handler can get it
                            ' back without another query.
                            objItem.ItemData = objTrack
                            RoundedListview1.AddItem(objItem)
                        End If
                    Next
                End If
            End With
        Next
        objTracking.Disconnect()
        RoundedListview1.AutoSetColWidths()

    End Sub

    Private m_bClerks As Boolean
    Private m_bTables As Boolean
    Private m_bTabs As Boolean

    Private m_iCurrentSession As Integer
    Private m_objTrans As cTransaction
    Private m_objDontShowTransaction As cTransaction = Nothing
    ''' <summary>
    ''' This stays 0 when no clerk is passed in. In that case the owner filter in Load also hides
    ''' tracks whose first clerk is 0.
    ''' </summary>
    Private m_iCurrentClerk As Integer = 0
    Private m_RstClerk As New cClerk

    ''' <summary>
    ''' The ByRef arguments are only read here. The transaction reference is kept and passed to
    ''' GetTracksList on load.
    ''' </summary>
    Public Sub New(objDONTShowTransaction As cTransaction,
                   bClerks As Boolean,
                   bTables As Boolean,
                   bTabs As Boolean,
                   ByRef objCurrentClerk As cClerkRec,
                   ByRef objTrans As cTransaction,
                   iCurrentSession As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        Me.SetControlFonts()

        m_bClerks = bClerks
        m_bTables = bTables
        m_bTabs = bTabs
        m_iCurrentSession = iCurrentSession
        m_objTrans = objTrans
        m_objDontShowTransaction = objDONTShowTransaction
        If objCurrentClerk IsNot Nothing Then
            m_iCurrentClerk = objCurrentClerk.ClerkID
        End If

        Me.Title = cUsrTxt.Txt("Change Track Owner")
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
        Dim objTrack As cTrackMasterRec
        If RoundedListview1.SelectedItems() IsNot Nothing Then

            Dim objTracking As New cTracking

            For Each objItem In RoundedListview1.SelectedItems()
                objTrack = objItem.ItemData
                ' Rows with no attached track record are skipped.
                If objTrack IsNot Nothing Then 'force out cancell
                    ' Tracks already owned by the current clerk need no change and are left alone.
                    If objTrack.m_lFirstClerkSoldItem <> m_iCurrentClerk Then

                        Dim objRes As EposComms.cTCPClient2.cSetTrackOwnerResult = objTracking.SetTrackOwner(Nothing,
                           objTrack,
                           m_iCurrentClerk,
                           Nothing,
                           gblOptions.cThisECR,
                           False,
                           gblOptions.szAppPath)

                        ' On failure the error box closes itself after the configured timeout and
                        ' the loop stops. Tracks updated earlier in the batch keep their new
                        ' owner, and the cleanup below still runs.
                        If objRes.m_bOK = False Then
                            Dim iFrm As New frmMsgBox("Error", objRes.m_szError)

                            iFrm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                            iFrm.initOK()
                            iFrm.ShowDialog()
                            iFrm.Dispose()
                            Exit For
                        End If

                        ' The local record and the owner column are updated only after the service
                        ' reports success, so the row matches the new owner without a reload.
                        objTrack.m_lFirstClerkSoldItem = m_iCurrentClerk
                        objItem.SetItem(4, 1, ClerkDesc(objTrack.m_lFirstClerkSoldItem))

                        Dim szTrackFile As String = objTrack.GetTrackPath(gblOptions.szAppPath)
                        ' The track file is read back from disk so the update message carries the
                        ' stored transaction, tagged with this dialog's session number.
                        Dim objSourceTrans As EposDatabase.cTransaction = cTransaction.Deserialize(szTrackFile, False, Nothing)

                        cTrackingMaster.SendTrackUpdateMessage(gblOptions.szAppPath,
                        objSourceTrans,
                        gblOptions.cThisECR,
                        m_iCurrentSession)

                    End If
                End If
            Next

            ' Disconnect once, after all owner changes have been sent.
            If objTracking IsNot Nothing Then
                objTracking.Disconnect()
                objTracking = Nothing
            End If

            ' All toggles are cleared and the list is redrawn, but the form stays open so the user
            ' can change more tracks or cancel.
            RoundedListview1.ToggleAll(False)
            RoundedListview1.Refresh()
        End If
    End Sub
End Class
