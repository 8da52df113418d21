' Runs each web-service request on a shared cWebServiceCommsProc object and hosts the dialog that
' request uses. Every public request method fills the comms object's parameter block for its kind
' of request, sets m_eCommsType and calls Start, then returns whatever that block holds once Start
' comes back. While a request runs, the comms object drives the screen through events (prompts,
' button sets, keyboard open and suspend, close), and this form moves those updates onto the UI
' thread. Keyboard-wedge packets reach the comms object through this form's keyboard instance, and
' an OnClose event closes the keyboard and the form.
Imports CustomControl
Imports System.Threading
Imports EposDatabase

Public Class frmWebServiceComms

#Region "Declarations"

    ''' <summary>
    ''' Declared WithEvents so its OnClose, ShowPrompt, ShowPromptWithOK, ShowPromptWithButtons,
    ''' SuspendKeyBoard and OpenKeyboard events reach the handlers below; one instance serves every
    ''' request this form makes, so its parameter blocks carry over between calls.
    ''' </summary>
    Private WithEvents m_objComms As cWebServiceCommsProc

    ''' <summary>
    ''' Created with the form but only opened by the OpenKeyboard handler; until then WndProc skips
    ''' it because InstanceOpened is checked there.
    ''' </summary>
    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance

#End Region

#Region "Methods"

    ''' <summary>
    ''' InitializeComponent has to run first, because Panel1 and KeyPadControl1 are created there
    ''' and the comms object receives both in its constructor.
    ''' </summary>
    Sub New()

        InitializeComponent()

        m_objComms = New cWebServiceCommsProc(Me, Panel1, KeyPadControl1)

    End Sub

    ''' <summary>
    ''' Reversal differs from ShowYOYODialog by sending the transaction ID and reference instead of
    ''' a media record; fields this method does not set stay at whatever an earlier YOYO request
    ''' left in m_objYOYOParams.
    ''' </summary>
    Public Function ReverseYOYOPayment(ByVal dValue As Double, ByVal lTransID As Long, ByVal szTransRef As String, ByVal szCardNo As String, ByVal objTrans As cTransaction, ByVal arrItems() As cYOYORequests.cPaymentResult.cYOYOTransItem, ByRef objCurrentClerk As cClerkRec) As cYOYORequests.cPaymentResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eYOYOReversal
        m_objComms.m_objYOYOParams.m_dValue = dValue
        m_objComms.m_objYOYOParams.m_lTransID = lTransID
        m_objComms.m_objYOYOParams.m_szTransRef = szTransRef
        m_objComms.m_objYOYOParams.m_szSwipeNo = szCardNo
        m_objComms.m_objYOYOParams.m_objTrans = objTrans
        m_objComms.m_objYOYOParams.m_arrTransItems = arrItems
        m_objComms.m_objYOYOParams.m_objCurrentClerk = objCurrentClerk
        ' The result field is read straight after Start, so the value returned is what the comms
        ' object has placed in m_objResult by the time Start returns.
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objYOYOParams.m_objResult

    End Function

    ''' <summary>
    ''' Returns the whole cParams block rather than one result field, so the caller reads the
    ''' outcome from whatever the comms object wrote back into it.
    ''' </summary>
    Public Function ShowPaidentDialog(ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByVal objTrans As cTransaction, ByVal szSwipeNo As String, ByRef objRearScreen As CustomControl.frmRearScreen, ByVal bPaymentOnly As Boolean, ByVal szTransRef As String, ByVal ePaydientType As cWebServiceCommsProc.ePaydientType) As cWebServiceCommsProc.cParams
        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.ePaydientQRScan
        ' Loyalty processing is switched off for every QR payment made through this method,
        ' whatever an earlier request set.
        m_objComms.m_objParams.m_bProcessLoyalty = False
        m_objComms.m_objParams.m_dValue = dValue
        m_objComms.m_objParams.m_objMediaRec = objMediaRec
        m_objComms.m_objParams.m_objTrans = objTrans
        m_objComms.m_objParams.m_szSwipeNo = szSwipeNo
        m_objComms.m_objParams.m_objRearScreen = objRearScreen
        m_objComms.m_objParams.m_objPanel = Panel1
        m_objComms.m_objParams.m_bPaymentOnly = bPaymentOnly
        m_objComms.m_objParams.m_szTransRef = szTransRef
        m_objComms.m_objParams.m_ePaydientType = ePaydientType
        ' In payment-only mode Panel1 is hidden before Start; the same panel is still passed in
        ' m_objPanel, and nothing in this form makes it visible again.
        If bPaymentOnly Then
            Panel1.Visible = False
        End If
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objParams

    End Function

    ''' <summary>
    ''' Shares m_objParams with ShowPaidentDialog; this path does not set m_bPaymentOnly or
    ''' m_ePaydientType, so those keep their last values, while it adds the clerk record.
    ''' </summary>
    Public Function ShowZapperDialog(ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByVal objTrans As cTransaction, ByVal szSwipeNo As String, ByRef objRearScreen As CustomControl.frmRearScreen, ByVal szTransRef As String, ByRef objCurrentClerk As cClerkRec) As cWebServiceCommsProc.cParams
        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eZapperQRScan
        m_objComms.m_objParams.m_bProcessLoyalty = False
        m_objComms.m_objParams.m_dValue = dValue
        m_objComms.m_objParams.m_objMediaRec = objMediaRec
        m_objComms.m_objParams.m_objTrans = objTrans
        m_objComms.m_objParams.m_szSwipeNo = szSwipeNo
        m_objComms.m_objParams.m_objRearScreen = objRearScreen
        m_objComms.m_objParams.m_objPanel = Panel1
        m_objComms.m_objParams.m_szTransRef = szTransRef
        m_objComms.m_objParams.m_objCurrentClerk = objCurrentClerk
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objParams

    End Function

    ''' <summary>
    ''' Sends the media record, which the reversal path does not; both paths return the same
    ''' m_objResult field of m_objYOYOParams.
    ''' </summary>
    Public Function ShowYOYODialog(ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByVal objTrans As cTransaction, ByVal szSwipeNo As String, ByVal arrItems() As cYOYORequests.cPaymentResult.cYOYOTransItem, ByRef objCurrentClerk As cClerkRec) As cYOYORequests.cPaymentResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eYOYOPayment
        m_objComms.m_objYOYOParams.m_dValue = dValue
        m_objComms.m_objYOYOParams.m_objMediaRec = objMediaRec
        m_objComms.m_objYOYOParams.m_objTrans = objTrans
        m_objComms.m_objYOYOParams.m_szSwipeNo = szSwipeNo
        m_objComms.m_objYOYOParams.m_arrTransItems = arrItems
        m_objComms.m_objYOYOParams.m_objCurrentClerk = objCurrentClerk
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objYOYOParams.m_objResult

    End Function

    ''' <summary>
    ''' Uses the same m_objPepperParams block as the Pepper payment and refund methods; its result
    ''' is read from m_objUpdatePepperOrderResult, the same field ShowPepperAppPaymentDialog
    ''' returns.
    ''' </summary>
    Public Function UpdatePepperOrder(ByVal szNotificationURL As String, ByVal szAPIToken As String, ByVal szApplicationID As String, ByVal szOrderOrderID As String, ByVal szOrderJSON As String, ByRef objPepperCustomer As cTransItem) As cPepperRequests.cUpdatePepperOrderResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eUpdatePepperOrder
        m_objComms.m_objPepperParams.m_szNotificationURL = szNotificationURL
        m_objComms.m_objPepperParams.m_szAPIToken = szAPIToken
        m_objComms.m_objPepperParams.m_szApplicationID = szApplicationID
        m_objComms.m_objPepperParams.m_szPepperOrderID = szOrderOrderID
        m_objComms.m_objPepperParams.m_szJSON = szOrderJSON
        m_objComms.m_objPepperParams.m_objPepperCustomer = objPepperCustomer
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objPepperParams.m_objUpdatePepperOrderResult

    End Function

    ''' <summary>
    ''' Payment and refund share the eMyCheckPayment comms type; m_bRefund is the only thing here
    ''' that tells them apart.
    ''' </summary>
    Public Function ShowMyCheckPaymentDialog(ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal arrItems() As cMyCheckRequests.cPaymentResult.cMyCheckItem, ByVal szPinCode As String, ByRef objCurrentClerk As cClerkRec, ByVal bRefund As Boolean, ByVal objTrans As cTransaction) As cMyCheckRequests.cPaymentResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eMyCheckPayment
        m_objComms.m_objMyCheckParams.m_dValue = dValue
        m_objComms.m_objMyCheckParams.m_szCurrencyCode = szCurrencyCode
        m_objComms.m_objMyCheckParams.m_arrItems = arrItems
        m_objComms.m_objMyCheckParams.m_szPinCode = szPinCode
        ' The business date is taken from the terminal's options at call time, not from the
        ' caller.
        m_objComms.m_objMyCheckParams.m_dtBusDate = gblOptions.cThisECR.BusinessDate
        m_objComms.m_objMyCheckParams.m_objClerk = objCurrentClerk
        m_objComms.m_objMyCheckParams.m_bRefund = bRefund
        m_objComms.m_objMyCheckParams.m_objTrans = objTrans

        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objMyCheckParams.m_objResult

    End Function

    ''' <summary>
    ''' Unlike the refund methods this also sends the reward basket; the customer ID comes in as
    ''' szUserId and is stored as m_szCustomerID.
    ''' </summary>
    Public Function ShowPepperPaymentDialog(ByVal szPepperOrderID As String, ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal arrItems() As cPepperRequests.cPepperBasket, ByVal szUserId As String, ByVal szCustomerName As String, ByVal arrRewards() As cPepperRequests.cPepperRedeemBasket, ByVal szPepperLocationID As String) As cPepperRequests.cMakePepperPaymentResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.ePepperPayment
        m_objComms.m_objPepperParams.m_dValue = dValue
        m_objComms.m_objPepperParams.m_szCurrencyCode = szCurrencyCode
        m_objComms.m_objPepperParams.m_arrItems = arrItems
        m_objComms.m_objPepperParams.m_arrRewards = arrRewards
        m_objComms.m_objPepperParams.m_szCustomerID = szUserId
        m_objComms.m_objPepperParams.m_szCustomerName = szCustomerName
        m_objComms.m_objPepperParams.m_dtBusDate = gblOptions.cThisECR.BusinessDate
        m_objComms.m_objPepperParams.m_szPepperOrderID = szPepperOrderID
        m_objComms.m_objPepperParams.m_szPepperLocationID = szPepperLocationID
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objPepperParams.m_objPepperResult

    End Function

    ''' <summary>
    ''' Sale and refund both go out as eLokePayment; m_eSaleType decides which one the comms object
    ''' performs.
    ''' </summary>
    Public Function ShowLokePaymentDialog(ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal objTrans As cTransaction, ByVal szRef As String, ByVal szUserID As String, ByVal szTabID As String) As cLokeRequests.cTransactionResponse

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eLokePayment
        m_objComms.m_objLokeParams.m_dValue = dValue
        m_objComms.m_objLokeParams.m_szCurrencyCode = szCurrencyCode
        m_objComms.m_objLokeParams.m_dtBusDate = gblOptions.cThisECR.BusinessDate
        m_objComms.m_objLokeParams.m_objTrans = objTrans
        m_objComms.m_objLokeParams.m_szPosRef = szRef
        m_objComms.m_objLokeParams.m_szUserID = szUserID
        m_objComms.m_objLokeParams.m_szTabID = szTabID
        m_objComms.m_objLokeParams.m_eSaleType = cWebServiceCommsProc.cLokeParams.eSaleType.eSale
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objLokeParams.m_objLokeResult

    End Function

    ''' <summary>
    ''' Refunds do not set m_szUserID or m_szTabID, so any values from an earlier Loke sale remain
    ''' in m_objLokeParams.
    ''' </summary>
    Public Function ShowLokeRefundDialog(ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal objTrans As cTransaction, ByVal szRef As String) As cLokeRequests.cTransactionResponse

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eLokePayment
        m_objComms.m_objLokeParams.m_dValue = dValue
        m_objComms.m_objLokeParams.m_szCurrencyCode = szCurrencyCode
        m_objComms.m_objLokeParams.m_dtBusDate = gblOptions.cThisECR.BusinessDate
        m_objComms.m_objLokeParams.m_objTrans = objTrans
        m_objComms.m_objLokeParams.m_szPosRef = szRef
        ' This sale type is what separates a refund from ShowLokePaymentDialog, which uses the
        ' same comms type.
        m_objComms.m_objLokeParams.m_eSaleType = cWebServiceCommsProc.cLokeParams.eSaleType.eRefund
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objLokeParams.m_objLokeResult

    End Function

    ''' <summary>
    ''' Sends a prepared JSON body with the order and location IDs; the reply lands in the same
    ''' update-order result field that UpdatePepperOrder returns.
    ''' </summary>
    Public Function ShowPepperAppPaymentDialog(ByVal szPepperOrderID As String, ByVal szPepperLocationID As String, ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal szJSON As String) As cPepperRequests.cUpdatePepperOrderResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.ePepperAppPayment
        m_objComms.m_objPepperParams.m_dValue = dValue
        m_objComms.m_objPepperParams.m_szCurrencyCode = szCurrencyCode
        m_objComms.m_objPepperParams.m_szJSON = szJSON
        m_objComms.m_objPepperParams.m_dtBusDate = gblOptions.cThisECR.BusinessDate
        m_objComms.m_objPepperParams.m_szPepperOrderID = szPepperOrderID
        m_objComms.m_objPepperParams.m_szPepperLocationID = szPepperLocationID
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objPepperParams.m_objUpdatePepperOrderResult

    End Function

    ''' <summary>
    ''' Returns nothing to the caller; only this method, SendFontsToStockLink and SubmitWastage set
    ''' m_bUnattended, so the other requests run with whatever value was last stored.
    ''' </summary>
    Public Sub SendDataToDrinkExchange(ByVal szURL As String, ByVal iTimeOut As Integer, ByVal szToken As String, ByVal bUnattended As Boolean, ByVal iPriceLevel As Integer)

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eSendDataToDrinksExchange
        m_objComms.m_bUnattended = bUnattended
        m_objComms.m_objDrinksExParams.m_szURL = szURL
        m_objComms.m_objDrinksExParams.m_iTimeOut = iTimeOut
        m_objComms.m_objDrinksExParams.m_szToken = szToken
        m_objComms.m_objDrinksExParams.m_iPriceLevel = iPriceLevel
        m_objComms.Start()

    End Sub

    ''' <summary>
    ''' Sets only the comms type and the unattended flag; no parameter block is filled for this
    ''' request.
    ''' </summary>
    Public Sub SendFontsToStockLink(ByVal bUnattended As Boolean)

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eSendFontsToStockLink
        m_objComms.m_bUnattended = bUnattended
        m_objComms.Start()

    End Sub

    ''' <summary>
    ''' The request GUID and POS reference go in with the rows, and the reply is read from
    ''' m_objWastageParams.m_objResult after Start returns.
    ''' </summary>
    Public Function SubmitWastage(ByVal arrRecs() As SoapApis.EposDataImport.cPosLinkWastageRow, ByVal lClerkID As Long, ByVal szDetails As String, ByVal bUnattended As Boolean, ByVal dtDate As Date, ByVal lPosReference As Long, ByVal szRequestGuid As String) As SoapApis.EposDataImport.cPosLinkWastageResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.eSubmitWastage
        m_objComms.m_objWastageParams.m_arrRecs = arrRecs
        m_objComms.m_objWastageParams.m_lClerkID = lClerkID
        m_objComms.m_objWastageParams.m_szDetails = szDetails
        m_objComms.m_bUnattended = bUnattended
        m_objComms.m_objWastageParams.m_dtDate = dtDate
        m_objComms.m_objWastageParams.m_szRequestGuid = szRequestGuid
        m_objComms.m_objWastageParams.m_lPosReference = lPosReference
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objWastageParams.m_objResult

    End Function

    ''' <summary>
    ''' Every key press on the form is marked handled so no control on the form acts on it; the
    ''' character is passed to the keyboard instance instead.
    ''' </summary>
    Private Sub m_Keyhandler_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        e.Handled = True
        If Not m_objKeyboardInstance Is Nothing Then
            m_objKeyboardInstance.AddData(e)
        End If
    End Sub


    ''' <summary>
    ''' Refunds by item identify the order through m_szPepperOrderID, whereas ShowPepperRefundDialog
    ''' identifies it through m_szTxnID.
    ''' </summary>
    Public Function ShowPepperRefundItemsDialog(ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal arrItems() As cPepperRequests.cPepperBasket, ByVal szCustomerID As String, ByVal szCustomerName As String, ByVal szOrderID As String, ByVal szPepperLocationID As String) As cPepperRequests.cMakePepperPaymentResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.ePepperRefundByItem
        m_objComms.m_objPepperParams.m_dValue = dValue
        m_objComms.m_objPepperParams.m_szCurrencyCode = szCurrencyCode
        m_objComms.m_objPepperParams.m_arrItems = arrItems
        m_objComms.m_objPepperParams.m_szCustomerID = szCustomerID
        m_objComms.m_objPepperParams.m_szCustomerName = szCustomerName
        m_objComms.m_objPepperParams.m_dtBusDate = gblOptions.cThisECR.BusinessDate
        m_objComms.m_objPepperParams.m_szPepperOrderID = szOrderID
        m_objComms.m_objPepperParams.m_szPepperLocationID = szPepperLocationID
        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objPepperParams.m_objPepperResult

    End Function

    ''' <summary>
    ''' The original payment is identified by sztxnID stored in m_szTxnID; m_szPepperOrderID is not
    ''' set here and keeps its previous value.
    ''' </summary>
    Public Function ShowPepperRefundDialog(ByVal dValue As Double, ByVal szCurrencyCode As String, ByVal arrItems() As cPepperRequests.cPepperBasket, ByVal szCustomerID As String, ByVal szCustomerName As String, ByVal sztxnID As String, ByVal szPepperLocationID As String) As cPepperRequests.cMakePepperPaymentResult

        m_objComms.m_eCommsType = cWebServiceCommsProc.enumCommsType.ePepperRefund
        m_objComms.m_objPepperParams.m_dValue = dValue
        m_objComms.m_objPepperParams.m_szCurrencyCode = szCurrencyCode
        m_objComms.m_objPepperParams.m_arrItems = arrItems
        m_objComms.m_objPepperParams.m_szCustomerID = szCustomerID
        m_objComms.m_objPepperParams.m_szCustomerName = szCustomerName
        m_objComms.m_objPepperParams.m_dtBusDate = gblOptions.cThisECR.BusinessDate
        m_objComms.m_objPepperParams.m_szTxnID = sztxnID
        m_objComms.m_objPepperParams.m_szPepperLocationID = szPepperLocationID

        m_objComms.Start()
        'wait for reply
        Return m_objComms.m_objPepperParams.m_objPepperResult


    End Function

#Region "Thread Safety"

    Private Delegate Sub DelegateShowError(ByVal szTitle As String, ByVal szError As String)
    ''' <summary>
    ''' Called from the comms object's event, which may arrive on a worker thread; a null message
    ''' becomes an empty string before marshalling, so the UI-thread pass never sees Nothing.
    ''' </summary>
    Sub SafeShowPromptWithOK(ByVal szTitle As String, ByVal szError As String)
        If szError Is Nothing Then szError = String.Empty
        If Me.InvokeRequired Then
            Dim d As New DelegateShowError(AddressOf SafeShowPromptWithOK)
            ' Any exception from Invoke is caught, so the calling thread continues and the prompt
            ' is simply not shown.
            Try
                Me.Invoke(d, New Object() {szTitle, szError})
            Catch ex As Exception
            End Try
        Else
            Me.Prompt = szError
            Me.Title = szTitle

            ' Each prompt restarts the dialog's auto-close period from the global dialog timeout
            ' setting.
            AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

            ' The keypad is rebuilt as one column holding a single OK key at column 1, row 1, with
            ' button number 0.
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
            KeyPadControl1.InitKey(1, 1, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.OK, "OK", Nothing, Theme.ImagePosition.Centre, False, 1, String.Empty, Nothing, 0)

            KeyPadControl1.Visible = True

        End If


    End Sub

    Private Delegate Sub DelegateShowPromptWithButtons(ByVal e As cWebServiceCommsProc.PromptEventArgs)
    ''' <summary>
    ''' Builds the keypad from the event's own button list, marshalling onto the UI thread first
    ''' when needed.
    ''' </summary>
    Sub SafeShowPromptWithButtons(ByVal e As cWebServiceCommsProc.PromptEventArgs)

        If Me.InvokeRequired Then
            Dim d As New DelegateShowPromptWithButtons(AddressOf SafeShowPromptWithButtons)
            Try
                Me.Invoke(d, New Object() {e})
            Catch ex As Exception
            End Try
        Else
            Me.Prompt = e.Prompt
            Me.Title = e.Title

            AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

            ' With no button list, the prompt and title still change but the keypad keeps its
            ' previous keys and visibility.
            If Not e.Buttons Is Nothing Then
                ' One column per button, so a three-button list gives a three-column keypad; each
                ' key is placed at the column and row carried in its event args.
                KeyPadControl1.Cols = e.Buttons.Length
                KeyPadControl1.ResetButtons()
                For Each key As CustomControl.Keypad.KeypadEventArgs In e.Buttons
                    KeyPadControl1.InitKey(key.Col, key.Row, cGlobalOptions.GetOption.m_ButtonColour, True, key.KeyType, key.Text, Nothing, Theme.ImagePosition.Centre, False, 1, String.Empty, Nothing, key.ButtonNo)

                Next
                KeyPadControl1.Visible = True
            End If

        End If


    End Sub

    Private Delegate Sub DelegateSetPrompt(ByVal szError As String)
    ''' <summary>
    ''' Updates only the prompt text, leaving title, keypad and auto-close timeout unchanged; used
    ''' for progress messages while a request runs.
    ''' </summary>
    Sub SafeSetPrompt(ByVal szPrompt As String)
        If szPrompt Is Nothing Then szPrompt = String.Empty
        If Me.InvokeRequired Then
            Dim d As New DelegateSetPrompt(AddressOf SafeSetPrompt)
            Try
                Me.Invoke(d, New Object() {szPrompt})
            Catch ex As Exception
            End Try
        Else
            Me.Prompt = szPrompt
        End If


    End Sub

#End Region


#End Region

#Region "Events"

    ''' <summary>
    ''' The keyboard instance is closed before CloseForm, so the form ends with the result carried
    ''' in the event.
    ''' </summary>
    Private Sub m_objComms_OnClose(ByVal sender As Object, ByVal e As cWebServiceCommsProc.CloseEventArgs) Handles m_objComms.OnClose

        cKeyboardInput.CloseInstance(m_objKeyboardInstance)

        CloseForm(e.Result)

    End Sub

    ''' <summary>
    ''' The keyboard is opened only when some keyboard device comms exist; otherwise the instance
    ''' stays unopened and WndProc passes every message straight to the base form.
    ''' </summary>
    Private Sub m_objComms_OpenKeyboard() Handles m_objComms.OpenKeyboard

        If cKeyboardInput.HasAnyDeviceComms() Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, False)
        End If

    End Sub

    ''' <summary>
    ''' An opened keyboard instance sees each window message first; when it reports the message as
    ''' handled, the base form never receives it.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Dim bHandled As Boolean = False

        If Not m_objKeyboardInstance Is Nothing AndAlso m_objKeyboardInstance.InstanceOpened Then
            bHandled = m_objKeyboardInstance.WndProc(m)
        End If

        If Not bHandled Then
            ' Exceptions from the base message handling are caught and discarded here.
            Try
                MyBase.WndProc(m)
            Catch ex As Exception
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Each comms event resets activity before updating the screen; this one changes only the
    ''' prompt text.
    ''' </summary>
    Private Sub m_objComms_ShowPrompt(ByVal sender As Object, ByVal e As cWebServiceCommsProc.PromptEventArgs) Handles m_objComms.ShowPrompt
        ResetActivity()
        SafeSetPrompt(e.Prompt)

    End Sub

    Private Sub m_objComms_ShowPromptWithOK(ByVal sender As Object, ByVal e As cWebServiceCommsProc.PromptEventArgs) Handles m_objComms.ShowPromptWithOK
        ResetActivity()
        SafeShowPromptWithOK(e.Title, e.Prompt)

    End Sub

    ''' <summary>
    ''' A true flag suspends keyboard events; a false flag resumes them and calls Flush on the
    ''' instance.
    ''' </summary>
    Private Sub m_objComms_SuspendKeyBoard(ByVal sender As Object, ByVal e As cWebServiceCommsProc.SuspendEventArgs) Handles m_objComms.SuspendKeyBoard
        ResetActivity()
        If Not m_objKeyboardInstance Is Nothing Then
            m_objKeyboardInstance.SuspendEvents = e.BoolFlag
            If e.BoolFlag = False Then
                m_objKeyboardInstance.Flush()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Wedge packets flow from the keyboard instance through this form to the comms object, which
    ''' receives the original sender and event args.
    ''' </summary>
    Private Sub m_objKeyboardInstance_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        ResetActivity()
        m_objComms.HandleOnPacketRecieved(sender, e)

    End Sub


    ''' <summary>
    ''' The comms object was handed KeyPadControl1 in the constructor; this form's own handler only
    ''' resets activity on a button press.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ResetActivity()

    End Sub

    ''' <summary>
    ''' Resets activity and then rebuilds the keypad from the event's button list on the UI thread.
    ''' </summary>
    Private Sub m_objComms_ShowPromptWithButtons(ByVal sender As Object, ByVal e As cWebServiceCommsProc.PromptEventArgs) Handles m_objComms.ShowPromptWithButtons
        ResetActivity()
        SafeShowPromptWithButtons(e)
    End Sub

#End Region

End Class
