' Shows the current ECR's kitchen orders for one status group (new, in preparation or ready) and
' lets staff move the selected order to its next status. The constructor builds the columns, loads
' the orders once and starts a 5-second timer that reloads them. Each reload merges the fetched
' orders into the existing rows by m_lKVDocID: matching rows are rewritten in place, new ones are
' appended and rows no longer returned are removed. Row selection decides whether btnAcceptOrder
' shows and what it says. Clicking it updates the row at once and sends the new status to the
' kitchen document.
Imports PosLink
Imports CustomControl

Namespace Global.PosLink
Public Class frmShowKitchenOrders
    Inherits PosLink.frmPopupBase


    Private m_objHandleKeys As cEposEngine = Nothing
    ''' <summary>
    ''' Header record of the last selected or clicked row; btnAcceptOrder_Click re-reads it from the
    ''' current selection before acting.
    ''' </summary>
    Private m_objSelectedHeaderRec As cKVDocument.cKVDocHeadRec
    Private m_szAppPath As String
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_lSeatingArea As Long
    Private m_eShowOrderType As EposDatabase.FunctionFlags.cViewKitchenOrders.enumShowOrders
    ''' <summary>
    ''' Created on the first refresh and reused by every later timer tick.
    ''' </summary>
    Private m_objKVDoc As cKVDocument
    Private m_eListMode As eListMode = eListMode.eOrders
    ''' <summary>
    ''' The list's own empty-list text, captured before any fetch so a successful fetch can restore
    ''' it after a failed one replaced it with an error.
    ''' </summary>
    Private m_szNoRecordsText As String

    Private WithEvents m_objTimer As Timer = Nothing

    ''' <summary>
    ''' Reconciles the list with a fresh fetch instead of clearing it, so unchanged rows and the
    ''' selection survive each tick. Example: rows for doc IDs 5 and 7, fetch returns 7 and 9, so 7
    ''' is rewritten, 9 is appended and 5 is removed. If the fetch reports failure, the hash is
    ''' never emptied and every row is removed while the error shows as the empty text. A Nothing
    ''' result leaves the list untouched, and any exception is swallowed, so a failed tick keeps
    ''' whatever was already applied.
    ''' </summary>
    Private Sub UpdateOrders()
        Try

            If m_eListMode = eListMode.eOrders Then
                If m_objKVDoc Is Nothing Then
                    ' The document ID comes from the current ECR, and the ECR's business date
                    ' fills both date arguments.
                    Dim lDocID As Long = cKVDocument.GetDOCID(gblOptions.cThisECR)
                    m_objKVDoc = New cKVDocument(lDocID, gblOptions.cThisECR.BusinessDate, gblOptions.szVersionString, gblOptions.cThisECR.BusinessDate)
                End If

                Dim objResult As cKVDocument.cGetKVOrdersResult = Nothing

                ' An enum value not listed here leaves objResult Nothing, so the rows are left as
                ' they are.
                Select Case m_eShowOrderType
                    Case EposDatabase.FunctionFlags.cViewKitchenOrders.enumShowOrders.eNewOrders
                        objResult = m_objKVDoc.GetKVOrders(0, 0, cKVDocument.cKVDocHeadRec.eOrderStatus.eNone, True, m_szAppPath, m_objThisEcr, m_lSeatingArea)
                    Case EposDatabase.FunctionFlags.cViewKitchenOrders.enumShowOrders.eInPrepOrders
                        objResult = m_objKVDoc.GetKVOrders(0, 0, cKVDocument.cKVDocHeadRec.eOrderStatus.eInPreparation, False, m_szAppPath, m_objThisEcr, m_lSeatingArea)
                    Case EposDatabase.FunctionFlags.cViewKitchenOrders.enumShowOrders.eReadyOrders
                        objResult = m_objKVDoc.GetKVOrders(0, 0, cKVDocument.cKVDocHeadRec.eOrderStatus.eReadyToCollect, False, m_szAppPath, m_objThisEcr, m_lSeatingArea)
                End Select

                If Not objResult Is Nothing Then

                    ' Maps each existing row's doc ID to its row. Only the first row for an ID is
                    ' kept, and rows without a header record are skipped and never removed.
                    Dim objHash As New Hashtable
                    For Each objExItem As RoundedListview.RoundedListViewItem In RoundedListview1.Items
                        Dim objRectHead As cKVDocument.cKVDocHeadRec = objExItem.ItemData
                        If Not objRectHead Is Nothing Then
                            If objHash.ContainsKey(objRectHead.m_lKVDocID) = False Then objHash.Add(objRectHead.m_lKVDocID, objExItem)
                        End If
                    Next

                    If objResult.m_bResult Then
                        RoundedListview1.NoRecordsText = m_szNoRecordsText
                        Dim lCount As Integer = 0

                        If Not objResult.m_arrOrders Is Nothing Then
                            For Each objRec As cKVDocument.cKVDocHeadRec In objResult.m_arrOrders

                                ' Whatever is still in the hash after this loop was not returned
                                ' by the fetch.
                                If objHash.ContainsKey(objRec.m_lKVDocID) Then objHash.Remove(objRec.m_lKVDocID)


                                Dim bBNewItem As Boolean = False
                                Dim exItem As RoundedListview.RoundedListViewItem = Nothing

                                ' Linear search for the row already showing this document, so it
                                ' is updated in place rather than duplicated.
                                For Each objExItem As RoundedListview.RoundedListViewItem In RoundedListview1.Items
                                    Dim objRectHead As cKVDocument.cKVDocHeadRec = objExItem.ItemData
                                    If Not objRectHead Is Nothing Then
                                        If objRectHead.m_lKVDocID = objRec.m_lKVDocID Then
                                            exItem = objExItem
                                            Exit For
                                        End If
                                    End If
                                Next

                                If exItem Is Nothing Then
                                    bBNewItem = True
                                    exItem = New RoundedListview.RoundedListViewItem
                                End If

                                UpdateExItem(objRec, exItem)

                                If bBNewItem Then
                                    lCount += 1
                                    RoundedListview1.AddItem(exItem)
                                End If
                            Next
                        End If
                    Else
                        RoundedListview1.NoRecordsText = objResult.m_szError
                    End If

                    ' The remaining entries are rows whose orders were not returned, so they are
                    ' dropped from the list.
                    If objHash.Count > 0 Then
                        Dim objEn As System.Collections.IDictionaryEnumerator = objHash.GetEnumerator
                        While objEn.MoveNext
                            Dim objEntry As System.Collections.DictionaryEntry = objEn.Current
                            Dim objExItem As RoundedListview.RoundedListViewItem = objEntry.Value
                            RoundedListview1.RemoveItem(objExItem)
                        End While
                    End If
                End If

                RoundedListview1.SafeInvalidate()
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Writes one header record into a row: column 1 arrival time, column 2 the bill number if
    ''' positive, otherwise the order number. For example, bill 12 and order 40 show 12, bill 0 and
    ''' order 40 show 40, and both 0 leave column 2 unchanged. Column 3 gets the status text.
    ''' ItemData keeps the record so refreshes and selection can read the doc ID and status back.
    ''' Errors are swallowed.
    ''' </summary>
    Private Sub UpdateExItem(ByVal objHeaderRec As cKVDocument.cKVDocHeadRec, ByRef exItem As RoundedListview.RoundedListViewItem)
        If Not objHeaderRec Is Nothing Then
            If Not exItem Is Nothing Then
                Try
                    exItem.SetItem(1, 1, objHeaderRec.TicketArivalTimeString)
                    If objHeaderRec.m_lBillNo > 0 Then
                        exItem.SetItem(2, 1, objHeaderRec.m_lBillNo)
                    ElseIf objHeaderRec.m_lOrderNo > 0 Then
                        exItem.SetItem(2, 1, objHeaderRec.m_lOrderNo)
                    End If
                    Select Case objHeaderRec.m_eOrderStatus
                        Case cKVDocument.cKVDocHeadRec.eOrderStatus.eNone
                            exItem.SetItem(3, 1, String.Empty)
                        Case cKVDocument.cKVDocHeadRec.eOrderStatus.eInPreparation
                            exItem.SetItem(3, 1, "In Preparation")
                        Case cKVDocument.cKVDocHeadRec.eOrderStatus.eReadyToCollect
                            exItem.SetItem(3, 1, "Ready To Collect")
                        Case cKVDocument.cKVDocHeadRec.eOrderStatus.eCollected
                            exItem.SetItem(3, 1, "Collected")
                    End Select
                    exItem.ItemData = objHeaderRec
                    exItem.ItemData2 = objHeaderRec.m_lOrderNo
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    Public Property SelectedListItem As RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem
        End Get
        Set(objItem As RoundedListview.RoundedListViewItem)
            RoundedListview1.SelectItemFromItem(objItem)
        End Set
    End Property

    Private Enum eListMode
        eOrders = 1
        eDetails
    End Enum
    ''' <summary>
    ''' Clears all rows and columns and rebuilds the layout for the current mode. Only orders mode
    ''' defines columns. The accept button is hidden first and then re-evaluated for any item still
    ''' selected.
    ''' </summary>
    Private Sub OutPutData()

        RoundedListview1.ClearItems()
        RoundedListview1.ClearCols()

        Select Case m_eListMode
            Case eListMode.eOrders
                'Create headers
                RoundedListview1.ResizeColNo = 2
                RoundedListview1.AddCol(1, 1, "XX:XXX:XXX", StringAlignment.Near, "Order Time")
                RoundedListview1.AddCol(2, 1, "XXXXXXXXXXX", StringAlignment.Near, "Order")
                RoundedListview1.AddCol(3, 1, "XXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Status")
                RoundedListview1.ShowHeaders = True
                btnAcceptOrder.Visible = False

                Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
                If Not objItem Is Nothing Then
                    OnSelection(objItem)
                End If

                RoundedListview1.SafeInvalidate()
        End Select

    End Sub

    ''' <summary>
    ''' The order matters: the empty text is captured before any fetch can overwrite it, and the
    ''' columns from OutPutData must exist before UpdateOrders adds rows.
    ''' </summary>
    Public Sub New(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objHandleKeys As cEposEngine, ByVal eShowOrderType As EposDatabase.FunctionFlags.cViewKitchenOrders.enumShowOrders, ByVal lSeatingArea As Long)


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        m_eShowOrderType = eShowOrderType
        m_lSeatingArea = lSeatingArea

        ' The list's beep follows the ECR's disable-beep flag only when a current ECR is set.
        If Not gblOptions.cThisECR Is Nothing Then RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DisableBeep)

        RoundedListview1.ItemPadding = 18
        RoundedListview1.ShowOkCancelKeys = False
        RoundedListview1.HeaderHeight = 42
        RoundedListview1.Font = cFonts.GetDefaultFont(10)

        m_szNoRecordsText = RoundedListview1.NoRecordsText

        OutPutData()

        UpdateOrders()

        m_objTimer = New Timer()
        ' 5000 ms between refreshes.
        m_objTimer.Interval = 1000 * 5
        m_objTimer.Start()

    End Sub

    ''' <summary>
    ''' Sets the button to the next step for the selected order: in preparation shows "Ready For
    ''' Collection", ready to collect shows "Collected", and any other status, a row without data or
    ''' no selection hides it.
    ''' </summary>
    Private Sub OnSelection(ByVal objItem As RoundedListview.RoundedListViewItem)

        If Not objItem Is Nothing Then

            Select Case m_eListMode

                Case eListMode.eOrders
                    If Not objItem.ItemData Is Nothing Then
                        m_objSelectedHeaderRec = objItem.ItemData
                        Select Case m_objSelectedHeaderRec.m_eOrderStatus
                            Case cKVDocument.cKVDocHeadRec.eOrderStatus.eInPreparation
                                btnAcceptOrder.Visible = True
                                btnAcceptOrder.Text = "Ready For Collection"
                            Case cKVDocument.cKVDocHeadRec.eOrderStatus.eReadyToCollect
                                btnAcceptOrder.Visible = True
                                btnAcceptOrder.Text = "Collected"
                            Case Else
                                btnAcceptOrder.Visible = False
                        End Select

                    Else
                        btnAcceptOrder.Visible = False
                    End If

            End Select

        Else
            btnAcceptOrder.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Unlike selection change, a click goes through InitButtonStatus, which leaves the button
    ''' unchanged for statuses other than in preparation and ready to collect.
    ''' </summary>
    Private Sub RoundedListview1_ItemClicked(sender As Object, e As RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.ItemClicked
        If Not e.Item Is Nothing Then
            Select Case m_eListMode
                Case eListMode.eOrders
                    If Not e.Item.ItemData Is Nothing Then
                        m_objSelectedHeaderRec = e.Item.ItemData
                        InitButtonStatus(m_objSelectedHeaderRec)
                    End If
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Shows the button for the two statuses that have a next step. Other statuses, including
    ''' collected, leave its visibility and text as they were.
    ''' </summary>
    Private Sub InitButtonStatus(ByVal objHeadRec As cKVDocument.cKVDocHeadRec)
        If Not objHeadRec Is Nothing Then
            Select Case objHeadRec.m_eOrderStatus
                Case cKVDocument.cKVDocHeadRec.eOrderStatus.eInPreparation
                    btnAcceptOrder.Visible = True
                    btnAcceptOrder.Text = "Ready For Collection"
                Case cKVDocument.cKVDocHeadRec.eOrderStatus.eReadyToCollect
                    btnAcceptOrder.Visible = True
                    btnAcceptOrder.Text = "Collected"
            End Select
        End If
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(sender As Object, e As RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(sender As Object, e As RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        OnItemSel(e.Item)
    End Sub

    Private Sub OnItemSel(objItem As RoundedListview.RoundedListViewItem)
        If Not objItem Is Nothing Then
            Dim eNewMode As eListMode = m_eListMode

            If Not eNewMode = m_eListMode Then
                m_eListMode = eNewMode
                OutPutData()
            End If
        End If
    End Sub

    Private Sub RoundedListview1_OnItemSelChanged(sender As Object, e As RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemSelChanged
        OnSelection(e.Item)
    End Sub

    Private Sub RoundedListview1_OnOkPressed(sender As Object, e As RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnItemSel(e.Item)
    End Sub

    ''' <summary>
    ''' In orders mode, cancel closes the popup with Cancel. In details mode, it returns to the
    ''' orders list and rebuilds it.
    ''' </summary>
    Private Sub OnCancel()
        Select Case m_eListMode
            Case eListMode.eOrders
                CloseForm(DialogResult.Cancel)
                Me.Close()
            Case eListMode.eDetails
                m_eListMode = eListMode.eOrders
                OutPutData()
        End Select
    End Sub

    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    ''' <summary>
    ''' Shows a modal message box with OK or OK/Cancel that auto-closes after iTimeOut, choosing
    ''' eDefaultButton. It returns the button pressed, read before the box is disposed.
    ''' </summary>
    Private Function ShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, ByVal bOkOnly As Boolean, ByVal eDefaultButton As eButtonSelected) As eButtonSelected
        Dim objMsgBox As New frmMsgBox(szTitle, szMessage)

        If bOkOnly Then
            objMsgBox.initOK()
        Else
            objMsgBox.initOKCancel()
        End If

        objMsgBox.SetAutoCloseTimeOut(iTimeOut, eDefaultButton)
        objMsgBox.TopMost = True

        objMsgBox.StartPosition = Windows.Forms.FormStartPosition.CenterParent

        objMsgBox.ShowDialog(Me)
        Dim eRes As eButtonSelected = objMsgBox.ButtonSelected
        objMsgBox.Dispose()
        objMsgBox = Nothing

        Return eRes
    End Function


    ''' <summary>
    ''' Each tick runs a full fetch and merge through UpdateOrders.
    ''' </summary>
    Private Sub m_objTimer_Tick(sender As Object, e As EventArgs) Handles m_objTimer.Tick
        UpdateOrders()
    End Sub

    ''' <summary>
    ''' Advances the selected order one step: in preparation becomes ready to collect, and ready to
    ''' collect becomes collected. Other statuses do nothing. The record is re-read from the
    ''' selected row, so the row on screen decides the action even if the last click was on another
    ''' row.
    ''' </summary>
    Private Sub btnAcceptOrder_Click(sender As Object, e As EventArgs) Handles btnAcceptOrder.Click
        If Not m_objSelectedHeaderRec Is Nothing Then
            Dim objItem As RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem

            If Not objItem Is Nothing Then
                If Not objItem.ItemData Is Nothing Then m_objSelectedHeaderRec = objItem.ItemData

                Select Case m_objSelectedHeaderRec.m_eOrderStatus
                    Case cKVDocument.cKVDocHeadRec.eOrderStatus.eInPreparation

                        Dim objNewStatus As cKVDocument.cKVDocHeadRec.eOrderStatus = cKVDocument.cKVDocHeadRec.eOrderStatus.eReadyToCollect
                        ' The local record and row are updated before the store, so the new status
                        ' and button show at once, before UpdateOrderStatusThread sends the
                        ' change.
                        m_objSelectedHeaderRec.m_eOrderStatus = cKVDocument.cKVDocHeadRec.eOrderStatus.eReadyToCollect
                        UpdateExItem(m_objSelectedHeaderRec, objItem)
                        InitButtonStatus(m_objSelectedHeaderRec)
                        RoundedListview1.SafeInvalidate()

                        Dim objDoc As New cKVDocument(m_objSelectedHeaderRec.m_lKVDocID, gblOptions.cThisECR.BusinessDate, gblOptions.szVersionString, gblOptions.cThisECR.BusinessDate)
                        objDoc.UpdateOrderStatusThread(gblOptions.szAppPath, gblOptions.cThisECR, objNewStatus)
                    Case cKVDocument.cKVDocHeadRec.eOrderStatus.eReadyToCollect

                        Dim objNewStatus As cKVDocument.cKVDocHeadRec.eOrderStatus = cKVDocument.cKVDocHeadRec.eOrderStatus.eCollected
                        ' Same sequence as above for the collected step. InitButtonStatus has no
                        ' case for collected, so the button keeps its previous state until the
                        ' selection changes.
                        m_objSelectedHeaderRec.m_eOrderStatus = cKVDocument.cKVDocHeadRec.eOrderStatus.eCollected
                        UpdateExItem(m_objSelectedHeaderRec, objItem)
                        InitButtonStatus(m_objSelectedHeaderRec)
                        RoundedListview1.SafeInvalidate()

                        Dim objDoc As New cKVDocument(m_objSelectedHeaderRec.m_lKVDocID, gblOptions.cThisECR.BusinessDate, gblOptions.szVersionString, gblOptions.cThisECR.BusinessDate)
                        objDoc.UpdateOrderStatusThread(gblOptions.szAppPath, gblOptions.cThisECR, objNewStatus)
                End Select
            End If
        End If
    End Sub
End Class
End Namespace
