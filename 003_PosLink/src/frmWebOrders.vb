' Lists a chosen day's web orders in a popup and lets staff accept or reject them, send them to
' the kitchen, move them to collection or delivery, take outstanding payment and print receipts.
' One list control serves two views, the order list and the selected order's details, and
' m_eListMode decides what OutPutData draws and what the selection and cancel handlers do. Orders
' come from a cWebOrdersAPI client made in the constructor. OutPutData rebuilds the list, while a
' five-second timer's UpdateOrders merges fresh data into the rows already shown. UpdateExItem
' turns a record into row cells, and OnSelection picks the action buttons for it.
Imports EposDatabase
Imports EposComms
Imports EposWebComms
Imports CustomControl
Imports CustomControl.clsGraphicsHelper
Imports SoapApis.WebOrdersReference
Imports SoapApis.WebOrdersReference.eOrderStatus

''' <summary>
''' Popup form built on frmPopupBase. Callers read WebOrdersQty after it closes to learn how many
''' orders remain after the status changes made here.
''' </summary>
Public Class frmWebOrders
    Inherits frmPopupBase

    ''' <summary>
    ''' Chooses which of the two views the shared RoundedListview1 shows: the day's order list, or
    ''' the lines, adjustments and payments of m_objSelectedHeaderRec.
    ''' </summary>
    Private Enum eListMode
        eWebOrders = 1
        eDetails = 2
    End Enum

    ''' <summary>
    ''' One column of the order view. The length of m_szChars is passed to AddCol as the column's
    ''' width template. UpdateExItem and the notes click test compare m_szField in lower case to
    ''' decide what goes in the column. The entry's position in m_arrCols decides its column number.
    ''' </summary>
    Private Class cListCols
        Public m_szChars As String
        Public m_eStringAlign As StringAlignment
        Public m_szTitle As String
        Public m_szField As String

        Public Sub New(ByVal szChars As String, ByVal eAlign As StringAlignment, ByVal szTitle As String, ByVal szField As String)
            m_szChars = szChars
            m_eStringAlign = eAlign
            m_szTitle = szTitle
            m_szField = szField
        End Sub
    End Class


    Private m_bInternetOK As Boolean
    Private m_objService As cWebOrdersAPI = Nothing
    ''' <summary>
    ''' When True, OutPutData also lists delivered and customer-cancelled orders. btnShowAll_Click
    ''' sets it.
    ''' </summary>
    Private m_bShowAll As Boolean = False
    ''' <summary>
    ''' Count of outstanding web orders handed in by the caller. It drops by one each time an order
    ''' moves to ready for collection or to delivered with an error-free server reply, and
    ''' WebOrdersQty reads it back.
    ''' </summary>
    Private m_iWebOrdersQty As Integer
    ''' <summary>
    ''' Order type filter passed to every GetWebOrders call in this form.
    ''' </summary>
    Private m_ePollType As SoapApis.WebOrdersReference.eOrderType
    Private m_bShowForcePrintToKP As Boolean
    Private m_objHandleKeys As cEposEngine = Nothing
    Private m_bShowReference As Boolean
    Private m_bShowPhone As Boolean
    Private m_bShowPrintCountdown As Boolean
    Private m_eListMode As eListMode = eListMode.eWebOrders
    ''' <summary>
    ''' Day whose orders are listed. The constructor sets it to today, and after that only
    ''' LoadRecords changes it.
    ''' </summary>
    Private m_dtDate As Date

    ''' <summary>
    ''' Record of the order last chosen in the order list. It survives mode switches: the detail
    ''' view draws from it, and OutPutData reselects its row by order number after a rebuild.
    ''' </summary>
    Private m_objSelectedHeaderRec As SoapApis.WebOrdersReference.cWebOrderRec = Nothing
    Private m_bReceiptOn As Boolean
    Private m_objEngine As cEposEngine

    ''' <summary>
    ''' Seating area filter. 0 means all areas, which matches the All entry that InitSeatAreaCombo
    ''' puts first.
    ''' </summary>
    Private m_iCurrentSeatingArea As Integer
    ''' <summary>
    ''' Result handed to the constructor. It is used only to fill the seating area combo before the
    ''' first fetch.
    ''' </summary>
    Private m_objResult As SoapApis.WebOrdersReference.cGetWebOrdersResult
    ''' <summary>
    ''' Every seating area number met in any fetched result during the form's life, mapped to its
    ''' display text. SortedList keeps the combo entries in ascending area order.
    ''' </summary>
    Private m_arrSeatingAreas As New SortedList(Of Integer, String)

    ''' <summary>
    ''' Drives the periodic refresh through m_objTimer_Tick. WithEvents lets that handler's Handles
    ''' clause attach to it.
    ''' </summary>
    Private WithEvents m_objTimer As Timer = Nothing
    ''' <summary>
    ''' cListCols entries in display order, built once in the constructor and reused by every
    ''' rebuild.
    ''' </summary>
    Private m_arrCols As New ArrayList

    ''' <summary>
    ''' Stores the caller's settings, builds the column set, fills the date picker, creates the web
    ''' service client, draws the first list and then starts polling. The service must exist before
    ''' OutPutData, which fetches through it. The timer starts last so no poll runs before the first
    ''' load. iWebOrdersQty is only read here; the updated count goes back through WebOrdersQty.
    ''' </summary>
    Public Sub New(ByRef objResult As SoapApis.WebOrdersReference.cGetWebOrdersResult, _
                ByRef iWebOrdersQty As Integer, ByVal ePollType As SoapApis.WebOrdersReference.eOrderType, _
                ByVal bShowForcePrintToKP As Boolean, ByVal bReceiptOn As Boolean, _
                ByVal objHandleKeys As cEposEngine, ByVal bShowReference As Boolean, _
                ByVal bShowPrintCountdown As Boolean, _
                ByVal bShowPhone As Boolean, _
                ByVal bInternetOK As Boolean, ByVal objEngine As cEposEngine)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetControlFonts()

        ' The send-to-kitchen button starts hidden.
        Me.btnSendToKitchen.Visible = False
        m_iCurrentSeatingArea = 0
        m_objEngine = objEngine
        m_objResult = objResult
        m_bInternetOK = bInternetOK
        m_bReceiptOn = bReceiptOn
        m_bShowForcePrintToKP = bShowForcePrintToKP
        m_objHandleKeys = objHandleKeys
        m_bShowReference = bShowReference
        m_bShowPrintCountdown = bShowPrintCountdown
        m_bShowPhone = bShowPhone
        ' Seeds the seating area combo from the passed-in result before any fetch, so the filter
        ' has entries even if the first GetWebOrders call returns nothing.
        Me.InitSeatAreaCombo(m_objResult)

        ' Add any initialization after the InitializeComponent() call.
        m_arrCols.Clear()
        ' This order fixes the 1-based column numbers used by OutPutData and UpdateExItem, and
        ' also the 0-based position tested in RoundedListview1_ItemClicked. Phone, Ref and Print
        ' appear only when their flags are set. With all three off, Notes is the seventh column;
        ' with all three on, it is the tenth.
        m_arrCols.Add(New cListCols("9999999", StringAlignment.Near, "Order", "OrderNo"))
        m_arrCols.Add(New cListCols("XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Name", "Name"))
        If m_bShowPhone Then
            m_arrCols.Add(New cListCols("07700900000000", StringAlignment.Near, "Phone", "Phone"))
        End If
        m_arrCols.Add(New cListCols("23:59X", StringAlignment.Near, "Time", "Time"))
        m_arrCols.Add(New cListCols("Ordered At Table" & "X", StringAlignment.Near, "Order Type", "Type"))
        m_arrCols.Add(New cListCols("YESX", StringAlignment.Near, "Paid", "Paid"))
        m_arrCols.Add(New cListCols("Printed In Kitchen" & "XXXXXX", StringAlignment.Near, "Status", "Status"))

        If m_bShowReference Then
            m_arrCols.Add(New cListCols("XXXXXXXXXXXXXX", StringAlignment.Near, "Ref", "Ref"))
        End If
        If m_bShowPrintCountdown Then
            m_arrCols.Add(New cListCols("23:59X", StringAlignment.Near, "Print", "PrintTime"))
        End If
        ' The Notes column has an empty title. UpdateExItem puts an icon in it only for orders
        ' with delivery instructions, and clicking that cell opens them.
        m_arrCols.Add(New cListCols("XXX", StringAlignment.Near, "", "Notes"))


        ' Midnight of today, built from the date parts, so it compares equal to the dates stored
        ' in the picker entries.
        Dim dtToday As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
        ' The picker starts seven days back. Over fifteen passes it covers today minus seven to
        ' today plus seven, and only the eighth entry matches dtToday and gets the (Today) suffix.
        Dim dtCounter As Date = dtToday.AddDays(-7)
        Dim objItem As ComboBoxExItem
        Dim szDateText As String

        ' The initial receipt button state follows whether this terminal has a receipt printer.
        ' OnSelection later sets the button for each selected order.
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            Me.btnPrintReceipt.Visible = True
        Else
            Me.btnPrintReceipt.Visible = False
        End If

        'Setup Date Picker
        For i As Integer = 1 To 15
            szDateText = EposDatabase.cUtilities.FormatDateString(dtCounter, True, "/")
            If dtCounter = dtToday Then
                szDateText = szDateText & " (Today)"
            End If
            objItem = New ComboBoxExItem
            objItem.ItemData = dtCounter
            objItem.SetItem(1, szDateText)
            Me.comDatePicker.Items.Add(objItem)

            dtCounter = dtCounter.AddDays(1)
        Next

        ' Long-lived client used by OutPutData, UpdateOrders and PayForTrans. OnCancel disposes it
        ' and sets it to Nothing, and after that those methods skip their server calls.
        m_objService = New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath, _
                cGlobalOptions.GetOption.CompanyCode, _
                EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                cGlobalOptions.GetOption.WebServiceUserName, _
                EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                gblOptions.InstanceGUID, _
                "ShowWebOrders_Function", _
                gblOptions.objProxyDetails)

        m_iWebOrdersQty = iWebOrdersQty
        m_ePollType = ePollType

        ' The beep setting is read only when the terminal record exists.
        If (gblOptions.cThisECR IsNot Nothing) Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.Item1NoBeep)
        End If

        Me.RoundedListview1.ItemPadding = 18
        Me.RoundedListview1.HeaderHeight = 42
        Me.RoundedListview1.Font = cFonts.GetDefaultFont(10)

        ' Selects today in the picker and records it as the listed day before the first OutPutData
        ' call, which uses m_dtDate for its fetch and title.
        Me.comDatePicker.SelectedItemData = dtToday
        m_dtDate = dtToday

        Me.OutPutData()

        ' With 5000 milliseconds, UpdateOrders runs every five seconds while the form is open.
        m_objTimer = New Timer
        m_objTimer.Interval = 5000
        m_objTimer.Start()
    End Sub

    ''' <summary>
    ''' Recomputes which action buttons show for the highlighted row. The status, reject and receipt
    ''' buttons are hidden first and shown again only when a case below calls for them. In the order
    ''' view it also stores the row's record as m_objSelectedHeaderRec and repaints the row red or
    ''' white. In the detail view it shows no button.
    ''' </summary>
    Private Sub OnSelection(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        Dim eFlag As Boolean

        Me.btnStatus.Visible = False
        Me.btnRejectOrder.Visible = False
        Me.btnPrintReceipt.Visible = False
        Select Case m_eListMode
            Case eListMode.eWebOrders
                m_objSelectedHeaderRec = Nothing
                ' A null item leaves the stored selection cleared, so the detail view has nothing
                ' to draw until a row is chosen again.
                If (objItem Is Nothing) = False Then
                    m_objSelectedHeaderRec = objItem.ItemData
                    If m_objSelectedHeaderRec IsNot Nothing Then
                        eFlag = False
                        ' eFlag marks orders still awaiting acceptance: pending and active orders
                        ' get Accept and Reject, while cancelled and collected leave eFlag False.
                        ' Visual Basic cases do not fall through, so the two empty cases do
                        ' nothing.
                        Select Case m_objSelectedHeaderRec.m_eAcceptStatus
                            Case SoapApis.WebOrdersReference.eNumAcceptStatus.ePending
                                eFlag = True
                                Me.btnRejectOrder.Text = "Reject Order"
                                Me.btnAcceptOrder.Text = "Accept Order"
                            Case SoapApis.WebOrdersReference.eNumAcceptStatus.eActive
                                Me.btnRejectOrder.Text = "Reject Order"
                                Me.btnAcceptOrder.Text = "Accept Order"
                                eFlag = True
                            Case SoapApis.WebOrdersReference.eNumAcceptStatus.eCancelled
                            Case SoapApis.WebOrdersReference.eNumAcceptStatus.eCollected
                        End Select
                        ' Accept and reject buttons can appear only for an order the customer has
                        ' not cancelled. A cancelled order gets no action buttons and a red row.
                        If m_objSelectedHeaderRec.m_eCanceledStatus = eNumCanceledStatus.constNotCanceled Then
                            Me.btnRejectOrder.Visible = eFlag
                            Me.btnAcceptOrder.Visible = eFlag
                            Dim dPaid As Decimal = 0

                            If m_objSelectedHeaderRec.m_arrPayments IsNot Nothing Then
                                For Each objMedia As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In m_objSelectedHeaderRec.m_arrPayments
                                    dPaid = dPaid + objMedia.m_dTakings
                                Next
                            End If

                            ' A rejected order, whose accept status is cancelled, stays red with
                            ' no receipt or status button. Any other live order can print a
                            ' receipt and may get a status button.
                            If m_objSelectedHeaderRec.m_eAcceptStatus = SoapApis.WebOrdersReference.eNumAcceptStatus.eCancelled Then
                                objItem.SetRowColour(1, Color.Red)
                            Else
                                Me.btnPrintReceipt.Visible = True
                                objItem.SetRowColour(1, Color.White)
                                ' Maps the current order status to the label for the next step.
                                ' The first four cases are empty, so orders received by the clerk,
                                ' cancelled or returned at the kitchen, or delivered get no status
                                ' button.
                                Select Case m_objSelectedHeaderRec.m_eNumOrderStatus
                                    Case SoapApis.WebOrdersReference.eOrderStatus.eReceivedByClerk
                                    Case SoapApis.WebOrdersReference.eOrderStatus.eCancelledAtKP
                                    Case SoapApis.WebOrdersReference.eOrderStatus.eReturnedFromKP
                                    Case SoapApis.WebOrdersReference.eOrderStatus.eDelivered
                                    Case SoapApis.WebOrdersReference.eOrderStatus.eReadyToSendToKP
                                        Me.btnStatus.Text = "Send To Kitchen"
                                        ' Send To Kitchen is offered only when eFlag is False,
                                        ' that is, once the order is no longer pending or active.
                                        If eFlag = False Then
                                            Me.btnStatus.Visible = True
                                        End If
                                    ' After kitchen printing, the label depends on the order type.
                                    ' btnStatus_OnButtonClick moves eat-at-table orders straight
                                    ' to delivered and other types to ready for collection.
                                    Case SoapApis.WebOrdersReference.eOrderStatus.eSentToKP
                                        Select Case m_objSelectedHeaderRec.m_eNumOrderType
                                            Case SoapApis.WebOrdersReference.eOrderType.ePickUp
                                                Me.btnStatus.Text = "Ready For Collection"
                                                Me.btnStatus.Visible = True
                                            Case SoapApis.WebOrdersReference.eOrderType.eDelivery
                                                Me.btnStatus.Text = "Out For Delivery"
                                                Me.btnStatus.Visible = True
                                            Case SoapApis.WebOrdersReference.eOrderType.eEatAtTable
                                                Me.btnStatus.Text = "Sent To Table"
                                                Me.btnStatus.Visible = True
                                        End Select
                                    ' From ready for collection, the label names the final step,
                                    ' and pressing it leads to the delivered status for every
                                    ' type.
                                    Case SoapApis.WebOrdersReference.eOrderStatus.eReadyForCollection
                                        Select Case m_objSelectedHeaderRec.m_eNumOrderType
                                            Case SoapApis.WebOrdersReference.eOrderType.ePickUp
                                                Me.btnStatus.Text = "Collected"
                                                Me.btnStatus.Visible = True
                                            Case SoapApis.WebOrdersReference.eOrderType.eDelivery
                                                Me.btnStatus.Text = "Delivered"
                                                Me.btnStatus.Visible = True
                                            Case SoapApis.WebOrdersReference.eOrderType.eEatAtTable
                                                Me.btnStatus.Text = "At Table"
                                                Me.btnStatus.Visible = True
                                        End Select
                                End Select
                            End If
                        Else
                            Me.btnRejectOrder.Visible = False
                            Me.btnAcceptOrder.Visible = False
                            Me.btnStatus.Visible = False
                            objItem.SetRowColour(1, Color.Red)
                        End If

                    End If

                End If

            ' In the detail view m_objSelectedHeaderRec is kept as it is and its payments are
            ' summed, but no action button is shown.
            Case eListMode.eDetails
                If m_objSelectedHeaderRec IsNot Nothing Then
                    Dim dPaid As Decimal = 0

                    If m_objSelectedHeaderRec.m_arrPayments IsNot Nothing Then
                        For Each objMedia As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In m_objSelectedHeaderRec.m_arrPayments
                            dPaid = dPaid + objMedia.m_dTakings
                        Next
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' A single click in the order view records the clicked order. If the order has delivery
    ''' instructions and the click landed on the Notes column, it opens them in a modal frmPluNotes.
    ''' The column counter starts at 0, so e.ColSelected is compared as a zero-based position in
    ''' m_arrCols.
    ''' </summary>
    Private Sub RoundedListview1_ItemClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.ItemClicked
        If e.Item Is Nothing Then Exit Sub
        Select Case m_eListMode
            Case eListMode.eWebOrders
                If e.Item.ItemData Is Nothing Then Exit Sub

                m_objSelectedHeaderRec = e.Item.ItemData


                ' Orders without instructions skip the column scan entirely, which matches the
                ' empty Notes cell that UpdateExItem leaves for them.
                If m_objSelectedHeaderRec.m_szDeliveryInstructions IsNot Nothing Then
                    If m_objSelectedHeaderRec.m_szDeliveryInstructions.Length > 0 Then
                        Dim i As Integer = 0
                        For Each objCol As cListCols In m_arrCols
                            If e.ColSelected = i Then
                                If objCol.m_szField.ToLower = "notes" Then
                                    ' The notes form is shown modally and disposed as soon as it
                                    ' closes, and the loop then stops.
                                    Dim objForm As New frmPluNotes(False, gblOptions.objCurrentClerk, False)
                                    objForm.LoadDeliveryInstructions(m_objSelectedHeaderRec)
                                    objForm.ShowDialog()
                                    objForm.Dispose()
                                    Exit For
                                End If
                            End If
                            i = i + 1
                        Next
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Cancel from the list control behaves the same as the form's own cancel.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    ''' <summary>
    ''' Double-click and OK both go through OnItemSel, which opens the detail view.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        OnItemSel(e.Item)
    End Sub

    ''' <summary>
    ''' Switches from the order view to the detail view when the item is not null. In the detail
    ''' view the mode does not change, so double-click and OK do nothing there. The detail view
    ''' draws from m_objSelectedHeaderRec, which OnSelection set when the row was highlighted.
    ''' </summary>
    Private Sub OnItemSel(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        If objItem Is Nothing = False Then
            Dim eNewMode As eListMode = m_eListMode
            Select Case m_eListMode
                Case eListMode.eWebOrders
                    eNewMode = eListMode.eDetails
            End Select

            If eNewMode <> m_eListMode Then
                m_eListMode = eNewMode
                Me.OutPutData()
            End If
        End If

    End Sub

    Private Sub RoundedListview1_OnItemSelChanged(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemSelChanged
        Me.OnSelection(e.Item)
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Me.OnItemSel(e.Item)
    End Sub

    ''' <summary>
    ''' Cancel steps back one level. From details it returns to the order list and redraws it. From
    ''' the order list it releases the web service client and closes the form with a Cancel result.
    ''' </summary>
    Private Sub OnCancel()
        Select Case m_eListMode
            Case eListMode.eWebOrders

                ' Setting the field to Nothing makes a later timer tick skip its fetch in
                ' UpdateOrders.
                If (Me.m_objService IsNot Nothing) Then
                    Me.m_objService.Dispose()
                    Me.m_objService = Nothing
                End If

                Me.CloseForm(Windows.Forms.DialogResult.Cancel)
                Me.Close()

            Case eListMode.eDetails
                m_eListMode = eListMode.eWebOrders
                Me.OutPutData()
        End Select
    End Sub

    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        OnCancel()
    End Sub

#Region "PayForTrans"

    ''' <summary>
    ''' Takes a payment for what is still owed on a web order. The user confirms a value and picks a
    ''' web order media, and the payment is sent to the server. Only after the server accepts it is
    ''' a local transaction built and the media applied. The payment is then appended to the record,
    ''' stored locally, and the selected row is redrawn so Paid updates.
    ''' </summary>
    Private Sub PayForTrans(ByRef objHeaderRec As SoapApis.WebOrdersReference.cWebOrderRec, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice)
        If objHeaderRec IsNot Nothing Then
            Dim dPaid As Decimal = 0
            ' The amount due adds m_dTotalDisc to m_dTotalGross, the same formula used by
            ' UpdateExItem and btnStatus. Example: gross 18.00, discount 2.00 and one payment of
            ' 15.00 give 20.00 - 15.00 = 5.00 outstanding.
            Dim dTotalGross As Decimal = (objHeaderRec.m_dTotalGross + objHeaderRec.m_dTotalDisc)
            If objHeaderRec.m_arrPayments IsNot Nothing Then
                For Each objPayment As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In objHeaderRec.m_arrPayments
                    dPaid = dPaid + objPayment.m_dTakings
                Next
            End If

            Dim dOutStanding As Decimal = 0
            dOutStanding = System.Decimal.Subtract(dTotalGross, dPaid)

            Dim objMedias As New cMedia
            Dim objMedia As cMediaRec
            Dim eEnquiryType As frmEnquiry.eEnquiryType = frmEnquiry.eEnquiryType.eMedias
            ' Scans the cached medias. If at least one is flagged as a web order media, the
            ' enquiry lists web order medias; otherwise the method ends with the No Web Order
            ' Medias message.
            Dim arrMedias As Hashtable = objMedias.GetCache
            If arrMedias IsNot Nothing Then
                For Each objDictEntry As DictionaryEntry In arrMedias
                    objMedia = objDictEntry.Value
                    If (objMedia Is Nothing) = False AndAlso objMedia.WebOrderMedia Then
                        eEnquiryType = frmEnquiry.eEnquiryType.eWebOrderMedias
                        Exit For
                    End If
                Next
            End If

            ' Before any payment is made, the method stops if there is no web order media, nothing
            ' outstanding, a value of zero or less, or a media choice not confirmed with OK.
            If eEnquiryType = frmEnquiry.eEnquiryType.eWebOrderMedias Then
                If dOutStanding > 0 Then

                    ' The entry starts prefilled with the outstanding amount to two decimal
                    ' places. The user may change it, and any value above zero continues.
                    Dim objForm As New frmEntry("Enter Value", cMagCardConfig.eNumCardTypes.eThreeTracks, 5, False, False, String.Empty)
                    Dim dValue As Decimal = 0
                    objForm.DecimalPlaces = 2
                    objForm.SetValue(dOutStanding)
                    objForm.ShowDialog()
                    dValue = objForm.ReturnValue
                    objForm.Dispose()
                    objForm = Nothing
                    If dValue > 0 Then
                        ' The media number is taken only when the enquiry closes with OK.
                        ' Otherwise lOffset stays 0 and no payment is made.
                        Dim objChoice As New frmEnquiry(eEnquiryType, _
                                gblOptions.cThisECR, 0, 0, False, False, Nothing)
                        objChoice.ShowDialog()
                        Dim lOffset As Long = 0
                        If objChoice.DialogResult = Windows.Forms.DialogResult.OK Then
                            lOffset = objChoice.SelectedOffset
                        End If
                        objChoice.Dispose()
                        objChoice = Nothing

                        If lOffset > 0 Then
                            objMedia = objMedias.FindCache(lOffset)
                            'Update To Server

                            If (Me.m_objService IsNot Nothing) Then
                                ' The server is updated first. The local transaction and media
                                ' processing run only when AddPayment returns a result with no
                                ' error flag. A null result reports the client's LastException
                                ' instead.
                                Dim objAddPayMentResult As SoapApis.WebOrdersReference.cAddPaymentResult = Me.m_objService.AddPayment( _
                                            objHeaderRec.m_lCustomerID, _
                                            objHeaderRec.m_lOrderNo, _
                                            lOffset, _
                                            dValue)
                                If objAddPayMentResult IsNot Nothing Then
                                    If objAddPayMentResult.m_objError.m_bError = False Then
                                        'Paid Ok
                                        Dim objTrans As cTransaction
                                        Dim objKey As New PosLinkKeyEventArgs
                                        ' Builds a sale from the web order for the current clerk,
                                        ' and ClearPendingSales is called on it before the media
                                        ' is applied.
                                        objTrans = Me.m_objHandleKeys.MakeTransactionFromWebOrder(objHeaderRec, True, gblOptions.objCurrentClerk, gblOptions.cThisECR, cTransItem.eAddSource.eCRM, gblOptions.szAppPath, cTransaction.eNumTransactionSource.eWebOrders)
                                        If (objTrans Is Nothing) Then
                                            ShowError("Error", EposDatabase.cUsrTxt.Txt("Failed To Make Transaction"))
                                        Else
                                            objTrans.ClearPendingSales()
                                            Dim objRearScreen As CustomControl.frmRearScreen = Nothing
                                            Dim objKeyBoard As CustomControl.KeyboardControl = Nothing

                                            ' Applies the chosen media and value to the built
                                            ' transaction through the engine, passing on the rear
                                            ' display, sales broadcast and CCTV objects the caller
                                            ' supplied.
                                            m_objEngine.ProcessMediaFunction(Nothing, _
                                                    gblOptions.szAppPath, _
                                                    gblOptions.cThisECR, _
                                                    objMedia, _
                                                    dValue, _
                                                    False, _
                                                    String.Empty, _
                                                    cKeyboardWedge.ReaderTypes.eNone, _
                                                    0, _
                                                    False, _
                                                    objTrans, _
                                                    gblOptions.objClerkSecurity, _
                                                    True, _
                                                    gblOptions.objCurrentClerk, _
                                                    objKey, _
                                                    objRearScreen, _
                                                    False, 1, Nothing, Nothing, _
                                                    True, _
                                                    gblOptions.cThisECR.EcrLocation, _
                                                    objKeyBoard, False, _
                                                    objRearDisplay, _
                                                    objSalesBroadcast, _
                                                    objCCTVDevice, _
                                                    False, True, 10, _
                                                    0, String.Empty)

                                            If objTrans Is Nothing Then
                                                ShowError("Paid", "Transaction Paid")
                                            End If

                                            Dim iLen As Integer
                                            If objHeaderRec.m_arrPayments IsNot Nothing Then
                                                iLen = objHeaderRec.m_arrPayments.Length
                                            Else
                                                iLen = 0
                                            End If
                                            ' Grows the payment array by one and fills the new
                                            ' last slot. Example: two existing payments give iLen
                                            ' 2, so ReDim Preserve to upper bound 2 makes three
                                            ' slots and the new payment goes at index 2. With no
                                            ' array, iLen 0 creates a one-element array.
                                            ReDim Preserve objHeaderRec.m_arrPayments(iLen)
                                            objHeaderRec.m_arrPayments(iLen) = New SoapApis.WebOrdersReference.cWebOrderPaymentsRec
                                            objHeaderRec.m_arrPayments(iLen).m_lMediaNo = lOffset
                                            objHeaderRec.m_arrPayments(iLen).m_dTakings = dValue
                                            objHeaderRec.m_arrPayments(iLen).m_szCardNo = ""

                                            ' Records the same payment locally through
                                            ' cWebOrdersPayments.AddPayment, alongside the server
                                            ' call above.
                                            Dim objDet As New cWebOrdersPayments

                                            objDet.AddPayment(objHeaderRec.m_lOrderNo, objHeaderRec.m_lCustomerID, lOffset, dValue)

                                            ' Payments are summed again with the new one included.
                                            ' UpdateExItem repeats the same sum to decide the Paid
                                            ' cell.
                                            dPaid = 0
                                            If objHeaderRec.m_arrPayments IsNot Nothing Then
                                                For Each objMediaRec As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In objHeaderRec.m_arrPayments
                                                    dPaid = dPaid + objMediaRec.m_dTakings
                                                Next
                                            End If

                                            dOutStanding = System.Decimal.Subtract(dTotalGross, dPaid)

                                            ' Redraws the currently selected row from the updated
                                            ' record.
                                            Dim objItem As RoundedListview.RoundedListViewItem = Me.RoundedListview1.SelectedItem
                                            If (objItem Is Nothing) = False Then
                                                Me.UpdateExItem(objHeaderRec, objItem)
                                            End If

                                            RoundedListview1.SafeInvalidate()
                                        End If
                                    Else
                                        'Error
                                        ShowError("Error", objAddPayMentResult.m_objError.m_szError)
                                    End If
                                Else
                                    ShowError("Error", Me.m_objService.LastException)
                                End If
                            End If

                        End If
                    End If
                Else
                    ' Reached when payments already cover gross plus discount, so no entry is
                    ' offered.
                    ShowError(EposDatabase.cUsrTxt.Txt("Error"), EposDatabase.cUsrTxt.Txt("Transaction Is Paid"))
                End If
            Else
                ' Reached when no cached media is flagged as a web order media.
                ShowError(EposDatabase.cUsrTxt.Txt("Error"), EposDatabase.cUsrTxt.Txt("No Web Order Medias"))
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Adds a quantity and value to this terminal's report totals record for the given report type
    ''' and offsets. It creates the record when none exists and returns a copy read before saving.
    ''' Levels 1 to 4 each receive the same amounts, and index 0 of each five-slot array stays
    ''' unused. Example: existing RepQuantityL2 of 3 and RepValueL2 of 12.5, with dQty 2 and dValue
    ''' 5, become 5 and 17.5.
    ''' </summary>
    Private Function UpdateSalesTotals(ByVal eReportType As cReportTotals.eNumReports, _
            ByVal lOffset1 As Long, _
            ByVal lOffset2 As Long, _
            ByVal dQty As Double, _
            ByVal dValue As Double) As cReportTotals.cReportTotalsDatabaseRec

        Dim objReportTotals As New cReportTotals
        Dim arrTotals(4) As Double
        Dim arrStockTotals(4) As Double
        Dim arrCostTotals(4) As Double
        Dim i As Integer

        ' Find matches the terminal, the report type, both offsets and a third offset of 0. An
        ' existing record is opened for editing and its four levels loaded, so the new amounts add
        ' to them.
        If objReportTotals.Find(gblOptions.cThisECR.EcrNo, eReportType, lOffset1, lOffset2, 0) Then
            objReportTotals.Edit()
            i = 1
            Do
                arrTotals(i) = objReportTotals.DoubleValue("RepQuantityL" & i)
                arrStockTotals(i) = objReportTotals.DoubleValue("RepStockQuantityL" & i)
                arrCostTotals(i) = objReportTotals.DoubleValue("RepValueL" & i)
                i = i + 1
            Loop Until i = 5
        Else
            ' A new record gets its key fields set, and the arrays are still zero, so the loop
            ' below writes dQty and dValue as the first amounts.
            objReportTotals.AddNew()
            objReportTotals.SetFields("TerminalNo", gblOptions.cThisECR.EcrNo)
            objReportTotals.SetFields("ReportType", eReportType)
            objReportTotals.SetFields("ReportOffset", lOffset1)
            objReportTotals.SetFields("SubReportOffset", lOffset2)
            objReportTotals.SetFields("SubReportOffset2", 0)
        End If

        ' Runs with i from 1 to 4 and stops before 5, the last index the five-slot arrays allow.
        i = 1
        Do
            arrTotals(i) += dQty
            arrStockTotals(i) += dQty
            arrCostTotals(i) += dValue
            objReportTotals.SetFields("RepQuantityL" & i, arrTotals(i))
            objReportTotals.SetFields("RepStockQuantityL" & i, arrStockTotals(i))
            objReportTotals.SetFields("RepValueL" & i, arrCostTotals(i))
            i = i + 1
        Loop Until i = 5

        ' The return record is filled from the open record before Update and Close, so it carries
        ' the new totals.
        Dim objRet As New cReportTotals.cReportTotalsDatabaseRec

        objRet.initFromDataBase(objReportTotals)

        objReportTotals.Update()
        objReportTotals.Close()

        Return objRet
    End Function

    ''' <summary>
    ''' Writes one order's cells into a list row, one cell per m_arrCols entry in order, then sets
    ''' the row colour, ItemData and ItemData2. Every list path uses it, for new rows and for
    ''' refreshing an existing row in place, so a change to what a column shows belongs here.
    ''' </summary>
    Private Sub UpdateExItem(ByVal objHeaderRec As SoapApis.WebOrdersReference.cWebOrderRec, ByRef exItem As CustomControl.RoundedListview.RoundedListViewItem)

        If objHeaderRec IsNot Nothing Then
            Dim dPaid As Decimal = 0
            ' Paid reads Yes when payments reach gross plus discount. Example: gross 9.50,
            ' discount 0.50 and payments of 6.00 and 4.00 total 10.00, so the cell reads Yes; with
            ' only the 6.00 payment it reads No.
            Dim dTotalGross As Decimal = (objHeaderRec.m_dTotalGross + objHeaderRec.m_dTotalDisc)
            If objHeaderRec.m_arrPayments IsNot Nothing Then
                For Each objMedia As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In objHeaderRec.m_arrPayments
                    dPaid = dPaid + objMedia.m_dTakings
                Next
            End If

            ' Column numbers start at 1 and advance for every column, including ones no case
            ' handles, so i stays aligned with the AddCol numbering in OutPutData.
            Dim i As Integer = 1

            For Each objCol As cListCols In m_arrCols

                ' Fields are compared in lower case, so the casing of m_szField in the constructor
                ' does not matter.
                Dim szFieldName As String = objCol.m_szField.ToLower

                Select Case szFieldName
                    ' Shows the display order number when one is set, otherwise the numeric order
                    ' number as text.
                    Case "orderno"
                        Dim szOrderNo As String = objHeaderRec.m_lOrderNo
                        If (objHeaderRec.m_szDisplayOrderNo Is Nothing) = False Then
                            If objHeaderRec.m_szDisplayOrderNo.Length > 0 Then
                                szOrderNo = objHeaderRec.m_szDisplayOrderNo
                            End If
                        End If
                        exItem.SetItem(i, 1, CType(szOrderNo, Object))

                    Case "name"
                        exItem.SetItem(i, 1, CType(objHeaderRec.m_szName, Object))

                    Case "phone"
                        exItem.SetItem(i, 1, CType(objHeaderRec.m_szPhone, Object))

                    Case "time"
                        exItem.SetItem(i, 1, CType(objHeaderRec.m_szDelTimeFrom, Object))

                    Case "type"
                        exItem.SetItem(i, 1, CType(cWebOrdersAPI.FormatType(objHeaderRec.m_eNumOrderType), Object))

                    Case "paid"
                        If dPaid >= dTotalGross Then
                            exItem.SetItem(i, 1, CType("Yes", Object))
                        Else
                            exItem.SetItem(i, 1, CType("No", Object))
                        End If

                    ' Builds the status text from the order status for pick-up, delivery and
                    ' eat-at-table orders, with other types starting from an empty string, and
                    ' then appends the acceptance state. Pending and active add Pending Confirm,
                    ' and a cancelled accept status adds Rejected. An order the customer cancelled
                    ' shows Order Cancelled whatever its other states.
                    Case "status"
                        Dim szTextStatus As String = String.Empty
                        If objHeaderRec.m_eCanceledStatus = eNumCanceledStatus.constNotCanceled Then
                            Select Case objHeaderRec.m_eNumOrderType
                                Case SoapApis.WebOrdersReference.eOrderType.ePickUp
                                    szTextStatus = cWebOrdersAPI.FormatStatus(objHeaderRec.m_eNumOrderStatus, objHeaderRec.m_eNumOrderType)
                                Case SoapApis.WebOrdersReference.eOrderType.eDelivery
                                    szTextStatus = cWebOrdersAPI.FormatStatus(objHeaderRec.m_eNumOrderStatus, objHeaderRec.m_eNumOrderType)
                                Case SoapApis.WebOrdersReference.eOrderType.eEatAtTable
                                    szTextStatus = cWebOrdersAPI.FormatStatus(objHeaderRec.m_eNumOrderStatus, objHeaderRec.m_eNumOrderType)
                            End Select
                            Select Case objHeaderRec.m_eAcceptStatus
                                Case SoapApis.WebOrdersReference.eNumAcceptStatus.ePending
                                    szTextStatus = szTextStatus & " Pending Confirm"
                                Case SoapApis.WebOrdersReference.eNumAcceptStatus.eActive
                                    szTextStatus = szTextStatus & " Pending Confirm"
                                Case SoapApis.WebOrdersReference.eNumAcceptStatus.eCancelled
                                    szTextStatus = szTextStatus & " Rejected"
                                Case SoapApis.WebOrdersReference.eNumAcceptStatus.eCollected
                            End Select
                        Else
                            szTextStatus = "Order Cancelled"
                        End If
                        exItem.SetItem(i, 1, CType(szTextStatus, Object))

                    Case "ref"
                        exItem.SetItem(i, 1, objHeaderRec.m_szRef)
                    ' Print countdown. Orders still pending or active show 00:00, and so does any
                    ' order not ready to send to the kitchen. An order ready to send shows hours
                    ' and minutes until the time from CalcCookingMins. Example: a print time of
                    ' 18:45 at 18:10 gives 00:35, and a time already passed gives 00:00.
                    Case "printtime"
                        Dim bReady As Boolean = False
                        Select Case objHeaderRec.m_eAcceptStatus
                            Case eNumAcceptStatus.ePending
                                bReady = True
                            Case eNumAcceptStatus.eActive
                                bReady = True
                            Case eNumAcceptStatus.eCancelled
                            Case eNumAcceptStatus.eCollected
                        End Select
                        If bReady = True Then
                            exItem.SetItem(i, 1, "00:00")
                        Else
                            If objHeaderRec.m_eNumOrderStatus = eOrderStatus.eReadyToSendToKP Then
                                Dim dtRet As Date = cWebOrdersAPI.CalcCookingMins(objHeaderRec).m_dtTime
                                Dim dtFrom As Date = System.DateTime.Now
                                Dim ds As TimeSpan = dtRet - dtFrom

                                If ds.TotalHours > 0 Then
                                    exItem.SetItem(i, 1, ds.Hours.ToString.PadLeft(2, "0"c) & ":" & ds.Minutes.ToString.PadLeft(2, "0"c))
                                Else
                                    exItem.SetItem(i, 1, "00:00")
                                End If
                            Else
                                exItem.SetItem(i, 1, "00:00")
                            End If
                        End If
                    ' The icon appears only for non-empty delivery instructions. The click handler
                    ' applies the same test before opening them.
                    Case "notes"
                        If objHeaderRec.m_szDeliveryInstructions IsNot Nothing Then
                            If objHeaderRec.m_szDeliveryInstructions.Length > 0 Then
                                exItem.SetItem(i, 1, My.Resources.Info_icon)
                            End If
                        End If
                End Select
                i = i + 1
            Next

            ' Red marks an order the customer cancelled or the store rejected. OnSelection applies
            ' the same colours when a row is highlighted.
            If objHeaderRec.m_eCanceledStatus = eNumCanceledStatus.constNotCanceled Then
                If objHeaderRec.m_eAcceptStatus = eNumAcceptStatus.eCancelled Then
                    exItem.SetRowColour(1, Color.Red)
                Else
                    exItem.SetRowColour(1, Color.White)
                End If
            Else
                exItem.SetRowColour(1, Color.Red)
            End If

            ' ItemData carries the record that every button handler reads back. ItemData2 holds
            ' the order number that OutPutData uses to reselect the row after a rebuild.
            exItem.ItemData = objHeaderRec
            exItem.ItemData2 = objHeaderRec.m_lOrderNo
        End If
    End Sub

    ''' <summary>
    ''' Reads or sets the selected row through the list control.
    ''' </summary>
    Public Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem
        End Get
        Set(ByVal Value As CustomControl.RoundedListview.RoundedListViewItem)
            RoundedListview1.SelectItemFromItem(Value)
        End Set
    End Property

    ''' <summary>
    ''' Switches the listed day, retitles the form for it and redraws the list.
    ''' </summary>
    Private Sub LoadRecords(ByVal dtDate As Date)
        m_dtDate = dtDate
        Me.Title = EposDatabase.cUsrTxt.Txt("Web Orders For " & EposDatabase.cUtilities.FormatDateString(dtDate, False, "/"))
        OutPutData()
    End Sub

    ''' <summary>
    ''' Timer refresh for the order view. It fetches the day's orders again, updates rows whose
    ''' order number is already listed and appends rows for new ones. Unlike OutPutData, it never
    ''' removes rows and does not apply m_bShowAll or the customer-cancelled test; it skips only
    ''' delivered orders and those outside the seating filter. Any exception is caught and ignored,
    ''' so a failed poll leaves the list as it was.
    ''' </summary>
    Private Sub UpdateOrders()
        Try
            ' Nothing is polled in the detail view, so the lines on screen are not replaced.
            If (m_eListMode = eListMode.eWebOrders) Then
                Dim iCount As Integer = 0

                Dim objResult As SoapApis.WebOrdersReference.cGetWebOrdersResult = Nothing

                If (Me.m_objService IsNot Nothing) Then
                    objResult = Me.m_objService.GetWebOrders(m_dtDate, 0, m_ePollType, SoapApis.WebOrdersReference.eOrderStatus.eReadyToSendToKP, -1, True, True)
                End If


                If objResult IsNot Nothing Then
                    ' New seating areas from each poll are merged into the filter combo.
                    Me.InitSeatAreaCombo(objResult)
                    If objResult.m_arrRecs IsNot Nothing Then
                        For Each objRec As SoapApis.WebOrdersReference.cWebOrderRec In objResult.m_arrRecs
                            If objRec IsNot Nothing Then
                                Dim bAdd As Boolean = False
                                ' The seating filter works as in OutPutData: 0 admits every area,
                                ' and any other value admits only that area.
                                If m_iCurrentSeatingArea > 0 Then
                                    If objRec.m_iSeatingArea = m_iCurrentSeatingArea Then
                                        bAdd = True
                                    End If
                                Else
                                    bAdd = True
                                End If
                                If (bAdd AndAlso objRec.m_eNumOrderStatus <> eOrderStatus.eDelivered) Then
                                    'Find Item
                                    Dim objPrevListItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
                                    Dim bNew As Boolean = False
                                    ' Searches the shown rows one by one for the same order
                                    ' number. A match is refreshed in place, so it keeps its
                                    ' position and selection.
                                    For Each objTestListItem As CustomControl.RoundedListview.RoundedListViewItem In Me.RoundedListview1.Items
                                        Dim objRecTest As SoapApis.WebOrdersReference.cWebOrderRec = CType(objTestListItem.ItemData, SoapApis.WebOrdersReference.cWebOrderRec)
                                        If (objRecTest Is Nothing) = False AndAlso objRecTest.m_lOrderNo = objRec.m_lOrderNo Then
                                            objPrevListItem = objTestListItem
                                            Exit For
                                        End If
                                    Next
                                    If objPrevListItem Is Nothing Then
                                        bNew = True
                                        objPrevListItem = New CustomControl.RoundedListview.RoundedListViewItem
                                    End If
                                    Me.UpdateExItem(objRec, objPrevListItem)
                                    ' A matched row is already in the list, so only a newly built
                                    ' row is added.
                                    If bNew Then
                                        iCount = iCount + 1
                                        Me.RoundedListview1.AddItem(objPrevListItem)
                                    End If

                                End If
                            End If
                        Next
                    End If
                End If
                Me.RoundedListview1.SafeInvalidate()


            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the list and its columns, then redraws for the current mode. In the order view it
    ''' fetches the day's orders, widens the order column if needed, adds the rows that pass the
    ''' filters and restores the previous selection. In the detail view it lists the selected
    ''' order's lines, adjustments and payments.
    ''' </summary>
    Private Sub OutPutData()
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
        RoundedListview1.ClearItems()
        RoundedListview1.ClearCols()

        Select Case m_eListMode
            Case eListMode.eWebOrders
                lblAddress.Visible = False
                comDatePicker.Visible = True

                RoundedListview1.ResizeColNo = 2
                lblKPTime.Visible = False

                Me.Title = EposDatabase.cUsrTxt.Txt("Web Orders For " & EposDatabase.cUtilities.FormatDateString(m_dtDate, False, "/"))

                ' Columns are numbered from 1 in m_arrCols order, and UpdateExItem relies on the
                ' same numbering.
                Dim iCol As Integer = 1


                For Each objCol As cListCols In m_arrCols
                    RoundedListview1.AddCol(iCol, 1, objCol.m_szChars, objCol.m_eStringAlign, objCol.m_szTitle)
                    iCol = iCol + 1
                Next
                RoundedListview1.ShowHeaders = True

                Me.btnRejectOrder.Visible = False
                Me.btnAcceptOrder.Visible = False

                ' Fetches the chosen day with this form's poll type, using the same arguments as
                ' UpdateOrders.
                Dim ObjList As SoapApis.WebOrdersReference.cGetWebOrdersResult = Nothing

                If (Me.m_objService IsNot Nothing) Then
                    ObjList = Me.m_objService.GetWebOrders(m_dtDate, _
                                    0, _
                                    Me.m_ePollType, _
                                    SoapApis.WebOrdersReference.eOrderStatus.eReadyToSendToKP, _
                                    -1, True, True)
                End If

                If ObjList IsNot Nothing Then
                    InitSeatAreaCombo(ObjList)
                    ' The first pass finds the longest order number text, using the display number
                    ' when one is set. If that length exceeds 5 it is passed to ResizeCol for
                    ' column 1. Example: a longest display number of 10 characters resizes column
                    ' 1 to 10.
                    Dim iFieldSize As Integer = 0
                    If ObjList.m_arrRecs IsNot Nothing Then
                        For Each objRec As SoapApis.WebOrdersReference.cWebOrderRec In ObjList.m_arrRecs
                            If (objRec Is Nothing) = False Then
                                Dim szOrderNo As String = objRec.m_lOrderNo
                                If (objRec.m_szDisplayOrderNo Is Nothing) = False AndAlso (objRec.m_szDisplayOrderNo.Length > 0) Then
                                    szOrderNo = objRec.m_szDisplayOrderNo
                                End If
                                If szOrderNo.Length > iFieldSize Then
                                    iFieldSize = szOrderNo.Length
                                End If
                            End If
                        Next
                    End If
                    If iFieldSize > 5 Then
                        RoundedListview1.ResizeCol(1, iFieldSize)
                    End If
                    If ObjList.m_arrRecs IsNot Nothing Then
                        For Each objRec As SoapApis.WebOrdersReference.cWebOrderRec In ObjList.m_arrRecs
                            If (objRec Is Nothing) = False Then
                                Dim bAdd As Boolean = False
                                ' Without Show All, delivered and customer-cancelled orders are
                                ' left out. The seating area filter applies in both cases, with 0
                                ' admitting every area.
                                If m_bShowAll Then
                                    bAdd = True
                                Else
                                    If (objRec.m_eNumOrderStatus <> eOrderStatus.eDelivered) AndAlso (objRec.m_eCanceledStatus = eNumCanceledStatus.constNotCanceled) Then
                                        bAdd = True
                                    End If
                                End If
                                If bAdd AndAlso m_iCurrentSeatingArea > 0 Then
                                    If objRec.m_iSeatingArea <> m_iCurrentSeatingArea Then
                                        bAdd = False
                                    End If
                                End If

                                If bAdd Then
                                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                                    Me.UpdateExItem(objRec, objItem)
                                    RoundedListview1.AddItem(objItem)
                                End If

                            End If
                        Next
                    End If
                End If

                ' Reselects the previously chosen order by its number without scrolling, then runs
                ' OnSelection so the buttons match it. If nothing ends up selected, the accept and
                ' reject buttons stay hidden as set above.
                If (Me.m_objSelectedHeaderRec Is Nothing) = False Then
                    Me.RoundedListview1.SelectItemFromItemData2NoScroll(Me.m_objSelectedHeaderRec.m_lOrderNo)
                End If

                Dim objCurItem As CustomControl.RoundedListview.RoundedListViewItem = Me.RoundedListview1.SelectedItem
                If (objCurItem Is Nothing) = False Then
                    Me.OnSelection(objCurItem)
                End If
                Me.RoundedListview1.SafeInvalidate()

            ' The detail view hides every action button and the date picker and shows the delivery
            ' address.
            Case eListMode.eDetails
                Me.btnStatus.Visible = False
                lblAddress.Visible = True
                Me.btnRejectOrder.Visible = False
                Me.btnAcceptOrder.Visible = False
                Me.btnPrintReceipt.Visible = False
                comDatePicker.Visible = False
                Me.btnSendToKitchen.Visible = False

                If (m_objSelectedHeaderRec Is Nothing) = False Then
                    If (Me.m_objSelectedHeaderRec Is Nothing) = False Then
                        lblAddress.Text = cUtilities.FormatAddress( _
                                    m_objSelectedHeaderRec.m_szAddress1, _
                                    m_objSelectedHeaderRec.m_szAddress2, _
                                    m_objSelectedHeaderRec.m_szAddress3, _
                                    m_objSelectedHeaderRec.m_szAddress4, _
                                    m_objSelectedHeaderRec.m_szPostCode)
                    End If
                    ' Nothing below is drawn when the order has no detail lines, so an order with
                    ' only adjustments or payments shows an empty list.
                    If m_objSelectedHeaderRec.m_arrDetails IsNot Nothing Then
                        ' KP Print Time shows the time from CalcCookingMins, the same time the
                        ' Print column counts down to.
                        Dim objCalcCookingResult As cWebOrdersAPI.cCalcCookingMinsResult = cWebOrdersAPI.CalcCookingMins(m_objSelectedHeaderRec)
                        lblKPTime.Visible = True
                        lblKPTime.Text = "KP Print Time: " & cUtilities.FormatTime(objCalcCookingResult.m_dtTime, False)
                        RoundedListview1.AddCol(1, 1, "XXXX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Qty"))
                        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Description"))
                        RoundedListview1.AddCol(3, 1, "9999.99x", StringAlignment.Near, EposDatabase.cUsrTxt.Txt("Value"))
                        RoundedListview1.ShowHeaders = True
                        Title = EposDatabase.cUsrTxt.Txt("Customer Transaction #1", m_objSelectedHeaderRec.m_szName)

                        'Order The Items Top Level First
                        Dim arrTopLevel As New ArrayList
                        ' Lines are split by m_lLinkedLineNum. 0 marks a main item, and any other
                        ' value points at the m_lLineNum of the item the line belongs to.
                        Dim arrLowerLevel As New ArrayList

                        If m_objSelectedHeaderRec.m_arrDetails IsNot Nothing Then
                            For Each objDet As SoapApis.WebOrdersReference.cWebOrderDetailRec In m_objSelectedHeaderRec.m_arrDetails
                                If (objDet Is Nothing) = False Then
                                    If objDet.m_lLinkedLineNum = 0 Then
                                        arrTopLevel.Add(objDet)
                                    Else
                                        arrLowerLevel.Add(objDet)
                                    End If
                                End If
                            Next
                        End If

                        If (arrTopLevel Is Nothing) = False Then
                            For Each objDet As SoapApis.WebOrdersReference.cWebOrderDetailRec In arrTopLevel
                                If (objDet Is Nothing) = False Then
                                    OutPutDetailItem(objDet)
                                    'Get Addons
                                    For Each objDet2 As SoapApis.WebOrdersReference.cWebOrderDetailRec In arrLowerLevel
                                        If (objDet2 Is Nothing) = False AndAlso objDet2.m_lLinkedLineNum = objDet.m_lLineNum Then
                                            OutPutDetailItem(objDet2)
                                        End If
                                    Next
                                End If
                            Next
                        End If

                        ' Adjustments and payments follow the items, each with quantity 1. An
                        ' adjustment without its own description uses the cached adjustment's
                        ' text, or Adjustment and its number when none is cached.
                        If m_objSelectedHeaderRec.m_arrAdjustments IsNot Nothing Then
                            For Each objDetail As SoapApis.WebOrdersReference.cWebOrderAdjustmentRec In m_objSelectedHeaderRec.m_arrAdjustments
                                If (objDetail Is Nothing) = False Then
                                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                                    objItem.SetItem(1, 1, CType(1, Object))

                                    If EposDatabase.cUtilities.IsNullOrEmpty(objDetail.m_szDescription) Then
                                        Dim objAdjItem As EposDatabase.cAdjustmentsItem = (New EposDatabase.cAdjustments).FindCache(objDetail.m_lAdjustmentNo)

                                        If (objAdjItem Is Nothing) = False Then
                                            objItem.SetItem(2, 1, objAdjItem.Description(True))
                                        Else
                                            objItem.SetItem(2, 1, "Adjustment " & objDetail.m_lAdjustmentNo)
                                        End If
                                    Else
                                        objItem.SetItem(2, 1, objDetail.m_szDescription)
                                    End If

                                    objItem.SetItem(3, 1, EposDatabase.cUtilities.FormatVal(objDetail.m_dTotalValue))
                                    objItem.ItemData = objDetail
                                    Me.RoundedListview1.AddItem(objItem)
                                End If
                            Next
                        End If

                        ' A payment whose media is not in the cache still gets a row, using a new
                        ' cMediaRec that carries only the media number.
                        If m_objSelectedHeaderRec.m_arrPayments IsNot Nothing Then
                            Dim objMedia As cMediaRec
                            Dim objMedias As New cMedia
                            For Each MediaPay As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In m_objSelectedHeaderRec.m_arrPayments
                                If (MediaPay Is Nothing) = False Then
                                    objMedia = objMedias.FindCache(MediaPay.m_lMediaNo)
                                    If (objMedia Is Nothing) Then
                                        objMedia = New cMediaRec
                                        objMedia.m_lMediaNo = MediaPay.m_lMediaNo
                                    End If

                                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                                    objItem.SetItem(1, 1, CType(1, Object))
                                    objItem.SetItem(2, 1, objMedia.Description)
                                    objItem.SetItem(3, 1, cUtilities.FormatVal(MediaPay.m_dTakings))
                                    objItem.ItemData = MediaPay
                                    Me.RoundedListview1.AddItem(objItem)
                                End If
                            Next

                        End If
                        Me.RoundedListview1.SafeInvalidate()

                    End If

                End If
        End Select


    End Sub

    ''' <summary>
    ''' Adds one detail row with quantity, description and gross value. An empty description falls
    ''' back to the cached PLU description, then to PLU and its number. Linked lines are indented by
    ''' two spaces so add-ons sit under their main item.
    ''' </summary>
    Private Sub OutPutDetailItem(ByVal objTransDetail As SoapApis.WebOrdersReference.cWebOrderDetailRec)
        Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
        objItem.ItemData = objTransDetail
        objItem.SetItem(1, 1, CType(objTransDetail.m_dQty, Object))
        Dim szText As String = objTransDetail.m_szDescription
        If EposDatabase.cUtilities.IsNullOrEmpty(szText) Then
            Dim objPLU As cPluRec = New EposDatabase.cPlu().FindCache(objTransDetail.m_lPluNo)
            If (objPLU Is Nothing) = False Then
                szText = objPLU.Description
            Else
                szText = "PLU " & objTransDetail.m_lPluNo
            End If
        End If
        If objTransDetail.m_lLinkedLineNum > 0 Then
            szText = "  " & szText
        End If
        objItem.SetItem(2, 1, CType(szText, Object))
        objItem.SetItem(3, 1, cUtilities.FormatVal(objTransDetail.m_dGross))
        objItem.ItemData = objTransDetail
        Me.RoundedListview1.AddItem(objItem)
    End Sub

#Region "btnStatus"
    ''' <summary>
    ''' Advances the selected order one step and records it. An order ready to send goes to the
    ''' kitchen, but only once a till has polled it and the send succeeds. Sent to kitchen becomes
    ''' delivered for eat-at-table orders and ready for collection otherwise, and ready for
    ''' collection becomes delivered. Nothing is recorded when the computed status equals the
    ''' original.
    ''' </summary>
    Private Sub btnStatus_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStatus.OnButtonClick
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = Me.RoundedListview1.SelectedItem
        If (objItem Is Nothing) = False Then
            Dim objRec As SoapApis.WebOrdersReference.cWebOrderRec = objItem.ItemData

            If (objRec Is Nothing) = False Then
                Dim eNewStatus As SoapApis.WebOrdersReference.eOrderStatus = objRec.m_eNumOrderStatus
                Dim eOrigStatus As SoapApis.WebOrdersReference.eOrderStatus = objRec.m_eNumOrderStatus
                Dim objResult As SoapApis.WebOrdersReference.cUpdateTotalsResult = Nothing
                Select Case objRec.m_eNumOrderStatus
                    Case SoapApis.WebOrdersReference.eOrderStatus.eReadyToSendToKP
                        ' m_iTillNoPolled above 0 shows that a till has picked up the order.
                        ' Without that, the kitchen send is refused.
                        If objRec.m_iTillNoPolled > 0 Then
                            Dim objResult2 As cSendWebOrderToKPResult = m_objEngine.SendWebOrderToKP(objRec, "frmWebOrders.btnStatus.OnButtonClick", gblOptions.objCurrentClerk, False)
                            If objResult2.m_bError = False Then
                                eNewStatus = SoapApis.WebOrdersReference.eOrderStatus.eSentToKP
                            Else
                                ShowError("Error", objResult2.m_szError)
                            End If
                        Else
                            ShowError("Error", "Order Not Yet Polled")
                        End If

                    Case SoapApis.WebOrdersReference.eOrderStatus.eSentToKP
                        If objRec.m_eNumOrderType = SoapApis.WebOrdersReference.eOrderType.eEatAtTable Then
                            eNewStatus = SoapApis.WebOrdersReference.eOrderStatus.eDelivered
                        Else
                            eNewStatus = SoapApis.WebOrdersReference.eOrderStatus.eReadyForCollection
                        End If
                    Case eOrderStatus.eReadyForCollection
                        eNewStatus = SoapApis.WebOrdersReference.eOrderStatus.eDelivered
                End Select

                If eNewStatus <> eOrigStatus Then

                    Select Case eNewStatus
                        ' The kitchen send itself happened above. This case refreshes the row and
                        ' hides the button. If a different till polled the order, it also tells
                        ' that till over TCP through RemoteSetWebOrderStatus. A failed connection
                        ' passes without a message, while a failed call or an unknown terminal
                        ' shows an error.
                        Case SoapApis.WebOrdersReference.eOrderStatus.eSentToKP
                            Me.UpdateExItem(objRec, objItem)
                            Me.btnStatus.Visible = False
                            RoundedListview1.SafeInvalidate()
                            If objRec.m_iTillNoPolled <> gblOptions.cThisECR.EcrNo Then
                                Dim objDestPOS As cECRRec = New cIRCFile().FindCache(objRec.m_iTillNoPolled)
                                If objDestPOS IsNot Nothing Then
                                    Dim objClient As New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                                    If objClient.Connect(objDestPOS, 16000) Then
                                        If objClient.RemoteSetWebOrderStatus(objRec.m_iTillNoPolled, objRec.m_eNumOrderStatus, objRec.m_lCustomerID, objRec.m_lOrderNo) = False Then
                                            ShowError("Error", "Failed To Set RemoteSetWebOrderStatus")
                                        End If
                                    End If
                                    objClient.Disconnect()
                                Else
                                    ShowError("Error", "Failed To Find Terminal " & objRec.m_iTillNoPolled)
                                End If
                            End If
                        ' The status is changed through the engine. The accept status becomes
                        ' collected only when the reply says so, and the outstanding count drops
                        ' by one only on a reply without an error.
                        Case SoapApis.WebOrdersReference.eOrderStatus.eReadyForCollection
                            If (Me.m_objHandleKeys Is Nothing) = False Then
                                objResult = Me.m_objHandleKeys.UpdateWebOrderStatus(objRec, eOrderStatus.eReadyForCollection, False)
                            End If
                            If (objResult Is Nothing) = False Then
                                If (objResult.m_objError.m_bError) = False Then
                                    If objResult.m_eNumAcceptStatus = eNumAcceptStatus.eCollected Then
                                        objRec.m_eAcceptStatus = eNumAcceptStatus.eCollected
                                    End If
                                    Me.m_iWebOrdersQty = Me.m_iWebOrdersQty - 1
                                    Me.UpdateExItem(objRec, objItem)
                                    Me.btnStatus.Visible = False
                                    RoundedListview1.SafeInvalidate()
                                End If
                            End If
                        ' Delivery first takes any outstanding payment through PayForTrans, which
                        ' appends to the record's payments when a payment succeeds, and then sums
                        ' the payments again from the record.
                        Case SoapApis.WebOrdersReference.eOrderStatus.eDelivered
                            Dim dPaid As Decimal = 0
                            ' The amount due is gross plus discount, as in PayForTrans.
                            Dim dTotalGross As Decimal = (objRec.m_dTotalGross + objRec.m_dTotalDisc)

                            dPaid = 0
                            If objRec.m_arrPayments IsNot Nothing Then
                                For Each objMedia As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In objRec.m_arrPayments
                                    dPaid = dPaid + objMedia.m_dTakings
                                Next
                            End If

                            ' Only an order with an outstanding amount above zero goes to
                            ' PayForTrans; an overpaid order needs no further payment.
                            If System.Decimal.Subtract(dTotalGross, dPaid) > 0 Then
                                'Pay Outstanding
                                Me.PayForTrans(objRec, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, _
                                        gblOptions.objCCTVDevice)
                            End If

                            ' This second sum includes whatever PayForTrans appended, so a
                            ' completed payment lets delivery be recorded in the same click.
                            dPaid = 0
                            If objRec.m_arrPayments IsNot Nothing Then
                                For Each objMedia As SoapApis.WebOrdersReference.cWebOrderPaymentsRec In objRec.m_arrPayments
                                    dPaid = dPaid + objMedia.m_dTakings
                                Next
                            End If

                            ' Delivery is recorded only when payments cover the amount
                            ' due. A part payment, or a payment step the user cancels, leaves the
                            ' order in eReadyForCollection or eSentToKP, so the status button
                            ' stays available.
                            If System.Decimal.Subtract(dTotalGross, dPaid) <= 0 Then
                                ' A null m_objHandleKeys leaves objResult as Nothing, so the
                                ' status stays unchanged and the count is not reduced.
                                If (Me.m_objHandleKeys Is Nothing) = False Then
                                    objResult = Me.m_objHandleKeys.UpdateWebOrderStatus(objRec, eOrderStatus.eDelivered, False)
                                End If

                                If (objResult Is Nothing) = False AndAlso (objResult.m_objError.m_bError = False) Then
                                    If objResult.m_eNumAcceptStatus = eNumAcceptStatus.eCollected Then
                                        objRec.m_eAcceptStatus = eNumAcceptStatus.eCollected
                                    End If
                                    Me.m_iWebOrdersQty = Me.m_iWebOrdersQty - 1
                                    Dim eSetStatus As eOrderStatus = objRec.m_eNumOrderStatus
                                    Me.UpdateExItem(objRec, objItem)
                                    Me.btnStatus.Visible = False
                                    RoundedListview1.SafeInvalidate()
                                End If
                            End If

                    End Select

                End If
            End If
            ' Runs whether or not anything changed, so the buttons are recomputed after an error
            ' too.
            Me.OnSelection(objItem)

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Outstanding web order count after this form's changes, for the caller to read once the form
    ''' closes.
    ''' </summary>
    Public ReadOnly Property WebOrdersQty() As Integer
        Get
            Return m_iWebOrdersQty
        End Get
    End Property

    ''' <summary>
    ''' Shows a modal message box with OK or with OK and Cancel. It closes itself after iTimeOut
    ''' with eDefaultButton chosen and returns the button picked by the user or by the timeout.
    ''' </summary>
    Private Function ShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, _
            ByVal iTimeOut As Integer, _
            ByVal bOkOnly As Boolean, _
            ByVal eDefaultButton As frmPopupBase.eButtonSelected) As frmPopupBase.eButtonSelected

        Dim objFrm As New frmMsgBox(szTitle, szMessage)

        If bOkOnly Then
            objFrm.initOK()
        Else
            objFrm.initOKCancel()
        End If

        objFrm.SetAutoCloseTimeOut(iTimeOut, eDefaultButton)
        objFrm.TopMost = True
        objFrm.StartPosition = FormStartPosition.CenterParent
        objFrm.ShowDialog(Me)

        ShowMsgBox = objFrm.ButtonSelected

        objFrm.Dispose()
        objFrm = Nothing
    End Function

    ''' <summary>
    ''' Reloads the list for the day picked in a calendar control.
    ''' </summary>
    Private Sub CalendarControl1_OnChangeDay(ByVal sender As Object, ByVal e As CustomControl.CalendarControl.CalanderControlEventArgs)
        LoadRecords(e.DateSelected)
    End Sub

    ''' <summary>
    ''' Each picker entry carries its date in ItemData, set when the constructor filled the picker.
    ''' </summary>
    Private Sub ComboBoxEx21_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comDatePicker.SelectedIndexChanged
        Dim objItem As ComboBoxExItem = comDatePicker.SelectedItem
        Me.LoadRecords(objItem.ItemData)
    End Sub

    ''' <summary>
    ''' Prints a customer receipt for the selected order on this terminal's receipt printer. The
    ''' transaction is built with no clerk, and nothing happens if building it fails. A failed print
    ''' offers OK or Preview, choosing OK by itself after the timeout. Preview shows the print
    ''' document.
    ''' </summary>
    Private Sub btnPrintReceipt_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintReceipt.OnButtonClick
        Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If (objListItem Is Nothing) = False Then
            Dim objHeaderRec As SoapApis.WebOrdersReference.cWebOrderRec = objListItem.ItemData
            If (objHeaderRec Is Nothing) = False Then
                Dim objTrans As cTransaction
                Dim objKey As New PosLinkKeyEventArgs
                objTrans = Me.m_objHandleKeys.MakeTransactionFromWebOrder(objHeaderRec, False, Nothing, gblOptions.cThisECR, cTransItem.eAddSource.eCRM, gblOptions.szAppPath, cTransaction.eNumTransactionSource.eWebOrders)
                If (objTrans Is Nothing) Then

                Else

                    Dim printResult As cPrinting.cPrintResult = cPrinting.PrintWebReceipt(objTrans, True, _
                    True, _
                    False, _
                    Nothing, _
                    0, 0, 0, _
                    EposDatabase.cGlobalOptions.GetOption.m_eReceiptTaxFormat, _
                    gblOptions.cThisECR.ReceiptPrinter, _
                    False, _
                    True, _
                    cUsrTxt.Txt("Web Order"), _
                    True, _
                    gblOptions.cThisECR, _
                    cPrinting.eNumSendType.ePrinter, _
                    m_bInternetOK, Nothing, Nothing, Nothing)


                    If Not printResult.Printed Then
                        'Display Error Message
                        Dim objMsgForm As New frmMsgBox("Printer Eror", printResult.ErrorMessage)
                        objMsgForm.ButtonText(1, EposDatabase.cUsrTxt.Txt("OK"))
                        objMsgForm.ButtonText(2, EposDatabase.cUsrTxt.Txt("Preview"))
                        objMsgForm.SetAutoCloseTimeOut(20, eButtonSelected.eButton1)
                        objMsgForm.ShowDialog(Me)

                        If objMsgForm.ButtonSelected = eButtonSelected.eButton2 Then
                            Dim objFrm As New frmViewReceipt(printResult.PrintDocument, False, False)
                            objFrm.TopMost = True
                            objFrm.ShowMasterStatus = False
                            objFrm.Title = cUsrTxt.Txt("Preview")
                            objFrm.BringToFront()
                            objFrm.ShowDialog(Me)
                            objFrm.Dispose()
                        End If

                        objMsgForm.Dispose()

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends a reject to the server through a client created for this click and disposed after the
    ''' call. On success the server's returned accept status replaces the record's, and UpdateExItem
    ''' then shows the order as Rejected in red. Errors are shown in a message box and leave the
    ''' record unchanged, though the row is still redrawn.
    ''' </summary>
    Private Sub btnRejectOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRejectOrder.Click
        Dim objAPi As New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath, _
                EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                gblOptions.InstanceGUID, _
                "btnAcceptRejectOrder_Click", _
                gblOptions.objProxyDetails)

        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = Me.RoundedListview1.SelectedItem

        If (objItem Is Nothing) = False Then
            Dim objRec As SoapApis.WebOrdersReference.cWebOrderRec = objItem.ItemData
            If (objRec Is Nothing) = False Then

                Dim objResult As SoapApis.WebOrdersReference.cUpdateAtStoreStatusResult = objAPi.UpdateWebOrdersAcceptStatus(objRec.m_lCustomerID, objRec.m_lOrderNo, SoapApis.WebOrdersReference.eAtStoreStatus.eReject, 0)
                If (objResult Is Nothing) = False Then
                    If (objResult.m_objError.m_bError) Then
                        Me.ShowMsgBox("Error", objResult.m_objError.m_szError, 20, True, frmPopupBase.eButtonSelected.eButton1)
                    Else
                        ' The accept status is taken from the server reply rather than set to
                        ' rejected locally.
                        objRec.m_eAcceptStatus = objResult.m_eAcceptStatus
                    End If
                Else
                    Me.ShowMsgBox("Error", objAPi.LastException, 20, True, frmPopupBase.eButtonSelected.eButton1)
                End If
                objAPi.Dispose()
                objAPi = Nothing

                Me.UpdateExItem(objRec, objItem)
            End If
            Me.OnSelection(objItem)
        End If
    End Sub

    ''' <summary>
    ''' Every tick refreshes the order view. UpdateOrders itself does nothing in the detail view.
    ''' </summary>
    Private Sub m_objTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objTimer.Tick
        Me.UpdateOrders()
    End Sub

    ''' <summary>
    ''' Follows the same steps as rejecting, with eAccept. The returned accept status decides
    ''' whether OnSelection next offers the Send To Kitchen status button.
    ''' </summary>
    Private Sub btnAcceptOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAcceptOrder.Click
        Dim objAPi As New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath, _
                EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                gblOptions.InstanceGUID, _
                "btnAcceptRejectOrder_Click", _
                gblOptions.objProxyDetails)

        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = Me.RoundedListview1.SelectedItem

        If (objItem Is Nothing) = False Then
            Dim objRec As SoapApis.WebOrdersReference.cWebOrderRec = objItem.ItemData
            If (objRec Is Nothing) = False Then

                Dim objResult As SoapApis.WebOrdersReference.cUpdateAtStoreStatusResult = objAPi.UpdateWebOrdersAcceptStatus(objRec.m_lCustomerID, objRec.m_lOrderNo, SoapApis.WebOrdersReference.eAtStoreStatus.eAccept, 0)
                If (objResult Is Nothing) = False Then
                    If (objResult.m_objError.m_bError) Then
                        Me.ShowMsgBox("Error", objResult.m_objError.m_szError, 20, True, frmPopupBase.eButtonSelected.eButton1)
                    Else
                        objRec.m_eAcceptStatus = objResult.m_eAcceptStatus
                    End If
                Else
                    Me.ShowMsgBox("Error", objAPi.LastException, 20, True, frmPopupBase.eButtonSelected.eButton1)
                End If
                objAPi.Dispose()
                objAPi = Nothing


                Me.UpdateExItem(objRec, objItem)
            End If
            Me.OnSelection(objItem)
        End If
    End Sub

    ''' <summary>
    ''' Sends the selected order's items to the kitchen without changing its status on screen.
    ''' Compared with the status button path, the last argument is True, and a send that reports
    ''' nothing sent is shown as an error. A till must have polled the order first.
    ''' </summary>
    Private Sub btnSendToKitchen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSendToKitchen.Click
        If m_eListMode = eListMode.eWebOrders Then

            Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
            If (objListItem Is Nothing) = False Then
                Dim objHeaderRec As SoapApis.WebOrdersReference.cWebOrderRec = objListItem.ItemData
                If (objHeaderRec Is Nothing) = False Then

                    If objHeaderRec.m_iTillNoPolled > 0 Then
                        Dim objResult2 As cSendWebOrderToKPResult = m_objEngine.SendWebOrderToKP(objHeaderRec, "frmWebOrders.btnStatus.OnButtonClick", gblOptions.objCurrentClerk, True)
                        If objResult2.m_bError Then
                            ShowError("Error", objResult2.m_szError)
                        ElseIf objResult2.m_bSentAnything = False Then
                            ShowError("Error", "No Items Flagged To Send")
                        End If
                    Else
                        ShowError("Error", "Order Not Yet Polled")
                    End If

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets the flag to the opposite of the button's Checked state as read at click time, then
    ''' rebuilds the list with or without delivered and cancelled orders.
    ''' </summary>
    Private Sub btnShowAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowAll.Click
        If Me.btnShowAll.Checked Then
            m_bShowAll = False
        Else
            m_bShowAll = True
        End If

        OutPutData()

    End Sub

    ''' <summary>
    ''' Adds any seating areas new to m_arrSeatingAreas. Only when something was added does it
    ''' rebuild the combo as All (0) followed by the areas in ascending number and reselect the
    ''' current filter. An area missing from the cache is labelled Seating Area and its number. If
    ''' nothing new appeared and the combo is still empty, it gets only All and the filter resets to
    ''' 0.
    ''' </summary>
    Private Sub InitSeatAreaCombo(ByVal objResult As SoapApis.WebOrdersReference.cGetWebOrdersResult)
        'Add Seating Areas To Drop Down
        Dim bAddedSoemthing As Boolean = False

        If (objResult Is Nothing) = False Then
            If objResult.m_arrRecs IsNot Nothing Then
                For Each objRec As SoapApis.WebOrdersReference.cWebOrderRec In objResult.m_arrRecs
                    If (m_arrSeatingAreas.ContainsKey(objRec.m_iSeatingArea)) = False Then
                        Dim objSeat As New cSeatingAreas
                        Dim objSeatItem As cSeatingAreasRec = objSeat.FindCache(objRec.m_iSeatingArea)

                        If (objSeatItem Is Nothing) = False Then
                            m_arrSeatingAreas.Add(objRec.m_iSeatingArea, objSeatItem.Description)
                        Else
                            m_arrSeatingAreas.Add(objRec.m_iSeatingArea, "Seating Area " & objRec.m_iSeatingArea)
                        End If
                        bAddedSoemthing = True
                    End If
                Next
            End If
        End If

        If bAddedSoemthing Then
            comSeatingArea.Items.Clear()
            ' All carries 0, the value m_iCurrentSeatingArea uses for no filter.
            comSeatingArea.Items.Add(New ComboBoxExItem("All", 0))
            For Each objSeat As KeyValuePair(Of Integer, String) In m_arrSeatingAreas
                comSeatingArea.Items.Add(New ComboBoxExItem(objSeat.Value, objSeat.Key))
            Next
            comSeatingArea.SelectedItemData = m_iCurrentSeatingArea
            comSeatingArea.SafeInvalidate()
        Else
            If comSeatingArea.Items.Count = 0 Then
                comSeatingArea.Items.Add(New ComboBoxExItem("All", 0))
                comSeatingArea.SelectFirstItem()
                m_iCurrentSeatingArea = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies a new seating filter and reloads the day selected in the date picker. If reading the
    ''' combo's data fails, the old filter is kept.
    ''' </summary>
    Private Sub comSeatingArea_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comSeatingArea.SelectedValueChanged
        Dim iOldcurrentSeat As Integer = m_iCurrentSeatingArea
        Try
            m_iCurrentSeatingArea = comSeatingArea.SelectedItemData
        Catch ex As Exception

        End Try

        ' Reloads only on an actual change, taking the date from the picker's selected item.
        If m_iCurrentSeatingArea <> iOldcurrentSeat Then
            Dim objIem As ComboBoxExItem = comDatePicker.SelectedItem
            LoadRecords(CType(objIem.ItemData, Date))
        End If
    End Sub

End Class
