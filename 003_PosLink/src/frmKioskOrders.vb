' Shows kiosk orders collected from every till and lets the clerk move the selected order through
' its life: paying it, marking it ready or collected, sending it to the kitchen, cancelling it,
' viewing it or reprinting it. The constructor fills the status filter, lays out the list columns
' and starts a background thread in StartLoad. That thread fetches orders through cTracking about
' once a minute, merges them into the list with AddItemToList and UpdateItem, deletes rows that
' did not come back, and refreshes the buttons through InitButton. The button handlers change the
' record, push it back with UpdateKioskOrder and raise m_iStatusGeneration, and some also raise
' m_iUpdatingStatus. Those two fields let the poll thread skip or drop a fetch that overlaps a
' status change. DoCloseForm clears m_bRunning so the loop winds down.
#Region " Imports "
Imports EposDatabase
Imports CustomControl.RoundedListview
Imports System.Threading
Imports EposComms
#End Region

''' <summary>
''' The list and the buttons are read and written from two threads: the UI thread, through the click
''' handlers, and the poll thread in StartLoad. Only InitButton marshals itself onto the UI thread.
''' </summary>
Public Class frmKioskOrders
#Region " Delegates "
      Private Delegate Sub DelegateShowList()
      ''' <summary>
      ''' Lets InitButton call itself again through Control.Invoke when StartLoad calls it from the
      ''' poll thread. The record is passed in the object array.
      ''' </summary>
      Private Delegate Sub DelegateInitButton(ByRef objHeaderRec As cKioskOrders.cKioskOrdersRec)
#End Region
#Region " Private Members "
      ''' <summary>
      ''' The clerk who opened the screen. Kitchen video status updates and the double-click receipt
      ''' preview use it.
      ''' </summary>
      Private m_objCurrentClerk As cClerkRec
      Private m_szCurrencySymbol As String = String.Empty
      ''' <summary>
      ''' The engine that runs the subtotal and media payment in PayForTrans and the void hooks in
      ''' CancelTrans.
      ''' </summary>
      Private m_objEngine As cEposEngine = Nothing
      Private m_objLoadThread As Thread = Nothing
      ''' <summary>
      ''' The latest poll result. StartLoad sets it to Nothing when a status change overlapped the
      ''' fetch, and Nothing means that round changes nothing in the list.
      ''' </summary>
      Private m_objGetKioskOrdersResult As cTracking.cGetKioskOrdersResult = Nothing
      ''' <summary>
      ''' Keeps StartLoad's outer loop running. It is set before the thread starts and cleared by
      ''' DoCloseForm. The thread only re-checks it after a full wait, and the repaint check also
      ''' reads it.
      ''' </summary>
      Private m_bRunning As Boolean
      ''' <summary>
      ''' Nonzero while btnCollected_Click or CancelTrans is in the middle of a status change. While
      ''' it is nonzero, StartLoad neither starts a fetch nor keeps one that finished.
      ''' </summary>
      Private m_iUpdatingStatus As Integer = 0
      ''' <summary>
      ''' Raised each time a button handler starts a status change. The poll thread discards a
      ''' fetch that overlapped one.
      ''' </summary>
      Private m_iStatusGeneration As Integer = 0
      ''' <summary>
      ''' Set when the filter changes. StartLoad clears it and cuts short its wait for the next
      ''' minute, so the list is rebuilt under the new filter at once.
      ''' </summary>
      Private m_bBreakWait As Boolean = False
#End Region
#Region " New "
      ''' <summary>
      ''' The ItemData of each filter entry is the value StartLoad compares with each record's
      ''' status code. The value -1 is kept for "All", so -1 must never be a real status code.
      ''' </summary>
      Public Sub New(ByRef objCurrentClerk As cClerkRec, _
                     ByVal szCurrencySymbol As String, _
                     ByVal objEngine As cEposEngine)

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Runs before the filter items and columns are built, so those controls pick up the
            ' fonts it sets.
            SetControlFonts()

            ' Add any initialization after the InitializeComponent() call.
            m_objCurrentClerk = objCurrentClerk
            m_szCurrencySymbol = szCurrencySymbol
            m_objEngine = objEngine

            ' Items are added in this order: All, Started, Paid, Cancelled, Ready, Collected.
            ' Their positions matter because of the SelectedIndex set below.
            Dim objItem As New CustomControl.ComboBoxExItem()
            objItem.SetItem(1, "All")
            objItem.ItemData = -1
            comFilter.Items.Add(objItem)

            objItem = New CustomControl.ComboBoxExItem()
            objItem.SetItem(1, "Started")
            objItem.ItemData = cKioskOrders.cKioskOrdersRec.eStatusCode.eStarted
            comFilter.Items.Add(objItem)

            objItem = New CustomControl.ComboBoxExItem()
            objItem.SetItem(1, "Paid")
            objItem.ItemData = cKioskOrders.cKioskOrdersRec.eStatusCode.ePaid
            comFilter.Items.Add(objItem)

            objItem = New CustomControl.ComboBoxExItem()
            objItem.SetItem(1, "Cancelled")
            objItem.ItemData = cKioskOrders.cKioskOrdersRec.eStatusCode.eCancelled
            comFilter.Items.Add(objItem)

            objItem = New CustomControl.ComboBoxExItem()
            objItem.SetItem(1, "Ready")
            objItem.ItemData = cKioskOrders.cKioskOrdersRec.eStatusCode.eReady
            comFilter.Items.Add(objItem)

            objItem = New CustomControl.ComboBoxExItem()
            objItem.SetItem(1, "Collected")
            objItem.ItemData = cKioskOrders.cKioskOrdersRec.eStatusCode.eCollected
            comFilter.Items.Add(objItem)
            ' Index 2 is the third item added, which is "Paid". The screen therefore opens showing
            ' only paid orders until the clerk picks another filter.
            comFilter.SelectedIndex = 2

            ' Stays hidden until InitButton sees a selected order whose status calls for it.
            btnCollected.Visible = False
            If gblOptions.cThisECR IsNot Nothing Then
                ' Copies the till's beep setting into the list, but only when the till record is
                ' loaded.
                Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eBeepDisabled)
            End If
            RoundedListview1.ItemPadding = 12
            RoundedListview1.Visible = True

            Me.Title = "Orders"

            ' The column numbers 1 to 8 here are the same numbers UpdateItem passes to SetItem. A
            ' column added or moved here must be matched there.
            Me.RoundedListview1.ClearCols()
            Me.RoundedListview1.AddCol(1, 1, "12:33:33xx", StringAlignment.Near, "OrderTime")
            Me.RoundedListview1.AddCol(2, 1, "12:33:33xx", StringAlignment.Near, "OrderDate")
            Me.RoundedListview1.AddCol(3, 1, "Elapsedx", StringAlignment.Center, "Elapsed")
            Me.RoundedListview1.AddCol(4, 1, "XXXXXXXXXXXXXXXXX", StringAlignment.Near, "Reference")
            Me.RoundedListview1.AddCol(5, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Type")
            Me.RoundedListview1.AddCol(6, 1, "BillNoXX", StringAlignment.Near, "BillNo")
            Me.RoundedListview1.AddCol(7, 1, "StatusXXXXXXXX", StringAlignment.Near, "Status")
            Me.RoundedListview1.AddCol(8, 1, "HH:MMX", StringAlignment.Center, "Prepare Countdown")
            Me.RoundedListview1.ShowHeaders = True

            ' The thread is created once per form. m_bRunning is set before Start so the loop's
            ' first test passes.
            If m_objLoadThread Is Nothing Then
                m_objLoadThread = New Thread(AddressOf StartLoad)
                ' The name only labels the thread in debuggers and dumps.
                m_objLoadThread.Name = "frmKioskOrders.New"
                m_bRunning = True
                m_objLoadThread.Start()
            End If
      End Sub
#End Region

#Region "AddItemToList"
      ''' <summary>
      ''' Finds the row for a record by its combined order reference and kiosk ID, updating that row
      ''' or appending a new one. It returns True for a new row, or when UpdateItem reports a change
      ''' in status, remaining kitchen time or elapsed time. StartLoad uses that result to decide
      ''' whether to repaint and refresh the buttons.
      ''' </summary>
      Private Function AddItemToList(ByVal objKioskOrdersRec As cKioskOrders.cKioskOrdersRec) As Boolean
            Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
            Dim bNew As Boolean
            ' Any exception while scanning the rows is swallowed. If no match was found before it,
            ' a new row is added, so the same order can then appear twice.
            Try
                  For Each objListItem As CustomControl.RoundedListview.RoundedListViewItem In Me.RoundedListview1.Items
                        ' The key joins the order reference with the kiosk ID, so the same
                        ' reference from two kiosks gives two rows. Every row's ItemData must be a
                        ' cKioskOrdersRec or the cast throws into the empty Catch.
                        If DirectCast(objListItem.ItemData, cKioskOrders.cKioskOrdersRec).KioskOrderRefAndKioskID = objKioskOrdersRec.KioskOrderRefAndKioskID Then
                              'Got it 
                              objItem = objListItem
                              Exit For
                        End If
                  Next objListItem
            Catch ex As Exception

            End Try
            If objItem Is Nothing Then
                  objItem = New CustomControl.RoundedListview.RoundedListViewItem()
                  ' A fresh item has no ItemData, so UpdateItem always reports a change here. Its
                  ' result is not needed because bNew is set directly.
                  UpdateItem(objItem, objKioskOrdersRec)
                  Me.RoundedListview1.Items.Add(objItem)
                  bNew = True
            Else
                  bNew = UpdateItem(objItem, objKioskOrdersRec)
            End If
            Return bNew
      End Function
#End Region
#Region " UpdateItem "
      ''' <summary>
      ''' Rewrites all eight columns and stores the new record as the row's ItemData. It returns
      ''' True only when the old record is missing or differs in status code, KPRemainTime or
      ''' Elapsed. For example, if only BillNo changed, the row text is updated but False is
      ''' returned, so StartLoad will not repaint for that alone.
      ''' </summary>
      Private Function UpdateItem(ByRef objItem As CustomControl.RoundedListview.RoundedListViewItem,
                                  ByVal objKioskOrdersRec As cKioskOrders.cKioskOrdersRec) As Boolean
            Dim bChanged As Boolean = False

            ' The record held before this call. It is compared with the incoming one before being
            ' replaced below.
            Dim objOldRec As cKioskOrders.cKioskOrdersRec = objItem.ItemData
            If objOldRec IsNot Nothing Then
                  If objOldRec.m_eStatusCode <> objKioskOrdersRec.m_eStatusCode Then bChanged = True
                  If objOldRec.KPRemainTime <> objKioskOrdersRec.KPRemainTime Then bChanged = True
                  If objOldRec.Elapsed <> objKioskOrdersRec.Elapsed Then bChanged = True
            Else
                  bChanged = True
            End If
            ' The order time fills both the time column and the date column. The date uses "/" as
            ' its separator.
            objItem.SetItem(1, 1, cUtilities.FormatTimeString(objKioskOrdersRec.m_dtOrderTime, False))
            objItem.SetItem(2, 1, cUtilities.FormatDateString(objKioskOrdersRec.m_dtOrderTime, True, "/"))
            objItem.SetItem(3, 1, objKioskOrdersRec.Elapsed)
            objItem.SetItem(4, 1, objKioskOrdersRec.KioskOrderRef)
            objItem.SetItem(5, 1, objKioskOrdersRec.OrderType)
            objItem.SetItem(6, 1, objKioskOrdersRec.BillNo)
            objItem.SetItem(7, 1, objKioskOrdersRec.StatusString)
            objItem.SetItem(8, 1, objKioskOrdersRec.KPRemainTime)
            ' Replacing ItemData means the next comparison, and any click handler reading the
            ' selected row, sees this record.
            objItem.ItemData = objKioskOrdersRec
            Return bChanged
      End Function
#End Region
#Region " BreakWait "
      ''' <summary>
      ''' Shared between the UI thread, which sets it from the filter, and the poll thread, which
      ''' reads it and resets it to False.
      ''' </summary>
      Public Property BreakWait() As Boolean
            Get
                  Return m_bBreakWait
            End Get
            Set(ByVal Value As Boolean)
                  m_bBreakWait = Value
            End Set
      End Property
#End Region

#Region " StartLoad "
      ''' <summary>
      ''' The poll loop. Each round snapshots the status generation, lists the current rows, fetches
      ''' orders from all tills, flattens and sorts them, applies the status filter, and merges the
      ''' result into the list. It then removes rows that are no longer wanted, repaints and
      ''' refreshes the buttons, and waits until the clock minute changes. The first fetch happens
      ''' about 300 ms after the thread starts.
      ''' </summary>
      Private Sub StartLoad()
            ' runs on separate thread 
            Thread.Sleep(300)
            ' One cTracking object serves every round. Disconnect is called after each fetch, and
            ' the next GetKioskOrders call runs on the same object.
            Dim objTrack As New cTracking
            Dim iMinutes As Integer
            Dim iGeneration As Integer
            While m_bRunning = True

                  '#*  bStatusChanged is used to update the screen 
                  '#*  IF THERE IS A SATUS CHANGE (collected / Sent to Kitchen / Cancelled etx) (  uodate screen)
                  iGeneration = Thread.VolatileRead(m_iStatusGeneration)
                  ' While a click handler is changing a status, the whole fetch is skipped for
                  ' this round and the loop goes straight to the wait.
                  If m_iUpdatingStatus = 0 Then          ' Do not select whilst updating the status
                        ' Holds every row currently shown, keyed by reference plus kiosk ID. Each
                        ' record that is returned and passes the filter is removed from it.
                        ' Whatever remains is deleted from the list afterwards. If two rows share
                        ' a key, only the first is tracked.
                        Dim objHash As New Hashtable
                        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
                        Dim objKioskOrders As cKioskOrders.cKioskOrdersRec

                        For Each objItem In Me.RoundedListview1.Items
                              objKioskOrders = objItem.ItemData
                              If objHash.ContainsKey(objKioskOrders.KioskOrderRefAndKioskID) = False Then
                                    'add to hash list so we can see if we lose anything
                                    objHash.Add(objKioskOrders.KioskOrderRefAndKioskID, objItem)
                              End If
                        Next
                        ' Becomes True when any row is added, changed or removed. It drives both
                        ' the repaint and the button refresh.
                        Dim bStatusChanged As Boolean = False
                        m_objGetKioskOrdersResult = objTrack.GetKioskOrders(gblOptions.cThisECR)
                        ' Drops the fetched data if a status change began during the fetch. For
                        ' example, the generation is 5 when the fetch starts, the clerk presses
                        ' Ready, and the generation becomes 6. The fetch, which may still say
                        ' Paid, is discarded, so the row does not flip back, and the next round
                        ' fetches fresh data.
                        If m_iUpdatingStatus <> 0 OrElse iGeneration <> Thread.VolatileRead(m_iStatusGeneration) Then m_objGetKioskOrdersResult = Nothing
                        If m_objGetKioskOrdersResult IsNot Nothing Then
                              ' On error only the prompt changes. The list keeps its rows.
                              If m_objGetKioskOrdersResult.m_bError Then
                                    Prompt = m_objGetKioskOrdersResult.m_szError
                              ElseIf m_objGetKioskOrdersResult.m_arrRecords IsNot Nothing Then
                                    ' When no records come back, only the prompt changes. Rows
                                    ' already shown stay, because the removal pass runs only
                                    ' inside this branch.
                                    If m_objGetKioskOrdersResult.m_arrRecords.Length > 0 Then
                                          ' List of Kiosk Orders form all Tills 
                                          Dim objList As New ArrayList
                                          Dim objKioskOrderTillTable As cTCPClient2.cKioskOrdersTillRec
                                          ' The outer array holds one entry per till. Each order
                                          ' is stamped with its till's terminal number in m_iOnEcr
                                          ' before being added to a single flat list.
                                          For Each objKioskOrderTillTable In m_objGetKioskOrdersResult.m_arrRecords
                                                If objKioskOrderTillTable IsNot Nothing Then


                                                      If objKioskOrderTillTable.m_arrRecords IsNot Nothing Then
                                                            Dim objHeader As cKioskOrders.cKioskOrdersRec
                                                            For Each objHeader In objKioskOrderTillTable.m_arrRecords
                                                                  objHeader.m_iOnEcr = objKioskOrderTillTable.m_iTerminalNo
                                                                  objList.Add(objHeader)
                                                            Next
                                                      End If
                                                End If

                                          Next
                                          ' A cKioskOrdersRec instance is passed as the comparer,
                                          ' so that class decides the row order. Rows are appended
                                          ' in this sorted order when they are new.
                                          Dim objSorter As New cKioskOrders.cKioskOrdersRec()
                                          objList.Sort(objSorter)

                                          ' The filter is read from the combo box on the poll
                                          ' thread. If that fails, -1 is used, which shows every
                                          ' status.
                                          Dim iStatusFilter As Integer
                                          Try
                                                iStatusFilter = comFilter.SelectedItemData
                                          Catch ex As Exception
                                                iStatusFilter = -1
                                          End Try
                                          Dim objReturnRec As cKioskOrders.cKioskOrdersRec
                                          ' Records hidden by the filter are not removed from the
                                          ' hash, so their existing rows are deleted below. For
                                          ' example, with the filter on Paid, an order that has
                                          ' moved to Ready is skipped here and its row disappears
                                          ' this round.
                                          For Each objReturnRec In objList
                                                Dim bInclude As Boolean = False
                                                If iStatusFilter = -1 Then
                                                      'All
                                                      bInclude = True
                                                Else
                                                      If objReturnRec.m_eStatusCode = iStatusFilter Then
                                                            bInclude = True
                                                      End If
                                                End If

                                                If bInclude = True Then
                                                      Dim bNew As Boolean


                                                      bNew = AddItemToList(objReturnRec)
                                                      If bNew = True Then bStatusChanged = True
                                                      ' Removing the key marks the row as still wanted so
                                                      ' the removal pass leaves it.
                                                      If objHash.ContainsKey(objReturnRec.KioskOrderRefAndKioskID) Then objHash.Remove(objReturnRec.KioskOrderRefAndKioskID)


                                                End If

                                          Next

                                          ' Any remaining entries are rows whose orders either did
                                          ' not come back from the tills or no longer match the
                                          ' filter.
                                          If objHash.Count > 0 Then
                                                'remove any records that no longer in the database
                                                Dim objHEnum As IDictionaryEnumerator = objHash.GetEnumerator
                                                While objHEnum.MoveNext
                                                      Dim objHEntry As DictionaryEntry = objHEnum.Current
                                                      Me.RoundedListview1.RemoveItem(objHEntry.Value)
                                                End While
                                                bStatusChanged = True
                                                objHash.Clear()
                                          End If
                                          ' Skips the repaint once DoCloseForm has cleared
                                          ' m_bRunning.
                                          If m_bRunning = True Then
                                                If bStatusChanged = True Then
                                                      Me.RoundedListview1.SafeInvalidate()

                                                End If
                                          End If
                                    Else
                                          Prompt = "No Orders"
                                    End If
                              Else
                                    Prompt = "No Orders"
                              End If
                        End If
                        ' Runs after every fetch, whether it failed, was discarded or succeeded.
                        objTrack.Disconnect()

                        ' The selected row may have changed status or been removed, so the buttons
                        ' are rebuilt from whatever is selected now. When nothing is selected, all
                        ' the action buttons are hidden.
                        If bStatusChanged Then
                              Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
                              If objSelectedItem IsNot Nothing Then
                                    Dim objSelectedOrder As cKioskOrders.cKioskOrdersRec = objSelectedItem.ItemData
                                    InitButton(objSelectedOrder)
                              Else
                                    Dim objSelectedOrder As cKioskOrders.cKioskOrdersRec = Nothing
                                    InitButton(objSelectedOrder)
                              End If
                        End If
                  End If
                  ' Waits until the clock minute changes rather than a fixed minute. For example,
                  ' a fetch that ends at 10:15:42 is followed by the next one at 10:16:00, so the
                  ' gap can be anywhere from a moment to about a minute. The 1 ms sleep lets
                  ' BreakWait be noticed quickly.
                  iMinutes = Date.Now.Minute
                  While Date.Now.Minute = iMinutes
                        ' Resetting the flag means one filter change triggers exactly one early
                        ' refresh.
                        If BreakWait = True Then
                              BreakWait = False
                              Exit While
                        End If
                        System.Threading.Thread.Sleep(1)
                  End While
            End While
      End Sub
#End Region

#Region "frmKioskOrders_Load"
      Private Sub frmKioskOrders_Load(sender As Object, e As System.EventArgs) Handles Me.Load
            Me.RoundedListview1.SizeToCols(4)

      End Sub
#End Region

#Region " frmListSelection_OnCancelPressed "
      ''' <summary>
      ''' Cancel closes the form through the same path as OK, stopping the poll loop first.
      ''' </summary>
      Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
            DoCloseForm(DialogResult.Cancel)
      End Sub

#End Region

#Region " frmWastageBook_OnOKPressed "
      ''' <summary>
      ''' OK closes the form the same way as Cancel but returns DialogResult.OK.
      ''' </summary>
      Private Sub frmWastageBook_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
            DoCloseForm(DialogResult.OK)
      End Sub
#End Region

#Region " DoCloseForm "
      ''' <summary>
      ''' m_bRunning is cleared before the form closes, so the poll thread stops repainting. It
      ''' leaves its loop when its current wait for the next minute ends.
      ''' </summary>
      Private Sub DoCloseForm(ByVal objRes As System.Windows.Forms.DialogResult)
            m_bRunning = False
            CloseForm(objRes)
            Me.Close()
      End Sub

#End Region

#Region " RoundedListview1_OnItemSelChanged "
      ''' <summary>
      ''' A cleared selection hides every action button. A row without a record leaves the buttons
      ''' as they were.
      ''' </summary>
      Private Sub RoundedListview1_OnItemSelChanged(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemSelChanged
            If e.Item IsNot Nothing Then
                  Dim objHeaderRec As cKioskOrders.cKioskOrdersRec = e.Item.ItemData
                  If objHeaderRec IsNot Nothing Then
                        InitButton(objHeaderRec)
                  End If
            Else
                  Dim objHeaderRec As cKioskOrders.cKioskOrdersRec = Nothing
                  InitButton(objHeaderRec)
            End If

      End Sub
#End Region

#Region " InitButton "
      ''' <summary>
      ''' Shows only the buttons that apply to the order's status. When called from the poll thread
      ''' it re-invokes itself on the UI thread, and any exception from Invoke is ignored.
      ''' </summary>
      Private Sub InitButton(ByRef objHeaderRec As cKioskOrders.cKioskOrdersRec)
            Dim bInvoke As Boolean
            Try
                  ' If InvokeRequired throws, the code assumes it is already on the UI thread and
                  ' updates the controls directly.
                  bInvoke = Me.InvokeRequired
            Catch ex As Exception
                  bInvoke = False
            End Try
            If bInvoke = True Then
                  Dim objDelegate As New DelegateInitButton(AddressOf InitButton)
                  Try
                        Me.Invoke(objDelegate, New Object() {objHeaderRec})
                  Catch ex As Exception

                  End Try
            Else

                  ' Everything is hidden first, and each status then turns on what it needs. A
                  ' Nothing record leaves all the action buttons and the print button hidden.
                  btnSendToKitchen.Visible = False
                  btnCancelOrder.Visible = False
                  btnCollected.Visible = False
                  Me.WantPrintButton = False
                  If objHeaderRec IsNot Nothing Then
                        Select Case objHeaderRec.m_eStatusCode
                              ' A paid order gets a "Ready" button and printing. "Send To Kitchen"
                              ' appears only while the kitchen send status is still eNotSent,
                              ' which PayForTrans sets when payment came before the preparation
                              ' time.
                              Case cKioskOrders.cKioskOrdersRec.eStatusCode.ePaid
                                    btnCollected.Text = "Ready"
                                    btnCollected.Visible = True
                                    WantPrintButton = True
                                    If objHeaderRec.m_eKPStatus = cKioskOrders.cKioskOrdersRec.eKPSendStatus.eNotSent Then
                                          btnSendToKitchen.Text = "Send To Kitchen"
                                          btnSendToKitchen.Visible = True
                                    End If
                              ' The label is the status text for the code one above Ready. This
                              ' follows the order of the status enum, and btnCollected_Click moves
                              ' a Ready order to eCollected when pressed.
                              Case cKioskOrders.cKioskOrdersRec.eStatusCode.eReady
                                    Dim iStatus As Integer = objHeaderRec.m_eStatusCode
                                    iStatus += 1
                                    btnCollected.Text = objHeaderRec.StatusString(iStatus)
                                    btnCollected.Visible = True
                                    WantPrintButton = True
                              Case cKioskOrders.cKioskOrdersRec.eStatusCode.eCollected
                                    btnCollected.Text = ""
                                    btnCollected.Visible = False
                                    WantPrintButton = True
                              ' A cancelled order gets no action buttons and no printing.
                              Case cKioskOrders.cKioskOrdersRec.eStatusCode.eCancelled
                                    btnCollected.Text = ""
                                    btnCollected.Visible = False
                                    WantPrintButton = False
                              ' Covers Started and any other status. The saved transaction file is
                              ' read to offer "Pay" with the amount still owed, shown only when
                              ' that amount is above zero. "Cancel Order" is always shown here,
                              ' but btnCancelOrder_Click acts only on Started orders.
                              Case Else
                                    Dim szFileName As String = gblOptions.szAppPath & "KioskOrders\" & objHeaderRec.m_szTrackGUID & ".bin"
                                    Dim objTrans As cTransaction = cTransaction.Deserialize(szFileName, False, Nothing)
                                    If objTrans IsNot Nothing Then
                                          Dim dTotalPayToDisplay As Decimal = objTrans.TotalToPay()
                                          If dTotalPayToDisplay > 0 Then
                                                btnCollected.Text = "Pay " & cUtilities.FormatNumber(dTotalPayToDisplay, 2)
                                                btnCollected.Visible = True
                                          End If
                                    End If
                                    Me.WantPrintButton = False
                                    btnCancelOrder.Text = "Cancel Order"
                                    btnCancelOrder.Visible = True
                        End Select
                  End If
            End If

      End Sub
#End Region

#Region " RoundedListview1_OnItemDoubleClicked "
      ''' <summary>
      ''' One button whose action depends on status. Paid becomes Ready, Ready becomes Collected,
      ''' Collected does nothing, and any other status goes to PayForTrans. The buttons are rebuilt
      ''' for the new status afterwards.
      ''' </summary>
      Private Sub btnCollected_Click(sender As Object, e As EventArgs) Handles btnCollected.Click
            Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
            If objSelectedItem IsNot Nothing Then
                  Dim objHeaderRec As cKioskOrders.cKioskOrdersRec = objSelectedItem.ItemData
                  If objHeaderRec IsNot Nothing Then
                        Select Case objHeaderRec.m_eStatusCode
                              Case cKioskOrders.cKioskOrdersRec.eStatusCode.ePaid
                                    ' Both counters are raised before the record changes. The poll
                                    ' thread then neither starts a fetch nor keeps one that
                                    ' overlapped. m_iUpdatingStatus is lowered again at the end of
                                    ' the branch.
                                    m_iUpdatingStatus += 1
                                    Interlocked.Increment(m_iStatusGeneration)
                                    ' The collected time is stamped on the move to Ready as well
                                    ' as on the move to Collected.
                                    objHeaderRec.m_dtCollectedTime = Date.Now
                                    objHeaderRec.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.eReady
                                    ' The row is updated locally first so the change shows before
                                    ' the network update finishes.
                                    UpdateItem(objSelectedItem, objHeaderRec)
                                    RoundedListview1.SafeInvalidate()
                                    Dim objTrack As New cTracking
                                    ' Pushes the new status for this order through cTracking.
                                    objTrack.UpdateKioskOrder(objHeaderRec, gblOptions.cThisECR)
                                    objTrack.Disconnect()

                                    ' The kitchen video update needs the saved transaction, and it
                                    ' is skipped when the file cannot be read. The string array
                                    ' holds a code (2 in this branch, 3 in the Ready branch)
                                    ' followed by the current day, month, year, hour, minute and
                                    ' second.
                                    Dim szfileName As String = gblOptions.szAppPath & "KioskOrders\" & objHeaderRec.m_szTrackGUID & ".bin"
                                    Dim objTrans As cTransaction = cTransaction.Deserialize(szfileName, False, Nothing)
                                    If objTrans IsNot Nothing Then
                                          cPrinting.UpdateKVStatus(gblOptions.szAppPath, _
                                          objTrans, cKVDocument.enumQSRStatus.eSetOrderStatus, _
                                             gblOptions.cThisECR, m_objCurrentClerk, _
                                                New String() {2, Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, Date.Now.Second}, False)
                                    End If
                                    btnCollected.Visible = False
                                    m_iUpdatingStatus -= 1
                              ' The same sequence as the Paid branch, moving the order from Ready
                              ' to Collected and sending code 3 to the kitchen video update.
                              Case cKioskOrders.cKioskOrdersRec.eStatusCode.eReady
                                    m_iUpdatingStatus += 1
                                    Interlocked.Increment(m_iStatusGeneration)
                                    objHeaderRec.m_dtCollectedTime = Date.Now
                                    objHeaderRec.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.eCollected
                                    UpdateItem(objSelectedItem, objHeaderRec)
                                    RoundedListview1.SafeInvalidate()
                                    Dim objTrack As New cTracking
                                    objTrack.UpdateKioskOrder(objHeaderRec, gblOptions.cThisECR)
                                    objTrack.Disconnect()

                                    Dim szfileName As String = gblOptions.szAppPath & "KioskOrders\" & objHeaderRec.m_szTrackGUID & ".bin"
                                    Dim objTrans As cTransaction = cTransaction.Deserialize(szfileName, False, Nothing)
                                    If objTrans IsNot Nothing Then
                                          cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eSetOrderStatus,
                                             gblOptions.cThisECR, m_objCurrentClerk,
                                          New String() {3, Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, Date.Now.Second}, False)
                                    End If
                                    btnCollected.Visible = False
                                    m_iUpdatingStatus -= 1
                              Case cKioskOrders.cKioskOrdersRec.eStatusCode.eCollected
                              Case Else
                                    PayForTrans(objHeaderRec, objSelectedItem)
                        End Select
                        ' The record now holds its new status, so this shows the next step. For
                        ' example, after Paid becomes Ready, the button's label changes to the
                        ' status text one above Ready.
                        InitButton(objHeaderRec)
                  Else
                        ShowMessage("Error", "No Order Selected")
                  End If
            Else
                  ShowMessage("Error", "No Order Selected")
            End If
      End Sub

      ''' <summary>
      ''' Fetches the full order for the selected row, pushes the header back unchanged, and builds
      ''' a receipt document shown in a modal preview. The preview's print button is hidden when the
      ''' till has no receipt printer, meaning ReceiptPrinter is below 1.
      ''' </summary>
      Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
            Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
            If objSelectedItem IsNot Nothing Then
                  Dim objHeaderRec As cKioskOrders.cKioskOrdersRec = objSelectedItem.ItemData
                  If objHeaderRec IsNot Nothing Then
                        Dim objTrac As New cTracking
                        Dim objResult As cTracking.cGetKioskOrderResult
                        ' GetKioskOrder returns the transaction used for the preview. Its error
                        ' flag decides between the preview and an error message.
                        objResult = objTrac.GetKioskOrder(gblOptions.szAppPath, objHeaderRec, gblOptions.cThisECR)
                        objTrac.UpdateKioskOrder(objHeaderRec, gblOptions.cThisECR)
                        objTrac.Disconnect()
                        If objResult.m_bError = False Then


                              Dim objPrintResult As cPrinting.cPrintResult = cPrinting.PrintReceipt(objResult.m_objTransaction,
                                                                                                       False, False, False, _
                                                                                                        m_objCurrentClerk, 0, 0, 0L, _
                                                                                                        cPrinting.eNumTaxFormat.eNormal, 0, True, True, True, gblOptions.cThisECR, _
                                                                                                        cPrinting.eNumSendType.ePrinter, _
                                                                                                         String.Empty, Date.Now, True, Nothing, Nothing, Nothing, False)
                              If objPrintResult.PrintDocument IsNot Nothing Then
                                    ' The document is pointed at this till's receipt printer so
                                    ' the preview's print button uses it.
                                    objPrintResult.PrintDocument.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                                    Dim objView As New frmViewReceipt(objPrintResult.PrintDocument, False, True)
                                    objView.TopMost = True
                                    If gblOptions.cThisECR.ReceiptPrinter < 1 Then
                                          objView.WantPrintButton = False
                                    End If
                                    objView.WantExitButton = True
                                    objView.btnOK.Text = "OK"
                                    objView.BringToFront()
                                    ' Modal: the preview is disposed only after the clerk closes
                                    ' it.
                                    objView.ShowDialog(Me)
                                    objView.Dispose()
                                    objView = Nothing

                              End If
                        Else
                              Me.ShowError("Error", objResult.m_szError)
                        End If
                  End If
            End If

      End Sub
#End Region

#Region " btnPay_OnButtonClick "
      ''' <summary>
      ''' Pays for the selected order unless it is already Paid.
      ''' </summary>
      Private Sub btnPay_OnButtonClick(ByVal sender As Object, _
              ByVal e As System.EventArgs)

            Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
            If objSelectedItem IsNot Nothing Then
                  Dim objHeaderRec As cKioskOrders.cKioskOrdersRec = objSelectedItem.ItemData
                  If objHeaderRec IsNot Nothing Then
                        If objHeaderRec.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.ePaid Then
                              Exit Sub
                        End If
                        PayForTrans(objHeaderRec, objSelectedItem)
                  End If
            End If
      End Sub
#End Region

#Region " PayForTrans "
      ''' <summary>
      ''' Takes payment for a kiosk order. It reads the saved transaction, confirms the amount, asks
      ''' for a payment media, and re-reads the order row to work out whether it is too early to
      ''' prepare. It then subtotals if needed, processes the media through the engine, saves the
      ''' transaction, and on completion marks the row Paid with its kitchen status. Declining or
      ''' timing out of a dialog leaves everything unchanged.
      ''' </summary>
      Private Sub PayForTrans(ByRef objHeaderRec As cKioskOrders.cKioskOrdersRec, ByVal objSelItem As CustomControl.RoundedListview.RoundedListViewItem)
            If objHeaderRec IsNot Nothing Then
                  ' Each order's transaction is kept as KioskOrders\<TrackGUID>.bin under the app
                  ' path. The same file is saved back after payment.
                  Dim szFileName As String = gblOptions.szAppPath & "KioskOrders\" & objHeaderRec.m_szTrackGUID & ".bin"
                  Dim objTrans As cTransaction = cTransaction.Deserialize(szFileName, False, Nothing)
                  If objTrans IsNot Nothing Then
                        Dim dTotalPayToDisplay As Decimal = objTrans.TotalToPay()
                        ' An order with nothing left to pay gets no dialogs at all.
                        If dTotalPayToDisplay > 0 Then

                              Dim objMsgBox As New frmMsgBox("Pay For Order", "Pay " & cUtilities.FormatNumber(dTotalPayToDisplay, 2))
                              objMsgBox.initOKCancel()
                              ' Both dialogs close on their own after the configured timeout. A
                              ' timeout is not eButton1 or OK, so no payment is taken.
                              objMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                              objMsgBox.ShowDialog(Me)
                              If objMsgBox.ButtonSelected = eButtonSelected.eButton1 Then
                                    Dim objMediaRec As cMediaRec
                                    Dim objMedia As New cMedia
                                    Dim objMedias As New frmEnquiry(frmEnquiry.eEnquiryType.eMedias, gblOptions.cThisECR, 0, 0, False, False, Nothing)

                                    objMedias.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                    objMedias.ShowDialog()
                                    If objMedias.DialogResult = DialogResult.OK Then
                                          Dim lMediaOffset As Long = objMedias.SelectedOffset
                                          ' Only a positive media offset is looked up in the media
                                          ' cache.
                                          If lMediaOffset > 0 Then
                                                objMediaRec = objMedia.FindCache(lMediaOffset)
                                                If objMediaRec IsNot Nothing Then
                                                      Dim objUpdate As New cKioskOrders()
                                                      ' Selects the order row by reference and kiosk ID,
                                                      ' with any single quote doubled in both values.
                                                      Dim strSQL As String = "Select * From " & objUpdate.TableName & " Where KioskOrderRef='" & Replace(objHeaderRec.KioskOrderRef, "'", "''") & "' AND KioskID='" & Replace(CStr(objHeaderRec.KioskID), "'", "''") & "'"
                                                      If objUpdate.Open(strSQL, False) = True Then
                                                            If objUpdate.EOF = False Then
                                                                  objUpdate.Edit()
                                                                  ' The preparation time is the collection time minus
                                                                  ' the cooking minutes. For example, collection at
                                                                  ' 12:30 with 20 cooking minutes gives 12:10. Paying
                                                                  ' at 11:55 then counts as too early. A collection
                                                                  ' time in a year of 1900 or earlier is treated as no
                                                                  ' scheduled time, so it is never too early.
                                                                  Dim dt As Date = objUpdate.DateValue("CollectionTime")
                                                                  Dim iCookingtime As Double = objUpdate.DoubleValue("CookingTimeMins") * -1
                                                                  Dim dtPrepTime As Date = dt.AddMinutes(iCookingtime)
                                                                  Dim objEV As New PosLinkKeyEventArgs
                                                                  Dim bTooEarly As Boolean = False
                                                                  If dt.Year > 1900 Then
                                                                        If dtPrepTime > Date.Now Then
                                                                              bTooEarly = True
                                                                        End If
                                                                  Else
                                                                        bTooEarly = False
                                                                  End If
                                                                  ' The engine's subtotal step runs only if it has not
                                                                  ' yet run on this transaction, before media is
                                                                  ' applied.
                                                                  If objTrans.DoneSubTotal = False Then
                                                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eKioskOrder, "PrepareSubTotal In PayForTrans")
                                                                        m_objEngine.PrepareSubTotal(Nothing, gblOptions.szAppPath, False, objTrans, gblOptions.objCurrentClerk, Nothing, Nothing, Nothing, Nothing, gblOptions.cThisECR, objEV, True, False, False, False, cLog.eLogType.eSubTotal)
                                                                  End If
                                                                  ' The media is applied for the full amount owed.
                                                                  ' bTooEarly is passed to the engine along with the
                                                                  ' kiosk-order source.
                                                                  Dim objResult As cProcessMediaResult = m_objEngine.ProcessMediaFunction(Nothing,
                                                                                 gblOptions.szAppPath,
                                                                                 gblOptions.cThisECR,
                                                                                 objMediaRec,
                                                                                 dTotalPayToDisplay,
                                                                                 False,
                                                                                 String.Empty,
                                                                                 cKeyboardWedge.ReaderTypes.NoReader,
                                                                                 -1, False, objTrans, gblOptions.objClerkSecurity,
                                                                                 True,
                                                                              gblOptions.objCurrentClerk,
                                                                              objEV, Nothing, False,
                                                                              1, Nothing, Nothing, True, gblOptions.cThisECR.EcrLocation, Nothing,
                                                                              False, Nothing, Nothing, Nothing, False, bTooEarly, cTransItem.eAddSource.eKioskOrders,
                                                                              Nothing, String.Empty)
                                                                  ' On an engine error the message is shown only when
                                                                  ' it has text. The edited row is closed without
                                                                  ' Update, and the transaction file is not rewritten.
                                                                  If objResult.iRetCode = EngineEnums.eNumRetCode.ResultError Then
                                                                        If objResult.szText.Length > 0 Then
                                                                              ShowError(cUsrTxt.Txt("Error"), objResult.szText)
                                                                        End If
                                                                  Else
                                                                        If objTrans IsNot Nothing Then
                                                                              ' Any non-error result is saved back to the same
                                                                              ' .bin file, including a partial payment that did
                                                                              ' not complete the transaction.
                                                                              objTrans.Serialize(szFileName, String.Empty)
                                                                        End If
                                                                        ' Only a completed payment changes the status. If it
                                                                        ' was too early, the kitchen status is left as
                                                                        ' eNotSent so InitButton later offers "Send To
                                                                        ' Kitchen". Otherwise it is eSent or eNoItems
                                                                        ' according to whether the kitchen result sent
                                                                        ' anything, and a missing kitchen result counts as
                                                                        ' eSent.
                                                                        If objResult.bComplete = True Then
                                                                              If bTooEarly Then
                                                                                    objUpdate.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.eNotSent)
                                                                              Else
                                                                                    If objResult.m_objKPResult IsNot Nothing Then
                                                                                          If objResult.m_objKPResult.AnyThingSent = True Then
                                                                                                objUpdate.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.eSent)
                                                                                          Else
                                                                                                objUpdate.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.eNoItems)
                                                                                          End If
                                                                                    Else
                                                                                          objUpdate.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.eSent)
                                                                                    End If
                                                                              End If
                                                                              objUpdate.SetFields("StatusCode", cKioskOrders.cKioskOrdersRec.eStatusCode.ePaid)
                                                                              ' Stores the computed preparation time. When no
                                                                              ' collection time was set, this is the zero-based
                                                                              ' date shifted back by the cooking minutes.
                                                                              objUpdate.SetFields("KPPrintTime", dtPrepTime)
                                                                              objHeaderRec.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.ePaid
                                                                        End If

                                                                        ' Raising the generation makes a poll fetch that
                                                                        ' spans this point drop its result, so the row does
                                                                        ' not revert to its old status. m_iUpdatingStatus is
                                                                        ' not raised here.
                                                                        Interlocked.Increment(m_iStatusGeneration)
                                                                        objUpdate.Update()
                                                                        UpdateItem(objSelItem, objHeaderRec)
                                                                        Me.RoundedListview1.SafeInvalidate()
                                                                        InitButton(objHeaderRec)
                                                                  End If
                                                            Else
                                                                  ShowError("Error", "Failed To Find Order")
                                                            End If

                                                      Else
                                                            ShowError("Error", "Failed To Find Order")
                                                      End If
                                                      ' Closes the order row whichever branch ran after it
                                                      ' was opened.
                                                      objUpdate.Close()
                                                End If
                                          End If
                                    End If
                                    objMedias.Dispose()
                                    objMedias = Nothing
                              End If


                              objMsgBox.Dispose()
                              objMsgBox = Nothing
                        End If

                  End If
            End If

      End Sub


#End Region

#Region " SetKVSendTime "
      ''' <summary>
      ''' Records now as the kitchen send time on the record, saves it through
      ''' cKioskOrders.SetKVSendTime, updates the row, pushes the record through cTracking, and
      ''' rebuilds the buttons.
      ''' </summary>
      Private Sub SetKVSendTime(ByRef objHeaderRec As cKioskOrders.cKioskOrdersRec, ByVal objSelItem As CustomControl.RoundedListview.RoundedListViewItem)
            If objHeaderRec IsNot Nothing Then

                  objHeaderRec.m_dtKPPrintTime = Date.Now
                  Dim objUpdate As New cKioskOrders()
                  objUpdate.SetKVSendTime(gblOptions.szAppPath, objHeaderRec)

                  UpdateItem(objSelItem, objHeaderRec)
                  Me.RoundedListview1.SafeInvalidate()
                  Dim objTrack = New cTracking
                  objTrack.UpdateKioskOrder(objHeaderRec, gblOptions.cThisECR)
                  objTrack.Disconnect()
                  InitButton(objHeaderRec)
            End If
      End Sub


#End Region

#Region " CancelTrans "
      ''' <summary>
      ''' Cancels a kiosk order. If its transaction file loads, the order is cancelled in the
      ''' database, its transaction is voided, the engine's void hooks run for each audit item, and
      ''' the voided transaction overwrites the file. The status is then set to Cancelled, shown and
      ''' pushed out whether or not those steps succeeded.
      ''' </summary>
      Private Sub CancelTrans(ByRef objHeaderRec As cKioskOrders.cKioskOrdersRec, ByVal objSelItem As CustomControl.RoundedListview.RoundedListViewItem)
            If objHeaderRec IsNot Nothing Then
                  ' Both counters are raised for the whole cancellation so the poll thread cannot
                  ' bring back the old status in the meantime.
                  m_iUpdatingStatus += 1
                  Interlocked.Increment(m_iStatusGeneration)
                  Dim szFileName As String = gblOptions.szAppPath & "KioskOrders\" & objHeaderRec.m_szTrackGUID & ".bin"
                  Dim objTrans As cTransaction = cTransaction.Deserialize(szFileName, False, Nothing)
                  If objTrans IsNot Nothing Then
                        Dim objEv As New PosLinkKeyEventArgs
                        Dim objTO As New cKioskOrders()
                        ' Cancels the order by reference and kiosk ID. The voiding below uses the
                        ' transaction returned here, not the one just read from the file.
                        Dim objCancelResult As cKioskOrders.cSetOrderStatusResult = objTO.CancelOrder(gblOptions.szAppPath, objHeaderRec.KioskOrderRef, objHeaderRec.KioskID)
                        If objCancelResult.m_objTransaction IsNot Nothing AndAlso
                           objCancelResult.m_bError = False Then

                              ' VOIDTransaction returns the items it affected. Each is passed
                              ' through the engine's before and after error-correct hooks as a
                              ' void item.
                              Dim objAudit As ArrayList = objCancelResult.m_objTransaction.VOIDTransaction(gblOptions.szAppPath, _
                                                                                       cLog.eLogType.eKioskOrder, Nothing, String.Empty, _
                                                                                      gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, _
                                                                                      Nothing, Nothing, 0, 0)
                              If objAudit IsNot Nothing Then
                                    For Each objTransItem As cTransItem In objAudit
                                          If objTransItem IsNot Nothing Then
                                                m_objEngine.OnBeforeErrorCorrectItem(gblOptions.cThisECR, Nothing, _
                                                                              objTransItem, cTransItem.eCorrectionType.eVoidItem, _
                                                                              gblOptions.objCurrentClerk, objEv, _
                                                                              objCancelResult.m_objTransaction, Nothing, _
                                                                              True, Nothing, Nothing, Nothing, True)

                                                m_objEngine.OnAfterErrorCorrectItem(Nothing, objTransItem, _
                                                            cTransItem.eCorrectionType.eVoidItem, True, False, False, _
                                                                    objCancelResult.m_objTransaction, False, _
                                                                gblOptions.objCurrentClerk, objEv, Nothing, True, _
                                                                                    False, False, Nothing, gblOptions.cThisECR, Nothing, Nothing, Nothing,
                                                                                    Nothing, True, 0, False, False)
                                          End If
                                    Next

                              End If
                              ' Overwrites the order's .bin file with the voided transaction, so
                              ' later reads of that file see it voided.
                              objCancelResult.m_objTransaction.Serialize(szFileName, Nothing)
                        End If
                  End If
                  ' Runs even when the file or the database cancellation failed, so the list and
                  ' the tracking record show Cancelled in every case.
                  objHeaderRec.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.eCancelled
                  UpdateItem(objSelItem, objHeaderRec)
                  Me.RoundedListview1.SafeInvalidate()
                  Dim objTrack = New cTracking
                  objTrack.UpdateKioskOrder(objHeaderRec, gblOptions.cThisECR)
                  objTrack.Disconnect()
                  m_iUpdatingStatus -= 1
                  InitButton(objHeaderRec)
            End If
      End Sub
#End Region

#Region " frmKioskOrders_OnPrintButtonPressed "
      ''' <summary>
      ''' Reprints the customer receipt from the saved transaction, using the configured web-order
      ''' copy count and receipt tax format. A failed print shows the printer's message, and a file
      ''' that cannot be read does nothing.
      ''' </summary>
      Private Sub frmKioskOrders_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
            Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
            If objSelectedItem IsNot Nothing Then
                  Dim objHeaderRec As cKioskOrders.cKioskOrdersRec = objSelectedItem.ItemData
                  If objHeaderRec IsNot Nothing Then
                        Dim szFileName As String = gblOptions.szAppPath & "KioskOrders\" & objHeaderRec.m_szTrackGUID & ".bin"
                        Dim objTrans As cTransaction = cTransaction.Deserialize(szFileName, False, Nothing)
                        If objTrans IsNot Nothing Then
                              Dim objResult As cPrinting.cPrintResult = cPrinting.PrintReceipt(objTrans, True,
                                    True, False, Nothing, 0, cGlobalOptions.GetOption.WebOrderReceiptCopies, 0, cGlobalOptions.GetOption.m_eReceiptTaxFormat,
                                    gblOptions.cThisECR.ReceiptPrinter, False, True, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, String.Empty, Date.Now, True, Nothing, Nothing, Nothing, False)
                              If Not objResult.Printed Then
                                    ShowError("Printer Eror", objResult.ErrorMessage)
                              End If
                        End If
                  End If
            End If
      End Sub
#End Region

#Region " btnCancelOrder_Click "
      Private Sub btnCancelOrder_Click(sender As Object, e As EventArgs) Handles btnCancelOrder.Click
            Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
            If objSelectedItem IsNot Nothing Then
                  Dim objHeaderRec As cKioskOrders.cKioskOrdersRec = objSelectedItem.ItemData
                  If objHeaderRec IsNot Nothing Then
                        ' Only Started orders can be cancelled. InitButton also shows the Cancel
                        ' button for other non-final statuses, but this check makes the press do
                        ' nothing for them.
                        If objHeaderRec.m_eStatusCode <> cKioskOrders.cKioskOrdersRec.eStatusCode.eStarted Then
                              Exit Sub
                        End If
                        CancelTrans(objHeaderRec, objSelectedItem)
                  End If
            End If
      End Sub

      Private Sub btnSendToKitchen_Click(sender As Object, e As EventArgs) Handles btnSendToKitchen.Click
            Dim objSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
            If objSelectedItem IsNot Nothing Then
                  Dim objHeaderRec As cKioskOrders.cKioskOrdersRec = objSelectedItem.ItemData
                  If objHeaderRec IsNot Nothing Then
                        ' Only a Paid order can be sent to the kitchen from here. This matches
                        ' InitButton, which shows the button only for Paid orders not yet sent.
                        If objHeaderRec.m_eStatusCode <> cKioskOrders.cKioskOrdersRec.eStatusCode.ePaid Then
                              Exit Sub
                        End If
                        SetKVSendTime(objHeaderRec, objSelectedItem)
                  End If
            End If
      End Sub
#End Region

#Region " comFilter_SelectedIndexChanged "
      Private Sub comFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comFilter.SelectedIndexChanged
            ' Wakes the poll thread so the list is rebuilt under the new filter straight away.
            ' Rows that no longer match are removed on that pass.
            BreakWait = True
      End Sub
#End Region

End Class
