' A form that lists in-store orders gathered from every till through the tracking service, and
' lets the clerk pay for, cancel, send to the kitchen, advance, print or view an order. A
' background thread started by the constructor runs StartLoad. It polls once per clock minute, or
' at once after a filter change, merges the matching orders into the list and drops rows that are
' no longer returned. Selection changes and every action go through InitButton, which picks the
' visible buttons from the order status and moves itself onto the UI thread when needed.
' m_iUpdatingStatus pauses the poll while a status change is in progress, and m_bRunning ends it
' when the form closes.
Option Strict On
Option Explicit On
Imports CustomControl
Imports EposDatabase

Public Class frmInStoreOrders
    Inherits frmPopupBase

#Region "Variables"
    ''' <summary>
    ''' Clerk given to the constructor; btnCollected_Click passes it to the kitchen-video status
    ''' update and the double-click handler passes it to the receipt print, while PayForTrans and
    ''' CancelTrans use gblOptions.objCurrentClerk instead.
    ''' </summary>
    Private m_objCurrentClerk As cClerkRec

    Private m_szCurrencySymbol As String = String.Empty

    ''' <summary>
    ''' Engine used by PayForTrans for subtotal and tender processing and by CancelTrans for the
    ''' error-correct hooks, so those paths need it to be set.
    ''' </summary>
    Private m_objEngine As cEposEngine = Nothing
    ''' <summary>
    ''' The single poll thread running StartLoad; it is created and started only once, in the
    ''' constructor.
    ''' </summary>
    Private m_objLoadThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Result of the latest GetInStoreOrders call; StartLoad overwrites it on each pass and is the
    ''' only reader.
    ''' </summary>
    Private m_objGetInStoreOrdersResult As cTracking.cGetInStoreOrdersResult = Nothing

    ''' <summary>
    ''' Keeps the StartLoad loop going; DoCloseForm clears it, but the loop only sees that after its
    ''' current wait ends at the next minute change or on BreakWait.
    ''' </summary>
    Private m_bRunning As Boolean

    ''' <summary>
    ''' Raised by btnCollected_Click around a status change; while it is above zero StartLoad skips
    ''' its refresh pass, so a poll does not replace the row being edited.
    ''' </summary>
    Private m_iUpdatingStatus As Integer = 0

#End Region

    Private Delegate Sub DelegateShowList()


#Region "Buttons"
    ''' <summary>
    ''' Same signature as InitButton, so a call from the poll thread can be re-posted to the UI
    ''' thread.
    ''' </summary>
    Private Delegate Sub DelegateInitButton(ByRef objHeaderRec As cInstoreOrders.cInStoreOrdersRec)
    ''' <summary>
    ''' Hides every action button, then shows only those that suit the order's status; a Nothing
    ''' record leaves them all hidden. Both the UI handlers and the poll thread call it.
    ''' </summary>
    Private Sub InitButton(ByRef objHeaderRec As cInstoreOrders.cInStoreOrdersRec)
        Dim bInvoke As Boolean = False

        Try
            ' If reading InvokeRequired throws, the method goes on as if it were already on the UI
            ' thread.
            bInvoke = InvokeRequired
        Catch ex As Exception
            bInvoke = False
        End Try

        If bInvoke Then
            Dim objMyDelegate As New DelegateInitButton(AddressOf InitButton)
            Try
                ' Invoke blocks the poll thread until the UI thread has run InitButton with the
                ' same record; any exception is swallowed, so the buttons just stay as they were.
                Me.Invoke(objMyDelegate, New Object() {objHeaderRec})
            Catch ex As Exception

            End Try
        Else
            ' Everything is reset first, so each status case below only has to switch on what it
            ' wants.
            btnSendToKitchen.Visible = False
            btnCancelOrder.Visible = False
            btnCollected.Visible = False
            WantPrintButton = False

            If objHeaderRec Is Nothing = False Then
                ' OrderReady shows "Ready" and print, plus Send To Kitchen only when the kitchen
                ' send time is set. OrderDispensed shows the next status name, Collected allows
                ' print only and Cancelled shows nothing. Any other status, such as Started, gets
                ' Cancel Order and a Pay button when a balance is due.
                Select Case objHeaderRec.m_eStatusCode
                    Case cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderReady
                        btnCollected.Text = "Ready"
                        btnCollected.Visible = True

                        WantPrintButton = True
                        If objHeaderRec.m_eKPStatus = cInstoreOrders.cInStoreOrdersRec.eKPSendStatus.SendTimeSet Then
                            btnSendToKitchen.Text = "Send To Kitchen"
                            btnSendToKitchen.Visible = True
                        End If

                    Case cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderDispensed
                        ' The label is the StatusString of the enum value one above
                        ' OrderDispensed, so it depends on the numeric order of the eStatusCode
                        ' values.
                        Dim i As Integer = CInt(objHeaderRec.m_eStatusCode)
                        i += 1
                        btnCollected.Text = objHeaderRec.StatusString(CType(i, cInstoreOrders.cInStoreOrdersRec.eStatusCode))
                        btnCollected.Visible = True
                        WantPrintButton = True

                    Case cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderCollected
                        btnCollected.Text = ""
                        btnCollected.Visible = False
                        WantPrintButton = True
                    Case cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderCancelled
                        btnCollected.Text = ""
                        btnCollected.Visible = False
                        WantPrintButton = False
                    Case Else
                        'See If There is a Balance

                        Dim szFilename As String = cInstoreOrders.GetFileName(gblOptions.szAppPath, objHeaderRec.m_szTrackGUID)

                        Dim objTrans As cTransaction = cTransaction.Deserialize(szFilename, False, Nothing)
                        If objTrans Is Nothing = False Then
                            Dim decBalance As Decimal = objTrans.TotalToPay
                            If decBalance > 0 Then
                                ' A TotalToPay of 12.5, for example, gives the label "Pay 12.50",
                                ' formatted to two decimal places.
                                btnCollected.Text = "Pay " & cUtilities.FormatNumber(CDbl(decBalance), 2)
                                btnCollected.Visible = True
                            End If
                        End If
                        WantPrintButton = False
                        btnCancelOrder.Text = "Cancel Order"
                        btnCancelOrder.Visible = True
                End Select
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Asks for confirmation of the balance, lets the clerk choose a media, then tenders the whole
    ''' balance through the engine and, on completion, marks the order Ready with a kitchen status.
    ''' Backing out of either dialog leaves everything unchanged.
    ''' </summary>
    Private Sub PayForTrans(ByRef objHeaderRec As cInstoreOrders.cInStoreOrdersRec, objSelItem As RoundedListview.RoundedListViewItem)
        If objHeaderRec Is Nothing = False Then
            Dim szFilename As String = cInstoreOrders.GetFileName(gblOptions.szAppPath, objHeaderRec.m_szTrackGUID)

            Dim objTrans As cTransaction = cTransaction.Deserialize(szFilename, False, Nothing)
            If objTrans Is Nothing = False Then
                Dim decBalance As Decimal = objTrans.TotalToPay
                If decBalance > 0 Then
                    Dim objForm As New frmMsgBox("Pay For Order", "Pay " & cUtilities.FormatNumber(CDbl(decBalance), 2))
                    objForm.initOKCancel()
                    ' Both dialogs close by themselves after the global dialog timeout, which
                    ' counts as not confirming.
                    objForm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objForm.ShowDialog(Me)
                    If objForm.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                        Dim objMedia As New cMedia
                        Dim objMediaRec As cMediaRec = Nothing
                        Dim objEnq As New frmEnquiry(frmEnquiry.eEnquiryType.eMedias, gblOptions.cThisECR, 0, 0, False, False, Nothing)
                        objEnq.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        objEnq.ShowDialog()
                        If objEnq.DialogResult = Windows.Forms.DialogResult.OK Then
                            ' A SelectedOffset above zero means a media was picked; it is the key
                            ' used to look up the cached media record.
                            Dim lOffset As Long = objEnq.SelectedOffset
                            If lOffset > 0 Then
                                objMediaRec = objMedia.FindCache(lOffset)
                                If objMediaRec Is Nothing = False Then

                                    Dim objInstoreOrders As New cInstoreOrders
                                    ' The order row is fetched by OrderId, with single quotes
                                    ' doubled for the SQL literal, so O'Neil is sent as O''Neil.
                                    If objInstoreOrders.Open("Select * From " & objInstoreOrders.TableName & " Where OrderId='" & Replace(objHeaderRec.OrderId, "'", "''") & "'", False) Then
                                        If objInstoreOrders.EOF = False Then
                                            ' Edit puts the row in edit mode, so the later
                                            ' SetFields calls and Update write back to this row.
                                            objInstoreOrders.Edit()

                                            Dim dtCollection As Date = objInstoreOrders.DateValue("CollectionTime")
                                            ' The cooking time is negated so that AddMinutes
                                            ' subtracts it: a collection at 12:30 with 15 cooking
                                            ' minutes gives a print time of 12:15.
                                            Dim dblCookingTime As Double = objInstoreOrders.DoubleValue("CookingTimeMins") * -1


                                            Dim dtPrintTime As Date = dtCollection.AddMinutes(dblCookingTime)

                                            Dim objArgs As New PosLinkKeyEventArgs
                                            Dim bScheduled As Boolean = False

                                            ' A collection year of 1900 or earlier counts as no
                                            ' collection time. The order is scheduled only when a
                                            ' real collection time gives a print time still in the
                                            ' future.
                                            If dtCollection.Year > 1900 Then
                                                If dtPrintTime > Date.Now Then
                                                    bScheduled = True
                                                End If
                                            Else
                                                bScheduled = False
                                            End If
                                            ' A transaction that has not been subtotalled is
                                            ' prepared first, so the media function works on a
                                            ' subtotalled transaction.
                                            If objTrans.DoneSubTotal = False Then
                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Debug, "PrepareSubTotal In PayForTrans")
                                                m_objEngine.PrepareSubTotal(Nothing, gblOptions.szAppPath, False, objTrans, gblOptions.objCurrentClerk, Nothing, Nothing, Nothing, Nothing, gblOptions.cThisECR, objArgs, True, False, False, False, cLog.eLogType.ActualDebug)
                                            End If
                                            ' The whole outstanding balance is passed as the
                                            ' tender amount, with bScheduled and the WebOrder add
                                            ' source among the arguments.
                                            Dim objResult As cProcessMediaResult = m_objEngine.ProcessMediaFunction(Nothing, gblOptions.szAppPath, gblOptions.cThisECR, objMediaRec, CDbl(decBalance), False, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, -1, False, objTrans, gblOptions.objClerkSecurity, True, gblOptions.objCurrentClerk, objArgs, Nothing, False, 1, Nothing, Nothing, True, gblOptions.cThisECR.EcrLocation, Nothing, False, Nothing, Nothing, Nothing, False, bScheduled, cTransItem.eAddSource.WebOrder, Nothing, String.Empty)

                                            ' On an error only the message is shown; the file is
                                            ' not rewritten and Update is not called, but the row
                                            ' is still closed below.
                                            If objResult.iRetCode = EngineEnums.eNumRetCode.ResultError Then
                                                If objResult.szText.Length > 0 Then
                                                    ShowError(cUsrTxt.Txt("Error"), objResult.szText)
                                                End If
                                            Else
                                                If objTrans Is Nothing = False Then
                                                    ' The file is saved on any non-error result, so a
                                                    ' tender that does not complete the payment is kept.
                                                    objTrans.Serialize(szFilename, String.Empty)
                                                End If

                                                ' Only a complete payment moves the order on. A
                                                ' scheduled order gets SendTimeSet; otherwise the
                                                ' kitchen result decides Sent or NothingToSend, and
                                                ' no kitchen result counts as Sent.
                                                If objResult.bComplete Then
                                                    If bScheduled Then
                                                        objInstoreOrders.SetFields("KPStatus", cInstoreOrders.cInStoreOrdersRec.eKPSendStatus.SendTimeSet)
                                                    Else
                                                        If objResult.m_objKPResult Is Nothing = False Then
                                                            If objResult.m_objKPResult.AnyThingSent Then
                                                                objInstoreOrders.SetFields("KPStatus", cInstoreOrders.cInStoreOrdersRec.eKPSendStatus.Sent)
                                                            Else
                                                                objInstoreOrders.SetFields("KPStatus", cInstoreOrders.cInStoreOrdersRec.eKPSendStatus.NothingToSend)
                                                            End If
                                                        Else
                                                            objInstoreOrders.SetFields("KPStatus", cInstoreOrders.cInStoreOrdersRec.eKPSendStatus.Sent)
                                                        End If
                                                    End If
                                                    objInstoreOrders.SetFields("StatusCode", cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderReady)
                                                    ' The print time is written on every complete
                                                    ' payment, including when CollectionTime had no real
                                                    ' year.
                                                    objInstoreOrders.SetFields("KPPrintTime", dtPrintTime)

                                                    ' The in-memory record is changed as well, so
                                                    ' UpdateItem and InitButton show Ready without
                                                    ' waiting for the next poll.
                                                    objHeaderRec.m_eStatusCode = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderReady
                                                End If
                                                ' Update runs whether or not the payment completed;
                                                ' an incomplete payment writes the row without any
                                                ' field changes.
                                                objInstoreOrders.Update()

                                                UpdateItem(objSelItem, objHeaderRec)

                                                RoundedListview1.SafeInvalidate()
                                                InitButton(objHeaderRec)
                                            End If
                                        Else
                                            ShowError("Error", "Failed To Find Order")
                                        End If
                                    Else
                                        ShowError("Error", "Failed To Find Order")
                                    End If

                                    ' The table is closed whether or not Open and the order lookup
                                    ' succeeded.
                                    objInstoreOrders.Close()
                                End If
                            End If
                        End If

                        ' The media enquiry is disposed once the payment was confirmed, whatever
                        ' the enquiry itself returned.
                        objEnq.Dispose()
                        objEnq = Nothing
                    End If

                    objForm.Dispose()
                    objForm = Nothing
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the kitchen print time to now and saves it through cInstoreOrders. It then refreshes
    ''' the row, sends the record to the tracking service and rebuilds the buttons.
    ''' btnSendToKitchen_Click reaches it only for Ready orders.
    ''' </summary>
    Private Sub SetKVSendTime(ByRef objHeaderRec As cInstoreOrders.cInStoreOrdersRec, objSelItem As RoundedListview.RoundedListViewItem)
        If objHeaderRec Is Nothing = False Then
            ' The record itself is changed before it is saved, so the row and the tracking update
            ' both carry the new time.
            objHeaderRec.m_dtKPPrintTime = Date.Now
            Dim objDB As New cInstoreOrders
            objDB.SetKVSendTime(gblOptions.szAppPath, objHeaderRec)

            UpdateItem(objSelItem, objHeaderRec)

            RoundedListview1.SafeInvalidate()

            ' A fresh tracking connection is opened for this single update and disconnected
            ' straight away.
            Dim objTrack As New cTracking
            objTrack.UpdateInStoreOrder(objHeaderRec, gblOptions.cThisECR)
            objTrack.Disconnect()

            InitButton(objHeaderRec)
        End If
    End Sub
    ''' <summary>
    ''' Cancels the order in the database. When that returns a transaction without error, it voids
    ''' every line through the engine's error-correct hooks and saves the file. The order is then
    ''' marked Cancelled locally and on the tracking service.
    ''' </summary>
    Private Sub CancelTrans(ByRef objHeaderRec As cInstoreOrders.cInStoreOrdersRec, objSelItem As RoundedListview.RoundedListViewItem)
        If objHeaderRec Is Nothing = False Then
            Dim szFilename As String = cInstoreOrders.GetFileName(gblOptions.szAppPath, objHeaderRec.m_szTrackGUID)

            ' The deserialized copy only proves the file exists; the voids work on the transaction
            ' that CancelOrder returns.
            If cTransaction.Deserialize(szFilename, False, Nothing) Is Nothing = False Then
                ' One arguments object is shared by the before and after hooks of every voided
                ' line.
                Dim objWrongItemResult As New PosLinkKeyEventArgs

                Dim objDB As New cInstoreOrders
                Dim objResult As cInstoreOrders.cSetOrderStatusResult = objDB.CancelOrder(gblOptions.szAppPath, objHeaderRec.TrackGUID)

                If objResult.m_objTransaction Is Nothing = False AndAlso objResult.m_bError = False Then
                    'Only Error Correct The Balance

                    Dim arrVoids As System.Collections.ArrayList = objResult.m_objTransaction.VOIDTransaction(gblOptions.szAppPath, cLog.eLogType.Debug, Nothing, String.Empty, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, 0, 0)

                    If arrVoids Is Nothing = False Then
                        ' Each voided item goes through OnBeforeErrorCorrectItem and then
                        ' OnAfterErrorCorrectItem, in that order, as a VoidLine correction;
                        ' Nothing entries are skipped.
                        For Each objItem As cTransItem In arrVoids
                            If objItem Is Nothing = False Then
                                m_objEngine.OnBeforeErrorCorrectItem(gblOptions.cThisECR, Nothing, objItem, EposDatabase.cTransItem.eCorrectionType.VoidLine, gblOptions.objCurrentClerk, objWrongItemResult, objResult.m_objTransaction, Nothing, True, Nothing, Nothing, Nothing, True)

                                m_objEngine.OnAfterErrorCorrectItem(Nothing, objItem, EposDatabase.cTransItem.eCorrectionType.VoidLine, True, False, False, objResult.m_objTransaction, False, gblOptions.objCurrentClerk, objWrongItemResult, Nothing, True, False, False, Nothing, gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, True, 0, False, False)
                            End If
                        Next
                    End If

                    objResult.m_objTransaction.Serialize(szFilename, Nothing)
                End If
            End If

            ' This runs even when the file is missing or CancelOrder fails, so the list and the
            ' tracking service still show the order as cancelled.
            objHeaderRec.m_dtCollectedTime = Date.Now
            objHeaderRec.m_eStatusCode = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderCancelled

            ' UpdateItem is given the row's own record here, so it reports no change; the explicit
            ' invalidate below is what repaints the row.
            UpdateItem(objSelItem, objHeaderRec)


            RoundedListview1.SafeInvalidate()

            ' The tracking service gets the cancelled status and time through its own short-lived
            ' connection.
            Dim objTrack As New cTracking
            objTrack.UpdateInStoreOrder(objHeaderRec, gblOptions.cThisECR)
            objTrack.Disconnect()

            InitButton(objHeaderRec)

        End If

    End Sub


#Region "Constructors"
    ''' <summary>
    ''' Builds the filter list and the list columns before starting the poll thread, because
    ''' StartLoad reads both the filter combo and the list rows from its first pass.
    ''' </summary>
    Public Sub New(ByRef objCurrentClerk As cClerkRec, ByVal szCurrencySymbol As String, ByVal objEngine As cEposEngine)
        InitializeComponent()

        SetControlFonts()

        m_objCurrentClerk = objCurrentClerk
        m_szCurrencySymbol = szCurrencySymbol
        m_objEngine = objEngine

        Dim objSortItem As New CustomControl.ComboBoxExItem

        ' "All" carries -1, which StartLoad treats as no filter. The other entries carry a status
        ' code, and their captions differ from the status names: "Paid" is OrderReady and "Ready"
        ' is OrderDispensed.
        objSortItem.SetItem(1, "All")
        objSortItem.ItemData = -1
        comFilter.Items.Add(objSortItem)

        objSortItem = New CustomControl.ComboBoxExItem
        objSortItem.SetItem(1, "Started")
        objSortItem.ItemData = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderStarted
        comFilter.Items.Add(objSortItem)

        objSortItem = New CustomControl.ComboBoxExItem
        objSortItem.SetItem(1, "Paid")
        objSortItem.ItemData = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderReady
        comFilter.Items.Add(objSortItem)

        objSortItem = New CustomControl.ComboBoxExItem
        objSortItem.SetItem(1, "Cancelled")
        objSortItem.ItemData = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderCancelled
        comFilter.Items.Add(objSortItem)


        objSortItem = New CustomControl.ComboBoxExItem
        objSortItem.SetItem(1, "Ready")
        objSortItem.ItemData = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderDispensed
        comFilter.Items.Add(objSortItem)

        objSortItem = New CustomControl.ComboBoxExItem
        objSortItem.SetItem(1, "Collected")
        objSortItem.ItemData = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderCollected
        comFilter.Items.Add(objSortItem)


        ' Index 2 is "Paid", so the list opens showing only OrderReady orders.
        comFilter.SelectedIndex = 2

        btnCollected.Visible = False

        If gblOptions.cThisECR Is Nothing = False Then
            ' The list beep follows the terminal's DisableBeep flag; with no terminal record the
            ' control keeps its own default.
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableBeep)
        End If
        RoundedListview1.ItemPadding = 12
        RoundedListview1.Visible = True

        Me.Title = "Orders"

        RoundedListview1.ClearCols()
        ' Column numbers 1 to 8 match the SetItem indexes that UpdateItem fills for each row.
        RoundedListview1.AddCol(1, 1, "XXXXXXXXXXXXXXXXX", StringAlignment.Near, "Order Id")
        RoundedListview1.AddCol(2, 1, "12:33:33xx", StringAlignment.Near, "OrderTime")
        RoundedListview1.AddCol(3, 1, "12:33:33xx", StringAlignment.Near, "OrderDate")
        RoundedListview1.AddCol(4, 1, "Elapsedx", StringAlignment.Center, "Elapsed")

        RoundedListview1.AddCol(5, 1, "XXXXXXXXXXXXXXXXX", StringAlignment.Near, "Reference")
        RoundedListview1.AddCol(6, 1, "XXXXXXXXXXXXXXXXX", StringAlignment.Near, "Type")

        RoundedListview1.AddCol(7, 1, "Ready To CollectX", StringAlignment.Near, "Status")
        RoundedListview1.AddCol(8, 1, "HH:MMX", StringAlignment.Center, "Prepare Countdown")

        RoundedListview1.ShowHeaders = True


        ' m_bRunning is set before Start, so the loop does not end on its first check.
        If m_objLoadThread Is Nothing Then
            m_objLoadThread = New Threading.Thread(AddressOf StartLoad)
            m_objLoadThread.Name = "frmInStoreOrders.New"
            m_bRunning = True
            m_objLoadThread.Start()
        End If
    End Sub
#End Region


#Region "List Population"
    ''' <summary>
    ''' Looks for an existing row with the same OrderId and updates it, or adds a new row. It
    ''' returns True when a row was added or a compared field changed, and StartLoad uses that to
    ''' decide whether to repaint.
    ''' </summary>
    Private Function AddItemToList(objInStoreOrdersRec As cInstoreOrders.cInStoreOrdersRec) As Boolean
        Dim objItem As RoundedListview.RoundedListViewItem = Nothing

        Try
            ' The scan is linear over all rows; any exception during it is swallowed and the order
            ' is then added as a new row.
            For Each objCheck As CustomControl.RoundedListview.RoundedListViewItem In RoundedListview1.Items
                If CType(objCheck.ItemData, cInstoreOrders.cInStoreOrdersRec).OrderId = objInStoreOrdersRec.OrderId Then
                    objItem = objCheck
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        If objItem Is Nothing Then
            objItem = New RoundedListview.RoundedListViewItem
            UpdateItem(objItem, objInStoreOrdersRec)

            RoundedListview1.Items.Add(objItem)
            Return True

        Else
            Return UpdateItem(objItem, objInStoreOrdersRec)
        End If
    End Function
    ''' <summary>
    ''' Rewrites all eight columns and replaces ItemData with the given record, so later handlers
    ''' act on the latest copy. Only status, KPRemainTime and Elapsed count as a change, and a row
    ''' without a previous record always counts as changed.
    ''' </summary>
    Private Function UpdateItem(ByRef objItem As RoundedListview.RoundedListViewItem, ByVal objInStoreOrdersRec As cInstoreOrders.cInStoreOrdersRec) As Boolean
        Dim bChanged As Boolean = False
        Dim objOrig As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
        If objOrig Is Nothing = False Then
            ' When the action handlers pass the row's own record, the two sides are the same
            ' object, so nothing differs and the result is False; those callers ignore it and
            ' invalidate anyway.
            If objOrig.m_eStatusCode <> objInStoreOrdersRec.m_eStatusCode Then bChanged = True
            If objOrig.KPRemainTime <> objInStoreOrdersRec.KPRemainTime Then bChanged = True
            If objOrig.Elapsed <> objInStoreOrdersRec.Elapsed Then bChanged = True
        Else
            bChanged = True
        End If

        objItem.SetItem(1, 1, objInStoreOrdersRec.OrderId)
        objItem.SetItem(2, 1, cUtilities.FormatTimeString(objInStoreOrdersRec.m_dtOrderTime, False))
        objItem.SetItem(3, 1, cUtilities.FormatDateString(objInStoreOrdersRec.m_dtOrderTime, True, "/"))
        objItem.SetItem(4, 1, objInStoreOrdersRec.Elapsed)
        objItem.SetItem(5, 1, objInStoreOrdersRec.TrackDescription)
        objItem.SetItem(6, 1, objInStoreOrdersRec.OrderType)
        objItem.SetItem(7, 1, objInStoreOrdersRec.StatusString)
        objItem.SetItem(8, 1, objInStoreOrdersRec.KPRemainTime)

        objItem.ItemData = objInStoreOrdersRec

        Return bChanged
    End Function
#End Region


#Region "Load Function"
    ''' <summary>
    ''' Set by a filter change and read by StartLoad's wait loop, which clears it and starts the
    ''' next poll at once.
    ''' </summary>
    Private m_bBreakWait As Boolean = False
    Public Property BreakWait() As Boolean
        Get
            Return m_bBreakWait
        End Get

        Set(ByVal value As Boolean)
            m_bBreakWait = value
        End Set
    End Property
    ''' <summary>
    ''' Poll loop for the background thread. Each pass fetches all orders, flattens them across
    ''' tills, sorts and filters them, merges them into the list and removes rows no longer
    ''' returned. It then waits for the clock minute to change.
    ''' </summary>
    Private Sub StartLoad()

        System.Threading.Thread.Sleep(300)

        ' One tracking client serves every pass and is disconnected at the end of each one.
        Dim objTrack As New cTracking
        While m_bRunning
            ' While a status change is in progress the whole refresh is skipped, but the minute
            ' wait below still runs.
            If m_iUpdatingStatus = 0 Then

                ' Snapshot of the rows now shown, keyed by OrderId. Each matching order that comes
                ' back is removed from it, and whatever is left is stale. If the list holds A, B
                ' and C and the poll returns A and C, B is deleted.
                Dim hshLines As New Hashtable
                For Each objItem As RoundedListview.RoundedListViewItem In RoundedListview1.Items
                    Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
                    If hshLines.ContainsKey(objHeaderRec.OrderId) = False Then
                        hshLines.Add(objHeaderRec.OrderId, objItem)
                    End If
                Next

                Dim bAddedOrNewItems As Boolean = False

                m_objGetInStoreOrdersResult = objTrack.GetInStoreOrders(gblOptions.cThisECR)
                If m_objGetInStoreOrdersResult Is Nothing = False Then
                    If m_objGetInStoreOrdersResult.m_bError Then
                        ' On an error, or when no records come back, only Prompt changes and the
                        ' rows already shown stay in place.
                        Prompt = m_objGetInStoreOrdersResult.m_szError
                    Else
                        If m_objGetInStoreOrdersResult.m_arrRecords Is Nothing = False Then
                            If m_objGetInStoreOrdersResult.m_arrRecords.Length > 0 Then
                                Dim arrAll As New ArrayList
                                ' Orders from every till are gathered into one list, and each is
                                ' tagged with the terminal number it came from.
                                For Each objTill As EposComms.cTCPClient2.cInStoreOrdersTillRec In m_objGetInStoreOrdersResult.m_arrRecords
                                    If objTill Is Nothing = False AndAlso objTill.m_arrRecords Is Nothing = False Then
                                        For Each objOrder As cInstoreOrders.cInStoreOrdersRec In objTill.m_arrRecords
                                            objOrder.m_iOnEcr = objTill.m_iTerminalNo
                                            arrAll.Add(objOrder)
                                        Next
                                    End If
                                Next

                                Dim comp As New cInstoreOrders.cInStoreOrdersRec
                                ' The record class itself is used as the comparer, so that class
                                ' defines the row order.
                                arrAll.Sort(comp)

                                Dim iFilterOn As Integer
                                Try
                                    ' The selected filter's item data gives the status code; if it
                                    ' cannot be read, the filter falls back to -1, meaning all
                                    ' orders.
                                    iFilterOn = CInt(comFilter.SelectedItemData)
                                Catch ex As Exception
                                    iFilterOn = -1
                                End Try

                                For Each objOrder As cInstoreOrders.cInStoreOrdersRec In arrAll
                                    Dim bAdd As Boolean = False

                                    If iFilterOn = -1 Then
                                        bAdd = True
                                    Else
                                        ' With "Paid" selected, only OrderReady orders are merged;
                                        ' rows of any other status get no match and are removed
                                        ' below as stale.
                                        If objOrder.m_eStatusCode = CType(iFilterOn, cInstoreOrders.cInStoreOrdersRec.eStatusCode) Then
                                            bAdd = True
                                        End If
                                    End If
                                    If bAdd Then
                                        If AddItemToList(objOrder) Then bAddedOrNewItems = True
                                        If hshLines.ContainsKey(objOrder.OrderId) Then
                                            hshLines.Remove(objOrder.OrderId)
                                        End If
                                    End If
                                Next

                                If hshLines.Count > 0 Then
                                    For Each objLine As DictionaryEntry In hshLines
                                        RoundedListview1.RemoveItem(CType(objLine.Value, RoundedListview.RoundedListViewItem))
                                    Next
                                    ' A removal counts as a change, so the list is repainted and
                                    ' the buttons are rebuilt.
                                    bAddedOrNewItems = True
                                    hshLines.Clear()
                                End If

                                ' No repaint is requested once the form has started closing.
                                If m_bRunning Then
                                    If bAddedOrNewItems Then
                                        RoundedListview1.SafeInvalidate()
                                    End If
                                End If
                            Else
                                Prompt = "No Orders"
                            End If
                        Else
                            Prompt = "No Orders"
                        End If
                    End If
                End If
                objTrack.Disconnect()

                ' After any change the buttons are rebuilt for whatever row is now selected,
                ' because that row's record may have just been replaced or removed.
                If bAddedOrNewItems Then
                    Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
                    If objItem Is Nothing = False Then
                        Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
                        InitButton(objHeaderRec)
                    Else
                        Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = Nothing
                        InitButton(objHeaderRec)
                    End If

                End If


            End If

            ' The wait lasts until the clock minute changes, so passes line up with minute
            ' boundaries: a pass ending at 10:15:40 is followed by the next one at about 10:16:00,
            ' not a full minute later.
            Dim iMin As Integer = Date.Now.Minute
            While Date.Now.Minute = iMin
                If Me.BreakWait Then
                    ' The flag is cleared so that one filter change triggers only one early poll.
                    Me.BreakWait = False
                    Exit While
                End If
                System.Threading.Thread.Sleep(1)
            End While
        End While
    End Sub
#End Region

#Region "Form Load"
    Private Sub frmInStoreOrders_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        RoundedListview1.SizeToCols(5)
    End Sub
#End Region

#Region "OK/Cancel"
    Private Sub frmListSelection_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        DoCloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmWastageBook_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        DoCloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' m_bRunning is cleared before closing so that the poll thread leaves its loop after its
    ''' current wait.
    ''' </summary>
    Private Sub DoCloseForm(ByVal objRes As Windows.Forms.DialogResult)
        m_bRunning = False
        CloseForm(objRes)
        Me.Close()
    End Sub
#End Region

#Region "Selection Changed"
    ''' <summary>
    ''' A cleared selection hides all buttons, while a row without a record leaves them as they
    ''' were.
    ''' </summary>
    Private Sub RoundedListview1_OnItemSelChanged(sender As System.Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemSelChanged
        If e.Item Is Nothing = False Then
            Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(e.Item.ItemData, cInstoreOrders.cInStoreOrdersRec)
            If objHeaderRec Is Nothing = False Then
                InitButton(objHeaderRec)
            End If
        Else
            Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = Nothing
            InitButton(objHeaderRec)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' What the click does depends on the status. Ready moves to Dispensed and Dispensed moves to
    ''' Collected, each with a kitchen-video status update. Collected does nothing, and any other
    ''' status goes to payment.
    ''' </summary>
    Private Sub btnCollected_Click(sender As System.Object, e As System.EventArgs) Handles btnCollected.Click
        Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem Is Nothing = False Then
            Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
            If objHeaderRec Is Nothing = False Then
                Select Case objHeaderRec.m_eStatusCode
                    Case cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderReady
                        ' The counter is held for the local update, the tracking push and the
                        ' kitchen-video update, so the poll does not run a refresh in between.
                        m_iUpdatingStatus += 1

                        objHeaderRec.m_dtCollectedTime = Date.Now
                        objHeaderRec.m_eStatusCode = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderDispensed
                        UpdateItem(objItem, objHeaderRec)
                        RoundedListview1.SafeInvalidate()

                        Dim objTrack As New cTracking
                        objTrack.UpdateInStoreOrder(objHeaderRec, gblOptions.cThisECR)
                        objTrack.Disconnect()

                        Dim szFilename As String = cInstoreOrders.GetFileName(gblOptions.szAppPath, objHeaderRec.m_szTrackGUID)

                        Dim objTrans As cTransaction = cTransaction.Deserialize(szFilename, False, Nothing)
                        If objTrans Is Nothing = False Then
                            ' The kitchen-video status is sent with the current time split into
                            ' day, month, year, hour, minute and second strings; it is skipped
                            ' when the transaction file cannot be loaded.
                            cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eSetOrderStatus, gblOptions.cThisECR, m_objCurrentClerk, New String() {CStr(cKVDocument.enumQSRStatusValue.eOrderRollACorn), CStr(Date.Now.Day), CStr(Date.Now.Month), CStr(Date.Now.Year), CStr(Date.Now.Hour), CStr(Date.Now.Minute), CStr(Date.Now.Second)}, False)
                        End If

                        ' The button is hidden straight away, and InitButton below shows it again
                        ' with the next step's label when the new status has one.
                        btnCollected.Visible = False
                        m_iUpdatingStatus -= 1


                    Case cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderDispensed
                        m_iUpdatingStatus += 1

                        objHeaderRec.m_dtCollectedTime = Date.Now
                        objHeaderRec.m_eStatusCode = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderCollected
                        UpdateItem(objItem, objHeaderRec)
                        RoundedListview1.SafeInvalidate()

                        Dim objTrack As New cTracking
                        objTrack.UpdateInStoreOrder(objHeaderRec, gblOptions.cThisECR)
                        objTrack.Disconnect()

                        Dim szFilename As String = cInstoreOrders.GetFileName(gblOptions.szAppPath, objHeaderRec.m_szTrackGUID)

                        Dim objTrans As cTransaction = cTransaction.Deserialize(szFilename, False, Nothing)
                        If objTrans Is Nothing = False Then
                            ' Same update as above, but with the eRollASale status value for the
                            ' move to Collected.
                            cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eSetOrderStatus, gblOptions.cThisECR, m_objCurrentClerk, New String() {CStr(cKVDocument.enumQSRStatusValue.eRollASale), CStr(Date.Now.Day), CStr(Date.Now.Month), CStr(Date.Now.Year), CStr(Date.Now.Hour), CStr(Date.Now.Minute), CStr(Date.Now.Second)}, False)
                        End If

                        btnCollected.Visible = False
                        m_iUpdatingStatus -= 1

                    Case cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderCollected

                    Case Else
                        PayForTrans(objHeaderRec, objItem)

                End Select

                ' The buttons are rebuilt from whatever status the record now has, including after
                ' a payment that did not complete.
                InitButton(objHeaderRec)

            Else
                ShowMessage("Error", "No Order Selected")
            End If
        Else
            ShowMessage("Error", "No Order Selected")
        End If
    End Sub


    ''' <summary>
    ''' Fetches the full order from the tracking service, sends the record back, builds the receipt
    ''' as a document and shows it in a viewer instead of printing it directly.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(sender As System.Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem Is Nothing = False Then
            Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
            If objHeaderRec Is Nothing = False Then

                Dim objTrack As New cTracking
                'Get the in store records
                Dim objResult As cTracking.cGetInStoreOrderResult = objTrack.GetInstoreOrder(gblOptions.szAppPath, objHeaderRec, gblOptions.cThisECR)
                ' The record is sent back to the tracking service even when the fetch reported an
                ' error.
                objTrack.UpdateInStoreOrder(objHeaderRec, gblOptions.cThisECR)
                objTrack.Disconnect()
                If objResult.m_bError = False Then

                    Dim objPrintResult As cPrinting.cPrintResult = cPrinting.PrintReceipt(objResult.m_objTransaction, False, False, False, m_objCurrentClerk, 0, 0, 0, cPrinting.eNumTaxFormat.eNormal, 0, True, True, True, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, String.Empty, Date.Now, True, Nothing, Nothing, Nothing, False)
                    If objPrintResult.PrintDocument Is Nothing = False Then
                        objPrintResult.PrintDocument.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                        Dim fViewReceipt As New frmViewReceipt(objPrintResult.PrintDocument, False, True)
                        fViewReceipt.TopMost = True
                        ' The viewer's print button is hidden when the terminal has no receipt
                        ' printer, meaning a number below 1.
                        If gblOptions.cThisECR.ReceiptPrinter < 1 Then
                            fViewReceipt.WantPrintButton = False
                        End If
                        fViewReceipt.WantExitButton = True
                        fViewReceipt.btnOK.Text = "OK"
                        fViewReceipt.BringToFront()
                        fViewReceipt.ShowDialog(Me)
                        fViewReceipt.Dispose()
                        fViewReceipt = Nothing
                    End If
                Else
                    ShowError("Error", objResult.m_szError)
                End If
            End If
        End If

    End Sub

#Region "Tool Bar"
    ''' <summary>
    ''' Pays for the selected order unless it is already Ready.
    ''' </summary>
    Private Sub btnPay_OnButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem Is Nothing = False Then
            Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
            If objHeaderRec Is Nothing = False Then
                If objHeaderRec.m_eStatusCode <> cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderReady Then
                    PayForTrans(objHeaderRec, objItem)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reprints the selected order's receipt on the terminal's receipt printer, using the
    ''' configured number of web order copies and the global tax format, and shows the error when
    ''' nothing printed.
    ''' </summary>
    Private Sub frmInStoreOrders_OnPrintButtonPressed(sender As System.Object, e As System.EventArgs) Handles Me.OnPrintButtonPressed
        Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem Is Nothing = False Then
            Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
            If objHeaderRec Is Nothing = False Then
                Dim szFilename As String = cInstoreOrders.GetFileName(gblOptions.szAppPath, objHeaderRec.m_szTrackGUID)

                ' The one-argument Deserialize overload is used here, unlike the three-argument
                ' calls elsewhere in this form.
                Dim objTrans As cTransaction = cTransaction.Deserialize(szFilename)
                If objTrans Is Nothing = False Then

                    Dim objPrintResult As cPrinting.cPrintResult = cPrinting.PrintReceipt(objTrans, True, True, False, Nothing, 0, cGlobalOptions.GetOption.WebOrderReceiptCopies, 0, CType(cGlobalOptions.GetOption.m_eReceiptTaxFormat, cPrinting.eNumTaxFormat), gblOptions.cThisECR.ReceiptPrinter, False, True, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, String.Empty, Date.Now, True, Nothing, Nothing, Nothing, False)
                    If objPrintResult.Printed = False Then
                        ShowError("Printer Eror", objPrintResult.ErrorMessage)
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Cancel Order"
    ''' <summary>
    ''' Cancelling is allowed only from OrderStarted, even though InitButton also shows the button
    ''' for other statuses that fall into its default case.
    ''' </summary>
    Private Sub btnCancelOrder_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelOrder.Click
        Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem Is Nothing = False Then
            Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
            If objHeaderRec Is Nothing = False Then
                If objHeaderRec.m_eStatusCode = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderStarted Then
                    CancelTrans(objHeaderRec, objItem)
                End If
            End If
        End If
    End Sub
#End Region

#Region "Send To Kitchen"
    ''' <summary>
    ''' Works only on Ready orders; InitButton shows this button only when the kitchen send time is
    ''' set.
    ''' </summary>
    Private Sub btnSendToKitchen_Click(sender As System.Object, e As System.EventArgs) Handles btnSendToKitchen.Click
        Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem Is Nothing = False Then
            Dim objHeaderRec As cInstoreOrders.cInStoreOrdersRec = CType(objItem.ItemData, cInstoreOrders.cInStoreOrdersRec)
            If objHeaderRec Is Nothing = False Then
                If objHeaderRec.m_eStatusCode = cInstoreOrders.cInStoreOrdersRec.eStatusCode.OrderReady Then
                    SetKVSendTime(objHeaderRec, objItem)
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Wakes the poll thread so the list is re-filtered at once instead of at the next minute
    ''' change.
    ''' </summary>
    Private Sub comFilter_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles comFilter.SelectedIndexChanged
        BreakWait = True

    End Sub
End Class
