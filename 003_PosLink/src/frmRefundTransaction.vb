' Lets the user find a past sale through a web service, choose one transaction and pick quantities
' to refund, then hands back the chosen lines with their adjustments, taxes, fiscal data, medias
' and customers. A thread started by LoadForm runs DoMode, which either lists several matches or,
' for a single or picked transaction, fetches its receipt and turns its lines into cRefundItemRec
' rows with an editable refund quantity. DoOKMode reads those quantities, computes refund factors
' and values, nests condiments under their parents and builds the cSelectedTrans returned by
' SelectedItem. GetTransaction runs the same steps without the dialog. The list mode field decides
' what each button does.
Imports SoapApis

Public Class frmRefundTransaction
    Inherits frmPopupBase

    ''' <summary>
    ''' Passed unchanged as the last argument of both GetTransactionList calls, so the header search
    ''' and the lookup by transaction number use the same restriction.
    ''' </summary>
    Private m_bThisLocationOnly As Boolean
    ''' <summary>
    ''' Kind of search used for the header list. DoMode also uses it to pick the list columns and to
    ''' decide whether a card record must match m_szVal before an order lookup is made.
    ''' </summary>
    Private m_eQueryType As EposDataImport.eTransactionQuery
    ''' <summary>
    ''' Filled only after a successful GetOrder call in DoMode, from the qualifying card record's
    ''' hash, and copied into the result when DoOKMode first creates it.
    ''' </summary>
    Private m_szPepperOrderID As String = ""
    ''' <summary>
    ''' Taken from the card number of the same card record whose hash became m_szPepperOrderID.
    ''' </summary>
    Private m_szPepperUserID As String = ""
    ''' <summary>
    ''' Search value passed to GetTransactionList. In detail mode a non-empty value must equal a
    ''' card record's card number before that card can trigger an order lookup, unless the query
    ''' type is PepperOrderID.
    ''' </summary>
    Private m_szVal As String
    ''' <summary>
    ''' Header record of the transaction being refunded. It is set when the search has exactly one
    ''' match, when a row is chosen, or by GetTransaction, and DoOKMode stores it in the result when
    ''' the first refunded line is taken.
    ''' </summary>
    Private m_objSelTrans As EposDataImport.cReportingTransRec

    ''' <summary>
    ''' Result handed to the caller: the transaction header, the order and user identifiers found
    ''' while loading, the refunded lines (each possibly carrying its condiments), and every media
    ''' and customer line of the receipt.
    ''' </summary>
    Public Class cSelectedTrans
        Public m_objTransaction As EposDataImport.cReportingTransRec
        Public m_szPepperOrderID As String = ""
        Public m_szPepperUserID As String = ""
        ''' <summary>
        ''' Refunded lines in list order, followed by any condiments whose parent line was not
        ''' selected.
        ''' </summary>
        Public m_arrItems() As cSelectedItems
        ''' <summary>
        ''' Every media line of the receipt, copied from m_arrMedias whether or not it was shown as
        ''' a row.
        ''' </summary>
        Public m_arrMedias() As cRefundItemRec
        Public m_arrCustomers() As cRefundItemRec
    End Class
    Public Class cPLUAdjustmentItem
        Public m_szPLUKey As String
        Public m_dValue As Double
    End Class
    ''' <summary>
    ''' Per tax number totals for one line, accumulated by cRefundItemRec.AddTaxItem; the original
    ''' and refund parts are kept apart so the remaining tax can be derived from them.
    ''' </summary>
    Public Class cTaxItemRec
        Public m_lLineNum As Long
        Public m_iTaxNo As Integer

        Public m_dOriginal_NonAddValue As Double
        Public m_dOriginal_AddOnAddValue As Double

        Public m_dRefund_NonAddValue As Double
        Public m_dRefund_AddOnAddValue As Double

        ''' <summary>
        ''' Remaining non-add tax, original minus refund, rounded to six places to drop
        ''' floating-point noise; for example 1.20 original and 0.40 refunded give 0.8.
        ''' </summary>
        Public ReadOnly Property NonAddOnValue() As Double
            Get
                Return Math.Round(m_dOriginal_NonAddValue - m_dRefund_NonAddValue, 6)
            End Get
        End Property

        ''' <summary>
        ''' Same calculation for the add-on part of the tax, using the two add-on totals.
        ''' </summary>
        Public ReadOnly Property AddOnValue() As Double
            Get
                Return Math.Round(m_dOriginal_AddOnAddValue - m_dRefund_AddOnAddValue, 6)
            End Get
        End Property

    End Class
    ''' <summary>
    ''' One adjustment applied to a line, merged by key in cRefundItemRec.AddAdjustmentItem: the
    ''' first call for a key sets its identity fields, and later calls with the same key only add to
    ''' its quantity and value fields.
    ''' </summary>
    Public Class cAdjustmentItemRec
        Public m_iQty As Integer
        Public m_dOriginalValue As Double
        Public m_dRefundValue As Double
        Public m_lPepperLineID As Long
        Public m_lAdjustmentNo As Long
        Public m_bIsServiceCharge As Boolean
        Public m_szVoucherCode As String = ""
        Public m_iVoucherSystem As Integer
        Public m_lLineNum As Long
        Private m_szDescription As String
        ''' <summary>
        ''' Sum of the values passed to AddAdjustmentItem, which DoMode builds as the adjustment
        ''' total plus its refund value; AdjustmentsTotal adds these up across all adjustments of a
        ''' line.
        ''' </summary>
        Public m_dValue As Double
        ''' <summary>
        ''' Per-item share of this adjustment, grown one entry at a time by AddPLU and read through
        ''' ApplyItems and TotalDiscount.
        ''' </summary>
        Private m_arrApplyItems() As EposDatabase.cTransaction.cApplyDiscItem
        ''' <summary>
        ''' Adds up the item discounts of every entry added through AddPLU; with none added yet it
        ''' returns 0.
        ''' </summary>
        Public ReadOnly Property TotalDiscount() As Double
            Get
                Dim dTotal As Double = 0.0#
                If m_arrApplyItems IsNot Nothing Then
                    For Each objItemRec In m_arrApplyItems
                        dTotal += (objItemRec.m_dItemDisc)
                    Next
                End If
                Return dTotal
            End Get
        End Property

        ''' <summary>
        ''' Appends one entry carrying the given discount, the item's line key and its total value
        ''' as the original gross amount.
        ''' </summary>
        Public Sub AddPLU(ByVal dValue As Double, ByVal objTransItem As EposDatabase.cTransItem)
            Dim iSize As Integer = 0
            If m_arrApplyItems Is Nothing Then
                iSize = 0
            Else
                iSize = m_arrApplyItems.Length
            End If
            ' ReDim takes the upper bound, so using the old length as bound grows the array by
            ' exactly one, e.g. from 2 entries (bounds 0..1) to 3 with the new slot at index 2;
            ' Preserve keeps the earlier entries.
            ReDim Preserve m_arrApplyItems(iSize)

            m_arrApplyItems(iSize) = New EposDatabase.cTransaction.cApplyDiscItem()
            m_arrApplyItems(iSize).m_dItemDisc = dValue
            m_arrApplyItems(iSize).m_lLineKey = objTransItem.LineKey
            m_arrApplyItems(iSize).m_dOriginalGross = objTransItem.TotalValue
        End Sub

        Public ReadOnly Property ApplyItems() As EposDatabase.cTransaction.cApplyDiscItem()
            Get
                Return m_arrApplyItems
            End Get
        End Property

        ''' <summary>
        ''' Never returns Nothing, so callers can use the text directly even when no header
        ''' adjustment record supplied a description.
        ''' </summary>
        Public Property Description() As String
            Get
                If m_szDescription Is Nothing Then Return ""
                Return m_szDescription
            End Get
            Set(ByVal value As String)
                m_szDescription = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Fiscal data the receipt holds for one line, taken field by field into a new object by
    ''' cRefundItemRec.AddFiscalInfo.
    ''' </summary>
    Public Class cFiscalRec
        Public m_lLineNum As Long
        Public m_iItemType As Integer
        Public m_iCorrectionType As Integer
        Public m_lPositionNumber As Long
        Public m_szStoreNumber As String
        Public m_szTerminalNumber As String
        Public m_iDocumentType As Integer
        Public m_szDocumentNumber As String
        Public m_szFiscalDocumentNumber As String
        Public m_szDocumentGuid As String
        Public m_szDocumentId As String
        Public m_lDocumentBookDate As Long
    End Class
    ''' <summary>
    ''' One receipt line offered for refund, built in DoMode from a PLU, other, media or customer
    ''' record. m_iQty and m_dTotalValue hold what is still open, m_iOriginalQty and
    ''' m_dOriginalValue the sale as recorded; DoOKMode later fills m_iRefundQty, m_dRefundFactor,
    ''' m_dRefundValue and m_bRefundingFullQty.
    ''' </summary>
    Public Class cRefundItemRec
        Public m_lLineNum As Long
        Public m_iQty As Integer
        Public m_iOriginalQty As Integer
        Public m_bCondiment As Boolean
        Public m_dMediaBaseValue As Double
        Public m_dSetMenuDeduction As Double
        Public m_dSetMenuAdjustments As Double
        Public m_dDRSValue As Decimal
        Public m_iDRSRate As Integer
        Public m_szDescription As String
        Public m_dOriginalValue As Decimal
        Public m_dAdjustmentsValue As Decimal
        Public m_dTaxNonAddValue As Double
        Public m_dTaxAddOnValue As Double
        Public m_dTotalValue As Decimal
        Public m_lPluNo As Long
        Public m_lCustomerNo As Long
        Public m_eLineType As EposDatabase.cTransItem.eLineTypes
        Public m_iPriceLevel As Integer
        Public m_dCompValue As Decimal
        Public m_dServiceChargeValue As Decimal
        Public m_dStockQty As Double
        Public m_dWeight As Double
        Public m_iSeatingArea As Integer
        Public m_iModifierNo As Integer
        Public m_iManagerOveride As Integer
        Public m_szCardNoUsed As String = ""
        Public m_lReasonCode As Long = 0
        Public m_lPepperLineID As Long
        Public m_lParentLineKey As Long
        Public m_lLineKey As Long
        Public m_szVoucherCode As String = ""
        Public m_iVoucherSystem As Integer = 0
        Public m_szCardNoHash As String = ""
        Public m_szReference As String = ""
        Public m_szLinkedReference As String = ""
        Public m_eMediaType As EposDatabase.cMediaRec.eNumMediaTypes
        ''' <summary>
        ''' Keyed by the adjustment line number turned into a string; each value is a
        ''' cAdjustmentItemRec.
        ''' </summary>
        Public m_arrAdjustments As System.Collections.Hashtable
        ''' <summary>
        ''' Keyed by tax number; each value is a cTaxItemRec holding the summed original and refund
        ''' amounts.
        ''' </summary>
        Public m_arrTaxes As System.Collections.Hashtable
        ''' <summary>
        ''' Condiment lines attached by DoOKMode when their parent line key equals this line's key.
        ''' </summary>
        Public m_arrCondiments() As cRefundItemRec
        Public m_bRefundingFullQty As Boolean = False
        Public m_dRefundValue As Decimal
        Public m_iRefundQty As Integer
        ''' <summary>
        ''' Share of the open value being refunded: 1 for a full refund, otherwise refund quantity
        ''' divided by open quantity.
        ''' </summary>
        Public m_dRefundFactor As Double = 1
        Public m_objFiscalRec As cFiscalRec

        ''' <summary>
        ''' Builds a new cFiscalRec and copies every field from the service record. A second call
        ''' replaces the earlier copy, so when several fiscal records share a line number the last
        ''' one seen wins.
        ''' </summary>
        Public Sub AddFiscalInfo(ByVal objFiscalRec As EposDataImport.cReportingFiscalRec)
            m_objFiscalRec = New cFiscalRec()
            m_objFiscalRec.m_lLineNum = objFiscalRec.m_lLineNum
            m_objFiscalRec.m_iItemType = objFiscalRec.m_iItemType
            m_objFiscalRec.m_iCorrectionType = objFiscalRec.m_iCorrectionType
            m_objFiscalRec.m_lPositionNumber = objFiscalRec.m_lPositionNumber
            m_objFiscalRec.m_szStoreNumber = objFiscalRec.m_szStoreNumber
            m_objFiscalRec.m_szTerminalNumber = objFiscalRec.m_szTerminalNumber
            m_objFiscalRec.m_iDocumentType = objFiscalRec.m_iDocumentType
            m_objFiscalRec.m_szDocumentNumber = objFiscalRec.m_szDocumentNumber
            m_objFiscalRec.m_szFiscalDocumentNumber = objFiscalRec.m_szFiscalDocumentNumber
            m_objFiscalRec.m_szDocumentGuid = objFiscalRec.m_szDocumentGuid
            m_objFiscalRec.m_szDocumentId = objFiscalRec.m_szDocumentId
            m_objFiscalRec.m_lDocumentBookDate = objFiscalRec.m_lDocumentBookDate
        End Sub

        ''' <summary>
        ''' Original value of one unit rounded to two places, e.g. 10.00 over 3 gives 3.33; a zero
        ''' original quantity gives 0 instead of dividing by zero. The Value column of the detail
        ''' list shows this.
        ''' </summary>
        Public ReadOnly Property ValueOf1() As Decimal
            Get
                Dim dVal As Decimal = 0D
                If m_iOriginalQty <> 0 Then
                    dVal = m_dOriginalValue / m_iOriginalQty
                End If
                Return Math.Round(dVal, 2)
            End Get
        End Property

        ''' <summary>
        ''' Appends to m_arrCondiments with the same grow-by-one ReDim pattern as AddPLU; the same
        ''' item can be added twice because nothing checks for duplicates.
        ''' </summary>
        Public Sub AddCondimentItem(ByVal objItem As cRefundItemRec)
            Dim iSize As Integer

            If m_arrCondiments Is Nothing Then
                iSize = 0
            Else
                iSize = m_arrCondiments.Length
            End If
            ReDim Preserve m_arrCondiments(iSize)
            m_arrCondiments(iSize) = objItem
        End Sub

        ''' <summary>
        ''' The Integer is used as the condition, so any non-zero quantity, negative included,
        ''' divides and only zero returns 0. It divides the rounded original adjustments total and
        ''' does not round the quotient, e.g. -1.00 over 3 gives about -0.3333.
        ''' </summary>
        Public ReadOnly Property AdjustmentValueOfOne() As Decimal
            Get
                If m_iOriginalQty Then
                    Return (OriginalAdjustmentsTotal / m_iOriginalQty)
                Else
                    Return 0D
                End If
            End Get
        End Property

        ''' <summary>
        ''' Unrounded counterpart of ValueOf1 with the same zero guard; 10.00 over 3 stays 3.333...
        ''' as a Decimal.
        ''' </summary>
        Public ReadOnly Property TotalValueOfOne() As Decimal
            Get
                If m_iOriginalQty Then
                    Return (m_dOriginalValue / m_iOriginalQty)
                Else
                    Return 0D
                End If
            End Get
        End Property

        ''' <summary>
        ''' Sums m_dValue of every merged adjustment, which DoMode fills with total plus refund
        ''' value, so this is what remains of the line's adjustments; it is not rounded and is 0
        ''' when none exist.
        ''' </summary>
        Public ReadOnly Property AdjustmentsTotal() As Decimal
            Get
                Dim dVal As Decimal = 0D
                If m_arrAdjustments IsNot Nothing Then
                    Dim objItem As cAdjustmentItemRec
                    For Each DE As System.Collections.DictionaryEntry In m_arrAdjustments
                        objItem = CType(DE.Value, cAdjustmentItemRec)
                        'Produce the reversing adjustment since
                        'we are refunding the transaction
                        dVal += objItem.m_dValue
                    Next
                End If
                Return dVal
            End Get
        End Property

        ''' <summary>
        ''' Sums the original values of all adjustments and rounds to two places; this feeds the
        ''' Discount column and, added to the original value, the Total column.
        ''' </summary>
        Public ReadOnly Property OriginalAdjustmentsTotal() As Decimal
            Get
                Dim dVal As Decimal = 0D
                If m_arrAdjustments IsNot Nothing Then
                    Dim objItem As cAdjustmentItemRec
                    For Each DE As System.Collections.DictionaryEntry In m_arrAdjustments
                        objItem = CType(DE.Value, cAdjustmentItemRec)
                        'Produce the reversing adjustment since
                        'we are refunding the transaction
                        dVal += objItem.m_dOriginalValue
                    Next
                End If
                Return Math.Round(dVal, 2)
            End Get
        End Property

        ''' <summary>
        ''' Adds the open total value of every attached condiment, giving 0 when none are attached.
        ''' </summary>
        Public ReadOnly Property CondimentsTotal() As Decimal
            Get
                Dim dVal As Decimal = 0D
                If m_arrCondiments IsNot Nothing Then
                    For Each objItem In m_arrCondiments
                        'Produce the reversing adjustment since
                        'we are refunding the transaction
                        dVal = dVal + objItem.m_dTotalValue
                    Next
                End If
                Return dVal
            End Get
        End Property

        ''' <summary>
        ''' A record of Nothing is ignored. Records with the same tax number add into one
        ''' cTaxItemRec, so two records of 0.50 and 0.30 add-on value for tax 1 leave a single entry
        ''' holding 0.80.
        ''' </summary>
        Public Sub AddTaxItem(ByVal objPLUTaxRec As EposDataImport.cReportingPlusTaxRec)
            Dim objTaxRec As cTaxItemRec
            If objPLUTaxRec IsNot Nothing Then
                If m_arrTaxes Is Nothing Then
                    m_arrTaxes = New System.Collections.Hashtable
                End If
                If m_arrTaxes.ContainsKey(objPLUTaxRec.m_iTaxNo) Then
                    objTaxRec = CType(m_arrTaxes(objPLUTaxRec.m_iTaxNo), cTaxItemRec)
                Else
                    objTaxRec = New cTaxItemRec()
                    objTaxRec.m_iTaxNo = objPLUTaxRec.m_iTaxNo
                    m_arrTaxes.Add(objPLUTaxRec.m_iTaxNo, objTaxRec)
                End If
                objTaxRec.m_dOriginal_AddOnAddValue += objPLUTaxRec.m_dAddOnValue
                objTaxRec.m_dRefund_AddOnAddValue += objPLUTaxRec.m_dRefund_AddOnValue
                objTaxRec.m_dOriginal_NonAddValue += objPLUTaxRec.m_dNonAddValue
                objTaxRec.m_dRefund_NonAddValue += objPLUTaxRec.m_dRefund_NonAddOnValue
            End If
        End Sub

        ''' <summary>
        ''' Merges the adjustment under szKey, which must not be Nothing since its length is read.
        ''' Only the first call for a key sets the number, line id, line number, service-charge flag
        ''' and, when a header record is given, its description and voucher details; every call adds
        ''' its quantity and values, so two calls with -1.00 leave -2.00 and quantity 2.
        ''' </summary>
        Public Sub AddAdjustmentItem(ByVal szKey As String, ByVal lAdjustmentNo As Long, ByVal iQty As Integer, ByVal dVal As Double, ByVal lPepperLineID As Long, ByVal lAdjustmentLineNum As Long, ByVal bIsServiceCharge As Boolean, ByVal objAdjustmentRec As EposDataImport.cReportingAdjustmentsRec, ByVal dOriginalValue As Double, ByVal dRefundValue As Double)
            Dim objAdjustRec As cAdjustmentItemRec
            Dim iLen As Integer
            iLen = szKey.Length
            If m_arrAdjustments Is Nothing Then
                m_arrAdjustments = New System.Collections.Hashtable
            End If
            If m_arrAdjustments.ContainsKey(szKey) Then
                objAdjustRec = CType(m_arrAdjustments(szKey), cAdjustmentItemRec)
            Else
                objAdjustRec = New cAdjustmentItemRec()
                objAdjustRec.m_lAdjustmentNo = lAdjustmentNo
                objAdjustRec.m_lPepperLineID = lPepperLineID
                objAdjustRec.m_lLineNum = lAdjustmentLineNum
                objAdjustRec.m_bIsServiceCharge = bIsServiceCharge
                If objAdjustmentRec IsNot Nothing Then
                    objAdjustRec.Description = objAdjustmentRec.m_szDescription
                    objAdjustRec.m_szVoucherCode = objAdjustmentRec.m_szVoucherCode
                    objAdjustRec.m_iVoucherSystem = objAdjustmentRec.m_iVoucherSystem
                End If
                m_arrAdjustments.Add(szKey, objAdjustRec)
            End If
            objAdjustRec.m_dOriginalValue += dOriginalValue
            objAdjustRec.m_dRefundValue += dRefundValue
            objAdjustRec.m_iQty += iQty
            objAdjustRec.m_dValue += dVal
        End Sub
    End Class
    ''' <summary>
    ''' Wrapper holding one refunded line in cSelectedTrans.m_arrItems.
    ''' </summary>
    Public Class cSelectedItems
        Public m_objItem As cRefundItemRec
    End Class

    ''' <summary>
    ''' Built lazily by DoOKMode when the first positive refund quantity is met and returned by
    ''' SelectedItem and GetTransaction; it stays Nothing when nothing was chosen, and a later pass
    ''' through DoOKMode on the same form appends to the same object.
    ''' </summary>
    Private m_objSelectedTrans As cSelectedTrans = Nothing
    ''' <summary>
    ''' Used by DisplayError to call itself again on the form's thread.
    ''' </summary>
    Private Delegate Sub DelegateDisplayError(ByVal szError As String)

    ''' <summary>
    ''' Which view the list shows; DoMode loads according to it and DoOKMode and DoExitMode branch
    ''' on it.
    ''' </summary>
    Private Enum eListMode
        eNONE = 0
        eTransactionHeader = 1
        eTransactionDetail = 2
    End Enum

    Private m_eCurrentListMode As eListMode = eListMode.eNONE
    ''' <summary>
    ''' When true, media lines are also listed as refundable rows; only GetTransaction sets it.
    ''' </summary>
    Private m_bAddMedias As Boolean = False
    ''' <summary>
    ''' Set when the header list showed more than one transaction, so cancelling from the details
    ''' goes back to that list instead of closing the form.
    ''' </summary>
    Private m_bMultiTransactions As Boolean = False
    Private m_objService As cEPOSDataImportRequests = Nothing
    ''' <summary>
    ''' Passed to GetReceipt when the details are loaded, so it must be set before DoMode runs in
    ''' detail mode.
    ''' </summary>
    Private m_lSelectedTransID As Long = 0
    ''' <summary>
    ''' Media lines of the loaded receipt, rebuilt on each detail load and copied whole into the
    ''' result rather than only those shown.
    ''' </summary>
    Private m_arrMedias As New ArrayList
    ''' <summary>
    ''' Header adjustment records of the receipt keyed by their line number; PLU discounts look them
    ''' up to get a description and voucher details.
    ''' </summary>
    Private m_arrAdjustments As New Hashtable
    ''' <summary>
    ''' Customer lines of the receipt; they are never listed and are copied whole into the result.
    ''' </summary>
    Private m_arrCustomers As New ArrayList
    ''' <summary>
    ''' When true, DoOKMode ignores the typed quantities and refunds the open quantity of every row.
    ''' </summary>
    Private m_bRefundAll As Boolean

    ''' <summary>
    ''' Starts in header mode and fetches nothing; LoadForm or GetTransaction starts the loading.
    ''' The service object built here from the global options carries every query this form makes.
    ''' </summary>
    Public Sub New(ByVal eQueryType As EposDataImport.eTransactionQuery, _
                    ByVal szVal As String,
                    ByVal bThisLocationOnly As Boolean,
                    ByVal bRefundAll As Boolean)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SetControlFonts()

        ' The dialog's automatic close time comes from the configured dialog timeout in seconds.
        Me.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
        Me.m_bThisLocationOnly = bThisLocationOnly
        m_eQueryType = eQueryType
        m_szVal = szVal
        m_bRefundAll = bRefundAll
        m_eCurrentListMode = eListMode.eTransactionHeader
        Me.lstTransactions.ShowOkCancelKeys = False
        Me.lstTransactions.ShowHeaders = True
        Me.WantExitButton = True
        m_objService = New cEPOSDataImportRequests(EposDataBase.cGlobalOptions.GetOption.CompanyCode, _
            EposDataBase.cGlobalOptions.GetOption.LocationCode, _
            mainModule.gblOptions.cThisECR, _
            mainModule.gblOptions.szAppPath, _
            EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
            EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
            mainModule.gblOptions.objLicenceInfo, _
            mainModule.gblOptions.szVersionString, _
            mainModule.gblOptions.objProxyDetails)
    End Sub

    ''' <summary>
    ''' Starts the loading on a separate thread before showing the dialog, so the form can appear
    ''' while the query runs. With bUnattended true no dialog is shown and the thread still runs.
    ''' </summary>
    Public Sub LoadForm(ByVal objOwner As System.Windows.Forms.IWin32Window, ByVal bUnattended As Boolean)
        Me.lstTransactions.NoRecordsText = EposDatabase.cusrTxt.Txt("Loading Transactions")
        Dim th As New System.Threading.Thread(AddressOf DoWork)
        th.Start()
        If bUnattended = False Then
            ShowDialog(objOwner)
        End If
    End Sub

    ''' <summary>
    ''' Can be reached from the loading thread; it then calls itself through Invoke on the form's
    ''' thread, and any exception from that call is swallowed so a failed report does not end the
    ''' worker. Hiding the list leaves the prompt text alone on screen.
    ''' </summary>
    Private Sub DisplayError(ByVal szError As String)
        If Me.InvokeRequired Then
            Dim d As New DelegateDisplayError(AddressOf DisplayError)
            Try
                Me.Invoke(d, New Object() {szError})
            Catch ex As Exception

            End Try
        Else
            Me.lstTransactions.Visible = False
            Me.Prompt = szError
        End If
    End Sub

    ''' <summary>
    ''' Outcome of GetTransaction: an error flag and text, plus the selection, which is Nothing when
    ''' no line was taken.
    ''' </summary>
    Public Class cGetTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_objTrans As frmRefundTransaction.cSelectedTrans
    End Class

    ''' <summary>
    ''' Loads one transaction by ID without user interaction and selects every open line. It keeps
    ''' the header only when exactly one record comes back, then runs DoMode in detail mode to build
    ''' the rows and DoOKMode to take them, which also closes the form with OK. A failed list query
    ''' sets the error fields but the detail load still runs.
    ''' </summary>
    Public Function GetTransaction(ByVal lTransID As Long, _
                                  ByVal bAddMedias As Boolean) As cGetTransactionResult

        Dim objTransRes As cGetTransactionResult
        Dim objResult As EposDataImport.cGetReceiptsListResult
        ' Mode, ID and media flag must be set before DoMode, which reads them to fetch and list
        ' the receipt.
        m_lSelectedTransID = lTransID
        m_eCurrentListMode = eListMode.eTransactionDetail
        m_bAddMedias = bAddMedias

        objTransRes = New cGetTransactionResult()
        ' Searches by the transaction number as text, with the same trailing arguments DoMode uses
        ' for the header search.
        objResult = Me.m_objService.GetTransactionList(EposDataImport.eTransactionQuery.TransactionNumber, CStr(m_lSelectedTransID), -1, 30, m_bThisLocationOnly)
        If objResult IsNot Nothing Then
            If objResult.m_bError = False Then
                If objResult.m_arrTransactions IsNot Nothing Then
                    If objResult.m_arrTransactions.Length > 0 AndAlso objResult.m_arrTransactions.Length = 1 Then
                        m_objSelTrans = objResult.m_arrTransactions(0)
                    End If
                End If
            Else
                objTransRes.m_bError = True
                objTransRes.m_szError = objResult.m_szError
            End If
        Else
            objTransRes.m_bError = True
            ' With no result object at all, the service's last exception text becomes the error.
            objTransRes.m_szError = Me.m_objService.LastException
        End If

        DoMode()
        ' Passing True takes the open quantity of every row, so the result covers all that remains
        ' of the transaction.
        DoOKMode(True)
        objTransRes.m_objTrans = m_objSelectedTrans
        Return objTransRes
    End Function

    ''' <summary>
    ''' Rebuilds the list for the current mode. In header mode it runs the search, and a single
    ''' match switches to detail mode without listing, which DoWork detects and calls DoMode again.
    ''' In detail mode it fetches the receipt, looks up an order for qualifying card lines, and
    ''' turns PLU, other and media lines into rows with an entry column for the refund quantity.
    ''' </summary>
    Private Sub DoMode()
        Dim bValid As Boolean
        Dim lngReceiptResults As EposDataImport.cGetReceiptResult
        Dim objCardTypeRegRec As EposDatabase.cInterfaces.cPepperInterface
        Dim cpPepper As cPepperRequests
        Dim objMedia As EposDatabase.cMedia
        Dim objPepperResult As cPepperRequests.cGetPepperOrderResult = Nothing


        Me.lstTransactions.ClearCols()
        Me.lstTransactions.ClearItems()
        ' Buttons start hidden and are shown again only once rows exist.
        WantOKButton = False
        WantAddNewButton = False
        Select Case m_eCurrentListMode
            Case eListMode.eTransactionHeader

                Dim lngResults As EposDataImport.cGetReceiptsListResult

                Title = "Transaction List"
                Me.lstTransactions.NoRecordsText = EposDatabase.cusrTxt.Txt("Loading Transactions")
                ' m_szVal is interpreted by the service according to m_eQueryType.
                lngResults = m_objService.GetTransactionList(m_eQueryType, m_szVal, -1, 30, m_bThisLocationOnly)

                Me.lstTransactions.NoRecordsText = EposDatabase.cusrTxt.Txt("No Transactions To Refund")

                If lngResults IsNot Nothing Then
                    If lngResults.m_bError = False Then
                        If lngResults.m_arrTransactions IsNot Nothing Then
                            If lngResults.m_arrTransactions.Length > 0 Then
                                WantOKButton = True
                                ' A single match skips the list: the mode becomes detail with the
                                ' ID and header stored, and the caller reruns DoMode to load its
                                ' receipt.
                                If lngResults.m_arrTransactions.Length = 1 Then
                                    m_eCurrentListMode = eListMode.eTransactionDetail
                                    m_lSelectedTransID = lngResults.m_arrTransactions(0).m_lTransID
                                    m_objSelTrans = lngResults.m_arrTransactions(0)
                                Else
                                    ' Several matches: each kept record becomes a row with the
                                    ' record in ItemData, which DoOKMode reads back when a row is
                                    ' chosen.
                                    m_bMultiTransactions = True
                                    Select Case m_eQueryType
                                        ' Order number and PepperOrderID searches show an OrderNo
                                        ' column and skip records whose transaction number is not
                                        ' above zero; other searches show a Type column instead
                                        ' and list every non-null record.
                                        Case EposDataImport.eTransactionQuery.OrderNumber
                                            Me.lstTransactions.AddCol(1, 1, "XXXXXXXXX", StringAlignment.Near, "Date")
                                            Me.lstTransactions.AddCol(2, 1, "XXXXXXXXX", StringAlignment.Near, "Time")
                                            Me.lstTransactions.AddCol(3, 1, "XXXXXXXXX", StringAlignment.Near, "TransNo")
                                            Me.lstTransactions.AddCol(4, 1, "XXXXXXXXX", StringAlignment.Near, "OrderNo")
                                            Me.lstTransactions.AddCol(5, 1, "XXXXXXXXX", StringAlignment.Near, "Track Type")
                                            Me.lstTransactions.AddCol(6, 1, "XXXXXXXXX", StringAlignment.Far, "Amount")
                                            Me.lstTransactions.SizeToCols(4)

                                            For Each objRec In lngResults.m_arrTransactions
                                                If objRec IsNot Nothing AndAlso objRec.m_lTransNo > 0 Then
                                                    Dim objLVItem As New CustomControl.RoundedListview.RoundedListViewItem()
                                                    objLVItem.SetItem(1, 1, EposDataBase.cUtilities.FormatDate(objRec.m_iSalDateDay, objRec.m_iSalDateMonth, objRec.m_iSalDateYear))
                                                    objLVItem.SetItem(2, 1, EposDataBase.cUtilities.FormatTime(objRec.m_iSalDateHour, objRec.m_iSalDateMin))
                                                    objLVItem.SetItem(3, 1, objRec.m_lTransNo)
                                                    objLVItem.SetItem(4, 1, objRec.m_szOrderNo)
                                                    objLVItem.SetItem(5, 1, EposDatabase.cTransaction.TrackTypeDescription(CType(objRec.m_iTrackType, EposDatabase.cTransaction.eTrackType), objRec.m_lTrackOffset))
                                                    objLVItem.SetItem(6, 1, EposDatabase.cUtilities.FormatVal(objRec.m_dTotal))
                                                    objLVItem.ItemData = objRec
                                                    Me.lstTransactions.Items.Add(objLVItem)
                                                End If
                                            Next
                                        Case EposDataImport.eTransactionQuery.PepperOrderID
                                            Me.lstTransactions.AddCol(1, 1, "XXXXXXXXX", StringAlignment.Near, "Date")
                                            Me.lstTransactions.AddCol(2, 1, "XXXXXXXXX", StringAlignment.Near, "Time")
                                            Me.lstTransactions.AddCol(3, 1, "XXXXXXXXX", StringAlignment.Near, "TransNo")
                                            Me.lstTransactions.AddCol(4, 1, "XXXXXXXXX", StringAlignment.Near, "OrderNo")
                                            Me.lstTransactions.AddCol(5, 1, "XXXXXXXXX", StringAlignment.Near, "Track Type")
                                            Me.lstTransactions.AddCol(6, 1, "XXXXXXXXX", StringAlignment.Far, "Amount")
                                            Me.lstTransactions.SizeToCols(4)

                                            For Each objRec In lngResults.m_arrTransactions
                                                If objRec IsNot Nothing AndAlso objRec.m_lTransNo > 0 Then
                                                    Dim objLVItem As New CustomControl.RoundedListview.RoundedListViewItem()
                                                    objLVItem.SetItem(1, 1, EposDataBase.cUtilities.FormatDate(objRec.m_iSalDateDay, objRec.m_iSalDateMonth, objRec.m_iSalDateYear))
                                                    objLVItem.SetItem(2, 1, EposDataBase.cUtilities.FormatTime(objRec.m_iSalDateHour, objRec.m_iSalDateMin))
                                                    objLVItem.SetItem(3, 1, objRec.m_lTransNo)
                                                    objLVItem.SetItem(4, 1, objRec.m_szOrderNo)
                                                    objLVItem.SetItem(5, 1, EposDatabase.cTransaction.TrackTypeDescription(CType(objRec.m_iTrackType, EposDatabase.cTransaction.eTrackType), objRec.m_lTrackOffset))
                                                    objLVItem.SetItem(6, 1, EposDatabase.cUtilities.FormatVal(objRec.m_dTotal))
                                                    objLVItem.ItemData = objRec
                                                    Me.lstTransactions.Items.Add(objLVItem)
                                                End If
                                            Next
                                        Case Else
                                            Me.lstTransactions.AddCol(1, 1, "XXXXXXXXX", StringAlignment.Near, "Date")
                                            Me.lstTransactions.AddCol(2, 1, "XXXXXXXXX", StringAlignment.Near, "Time")
                                            Me.lstTransactions.AddCol(3, 1, "XXXXXXXXX", StringAlignment.Near, "TransNo")
                                            Me.lstTransactions.AddCol(4, 1, "XXXXXXXXX", StringAlignment.Near, "Type")
                                            Me.lstTransactions.AddCol(5, 1, "XXXXXXXXX", StringAlignment.Far, "Amount")
                                            Me.lstTransactions.SizeToCols(4)
                                            For Each objRec In lngResults.m_arrTransactions
                                                If objRec IsNot Nothing Then
                                                    Dim objLVItem As New CustomControl.RoundedListview.RoundedListViewItem()
                                                    objLVItem.SetItem(1, 1, EposDataBase.cUtilities.FormatDate(objRec.m_iSalDateDay, objRec.m_iSalDateMonth, objRec.m_iSalDateYear))
                                                    objLVItem.SetItem(2, 1, EposDataBase.cUtilities.FormatTime(objRec.m_iSalDateHour, objRec.m_iSalDateMin))
                                                    objLVItem.SetItem(3, 1, objRec.m_lTransNo)
                                                    objLVItem.SetItem(4, 1, EposDatabase.cTransaction.TrackTypeDescription(CType(objRec.m_iTrackType, EposDatabase.cTransaction.eTrackType), objRec.m_lTrackOffset))
                                                    objLVItem.SetItem(5, 1, EposDatabase.cUtilities.FormatVal(objRec.m_dTotal))
                                                    objLVItem.ItemData = objRec
                                                    Me.lstTransactions.Items.Add(objLVItem)
                                                End If
                                            Next
                                    End Select
                                    Me.lstTransactions.SafeSetVisible(True)
                                    Me.lstTransactions.SafeInvalidate()
                                End If
                            Else
                                DisplayError("Transaction Not Found")
                            End If
                        Else
                            DisplayError("Transaction Not Found")
                        End If
                    Else
                        DisplayError(lngResults.m_szError)
                    End If
                Else
                    ' No reply object came back, so the service's last exception is shown when a
                    ' service exists.
                    If m_objService IsNot Nothing Then
                        DisplayError(m_objService.LastException)
                    End If
                End If
            Case eListMode.eTransactionDetail
                Dim bError As Boolean = False
                ' The list is emptied and the exit button hidden while the receipt loads;
                ' WantExitButton is set back to true at the end whatever the outcome.
                Me.lstTransactions.NoRecordsText = EposDatabase.cusrTxt.Txt("Loading Details")
                Me.lstTransactions.ClearItems()
                Me.lstTransactions.SafeInvalidate()
                WantOKButton = False
                WantExitButton = False
                Application.DoEvents()

                If bError = False Then
                    objMedia = New EposDatabase.cMedia()
                    objPepperResult = Nothing
                    Title = "Transaction Details"
                    lngReceiptResults = m_objService.GetReceipt(m_lSelectedTransID)

                    If lngReceiptResults IsNot Nothing Then
                        If lngReceiptResults.m_bError = False Then
                            ' A card record qualifies for an order lookup when it has a card
                            ' number and a non-empty hash and either the search was by
                            ' PepperOrderID, no search value was given, or its card number equals
                            ' the search value. Only qualifying records with card type 21 are then
                            ' looked up.
                            If lngReceiptResults.m_arrCardTypes IsNot Nothing AndAlso lngReceiptResults.m_arrCardTypes.Length > 0 Then
                                For Each objCardTypeRec In lngReceiptResults.m_arrCardTypes
                                    If objCardTypeRec IsNot Nothing Then
                                        If objCardTypeRec.m_szCardNo IsNot Nothing AndAlso objCardTypeRec.m_szCardNoHash IsNot Nothing AndAlso objCardTypeRec.m_szCardNoHash.Length > 0 Then
                                            bValid = False
                                            Select Case m_eQueryType
                                                Case EposDataImport.eTransactionQuery.PepperOrderID
                                                    bValid = True
                                                Case Else
                                                    If m_szVal.Length > 0 Then
                                                        If objCardTypeRec.m_szCardNo = m_szVal Then
                                                            bValid = True
                                                        End If
                                                    Else
                                                        bValid = True
                                                    End If
                                            End Select
                                            If bValid AndAlso objCardTypeRec.m_iCardType = 21 Then
                                                objCardTypeRegRec = CType(New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.PepperInterface, mainModule.gblOptions.szAppPath), EposDatabase.cInterfaces.cPepperInterface)
                                                cpPepper = New cPepperRequests(mainModule.gblOptions.cThisECR.EcrNo, mainModule.gblOptions.cThisECR.Description, mainModule.gblOptions.cThisECR.PepperTerminalCode, mainModule.gblOptions.szAppPath, objCardTypeRegRec.URL, objCardTypeRegRec.ApplicationID, objCardTypeRegRec.APIToken, objCardTypeRegRec.LocationID, objCardTypeRegRec.TimeOut, EposDataBase.cGlobalOptions.GetOption.LocationCode, EposDataBase.cGlobalOptions.GetOption.CompanyCode, mainModule.gblOptions.szVersionString)
                                                ' The hash is passed as the order identifier. On
                                                ' success the order is kept for matching receipt
                                                ' lines to order lines; on failure the error is
                                                ' shown and bError stops the rows being built,
                                                ' though the remaining card records are still
                                                ' examined. When several cards qualify, the last
                                                ' lookup's result is the one used.
                                                objPepperResult = cpPepper.GetOrder(objCardTypeRec.m_szCardNoHash, objCardTypeRegRec.NotificationURL, EposDatabase.cLog.eLogType.ecrToPepper)
                                                If objPepperResult.m_bError = False Then
                                                    m_szPepperOrderID = objCardTypeRec.m_szCardNoHash
                                                    m_szPepperUserID = objCardTypeRec.m_szCardNo
                                                Else
                                                    DisplayError(objPepperResult.m_szError)
                                                    bError = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            Me.lstTransactions.NoRecordsText = EposDatabase.cusrTxt.Txt("No Details To Show")
                            ' The form-level lists are cleared so a reload, such as going back to
                            ' the header list and picking another transaction, does not mix lines
                            ' from two receipts.
                            m_arrMedias.Clear()
                            m_arrCustomers.Clear()
                            m_arrAdjustments.Clear()
                            Me.lstTransactions.AddCol(1, 1, "XXX", StringAlignment.Near, "Qty")
                            Me.lstTransactions.AddCol(2, 1, "XXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                            Me.lstTransactions.AddCol(3, 1, "0000.00", StringAlignment.Far, "Discount")
                            Me.lstTransactions.AddCol(4, 1, "0000.00", StringAlignment.Far, "Value")
                            Me.lstTransactions.AddCol(5, 1, "0000.00", StringAlignment.Far, "Tax")
                            Me.lstTransactions.AddCol(6, 1, "0000.00", StringAlignment.Far, "Total")
                            Me.lstTransactions.AddCol(7, 1, "XXXXXXX", StringAlignment.Near, "Refund", CustomControl.RoundedListview.eColType.eEntry)
                            Me.lstTransactions.SizeToCols(2)
                            Me.lstTransactions.NoRecordsText = EposDatabase.cusrTxt.Txt("No Items To Refund")
                            If bError = False Then
                                ' objAddedItems holds the order lines already matched, keyed by
                                ' line ID, and is passed to each FindItem call so later searches
                                ' receive it. arrCondiments collects every row to display: PLU
                                ' lines, non-internal other lines and, when m_bAddMedias is set,
                                ' media lines.
                                Dim objAddedItems As New System.Collections.Hashtable()
                                Dim objLVItem As CustomControl.RoundedListview.RoundedListViewItem
                                Dim arrCondiments As New ArrayList()
                                ' OK is shown only when the receipt has at least one PLU line;
                                ' other, customer and media lines are still processed below either
                                ' way.
                                If lngReceiptResults.m_arrPlus IsNot Nothing AndAlso lngReceiptResults.m_arrPlus.Length >= 1 Then
                                    WantOKButton = True
                                    ' Header adjustments are stored first so each PLU discount
                                    ' below can find its record by line number; when line numbers
                                    ' repeat, the first record is kept.
                                    If lngReceiptResults.m_arrAdjustments IsNot Nothing AndAlso lngReceiptResults.m_arrAdjustments.Length > 0 Then
                                        For Each objAdjustRec In lngReceiptResults.m_arrAdjustments
                                            If objAdjustRec IsNot Nothing Then
                                                If Not m_arrAdjustments.ContainsKey(objAdjustRec.m_lLineNum) Then
                                                    m_arrAdjustments.Add(objAdjustRec.m_lLineNum, objAdjustRec)
                                                End If
                                            End If
                                        Next
                                    End If
                                    For Each objPluRec In lngReceiptResults.m_arrPlus
                                        If objPluRec IsNot Nothing Then
                                            Dim objRefundItem As cRefundItemRec
                                            Dim iQty As Integer
                                            Dim dValue As Double
                                            Dim objPepperOrderItm As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem = Nothing
                                            If objPepperResult IsNot Nothing AndAlso objPepperResult.m_objOrder IsNot Nothing Then
                                                ' Matches the PLU to an order line by type, PLU
                                                ' number, quantity, value, condiment flag and
                                                ' discounts; a matched line is added to
                                                ' objAddedItems once.
                                                objPepperOrderItm = objPepperResult.m_objOrder.FindItem(EposDatabase.cTransItem.eLineTypes.ecrPluItem, objPluRec.m_lPluNo, objPluRec.m_iQty, objPluRec.m_dTotalValue, objAddedItems, objPluRec.m_bIsCondiment, objPluRec.m_arrPLUDisc)
                                                If objPepperOrderItm IsNot Nothing AndAlso Not objAddedItems.ContainsKey(objPepperOrderItm.m_lPepperLineID) Then
                                                    objAddedItems.Add(objPepperOrderItm.m_lPepperLineID, objPepperOrderItm)
                                                End If
                                            End If
                                            ' Open quantity and value are the sale plus any refund
                                            ' amounts recorded on the line; e.g. m_iQty 3 with
                                            ' m_iRefundQty -1 gives 2, which becomes the most the
                                            ' user can enter for that row.
                                            iQty = objPluRec.m_iQty + objPluRec.m_iRefundQty
                                            dValue = objPluRec.m_dTotalValue + objPluRec.m_dRefundValue
                                            objRefundItem = New cRefundItemRec()
                                            objRefundItem.m_lLineNum = objPluRec.m_lLineNum
                                            objRefundItem.m_iQty = iQty
                                            objRefundItem.m_iOriginalQty = objPluRec.m_iQty
                                            objRefundItem.m_dOriginalValue = objPluRec.m_dTotalValue
                                            objRefundItem.m_szDescription = objPluRec.m_szDescription
                                            objRefundItem.m_dAdjustmentsValue = objPluRec.m_dAdjustmentsValue
                                            objRefundItem.m_dTaxNonAddValue = objPluRec.m_dTaxNonAddValue
                                            objRefundItem.m_dTaxAddOnValue = objPluRec.m_dTaxAddOnValue
                                            objRefundItem.m_dTotalValue = dValue
                                            objRefundItem.m_lPluNo = objPluRec.m_lPluNo
                                            objRefundItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.ecrPluItem
                                            objRefundItem.m_iPriceLevel = objPluRec.m_iPriceLevel
                                            objRefundItem.m_dCompValue = objPluRec.m_dCompValue
                                            objRefundItem.m_dServiceChargeValue = objPluRec.m_dServiceChargeValue
                                            objRefundItem.m_dStockQty = objPluRec.m_dStockQty
                                            objRefundItem.m_dWeight = objPluRec.m_dWeight
                                            objRefundItem.m_iSeatingArea = objPluRec.m_iSeatingArea
                                            objRefundItem.m_iModifierNo = objPluRec.m_iModifierNo
                                            objRefundItem.m_iManagerOveride = objPluRec.m_iManagerOveride
                                            ' Line key and parent key come from the receipt's line
                                            ' numbers; DoOKMode hangs a condiment under the
                                            ' selected line whose key equals the condiment's
                                            ' parent key.
                                            objRefundItem.m_lLineKey = objPluRec.m_lLineNum
                                            objRefundItem.m_lParentLineKey = objPluRec.m_iLinkedLineNum
                                            objRefundItem.m_bCondiment = objPluRec.m_bIsCondiment
                                            objRefundItem.m_dSetMenuDeduction = objPluRec.m_dSetMenuDeduction
                                            objRefundItem.m_dSetMenuAdjustments = objPluRec.m_dSetMenuAdjustments
                                            objRefundItem.m_dDRSValue = objPluRec.m_dDRSValue
                                            objRefundItem.m_iDRSRate = objPluRec.m_iDRSCat

                                            ' Card details come from the card record with the same
                                            ' line number; when several match, the last one wins.
                                            If lngReceiptResults.m_arrCardTypes IsNot Nothing Then
                                                For Each objCardTypeRec In lngReceiptResults.m_arrCardTypes
                                                    If objCardTypeRec.m_lLineNum = objRefundItem.m_lLineNum Then
                                                        objRefundItem.m_szCardNoUsed = objCardTypeRec.m_szCardNo
                                                        objRefundItem.m_szCardNoHash = objCardTypeRec.m_szCardNoHash
                                                    End If
                                                Next
                                            End If
                                            If objPepperOrderItm IsNot Nothing Then
                                                objRefundItem.m_lPepperLineID = objPepperOrderItm.m_lPepperLineID
                                            End If
                                            If objPluRec.m_arrPLUTax IsNot Nothing Then
                                                For Each objTaxRec In objPluRec.m_arrPLUTax
                                                    objRefundItem.AddTaxItem(objTaxRec)
                                                Next
                                            End If
                                            ' Each discount is merged into the line under its
                                            ' adjustment line number. The stored value is total
                                            ' plus refund value, the header record supplies
                                            ' description and voucher details when found, and the
                                            ' order adjustment ID is searched only when the line
                                            ' matched an order line, otherwise staying 0.
                                            If objPluRec.m_arrPLUDisc IsNot Nothing Then
                                                Dim objAdjustmentRec As EposDataImport.cReportingAdjustmentsRec
                                                Dim dAdjVal As Double
                                                Dim lngAdjPepperLineID As Long
                                                For Each objAdjustRec In objPluRec.m_arrPLUDisc
                                                    objAdjustmentRec = Nothing
                                                    If m_arrAdjustments.ContainsKey(objAdjustRec.m_lAdjustmentLineNum) Then
                                                        objAdjustmentRec = CType(m_arrAdjustments(objAdjustRec.m_lAdjustmentLineNum), EposDataImport.cReportingAdjustmentsRec)
                                                    End If
                                                    dAdjVal = objAdjustRec.m_dTotalValue + objAdjustRec.m_dRefundValue
                                                    lngAdjPepperLineID = 0
                                                    If objPepperOrderItm IsNot Nothing Then
                                                        Dim objAdjust As cPepperRequests.cPosLinkOrder.cPosLinkAdjustmentTotal
                                                        objAdjust = objPepperOrderItm.FindAdjustment(objAdjustRec.m_lAdjustmentNo, objAdjustRec.m_dTotalValue)
                                                        If objAdjust IsNot Nothing Then
                                                            lngAdjPepperLineID = objAdjust.PepperLineID
                                                        End If
                                                    End If
                                                    objRefundItem.AddAdjustmentItem(CType(objAdjustRec.m_lAdjustmentLineNum, String), objAdjustRec.m_lAdjustmentNo, 1, dAdjVal, lngAdjPepperLineID, objAdjustRec.m_lAdjustmentLineNum, objAdjustRec.m_bIsServiceCharge, objAdjustmentRec, objAdjustRec.m_dTotalValue, objAdjustRec.m_dRefundValue)
                                                Next
                                            End If

                                            If lngReceiptResults.m_arrFiscalInfo IsNot Nothing Then
                                                For Each objFiscalRec In lngReceiptResults.m_arrFiscalInfo
                                                    If objFiscalRec.m_lLineNum = objRefundItem.m_lLineNum Then
                                                        objRefundItem.AddFiscalInfo(objFiscalRec)
                                                    End If
                                                Next
                                            End If

                                            ' PLU lines are always added to the display list.
                                            arrCondiments.Add(objRefundItem)
                                        End If
                                    Next
                                End If
                                ' Other lines take their line type from the record, carry no tax
                                ' or adjustments, and use the offset as their PLU number.
                                If lngReceiptResults.m_arrOthers IsNot Nothing Then
                                    For Each objOthersRec In lngReceiptResults.m_arrOthers
                                        If objOthersRec IsNot Nothing Then

                                            Dim objPepperOrderItm As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem = Nothing
                                            If objPepperResult IsNot Nothing AndAlso objPepperResult.m_objOrder IsNot Nothing Then
                                                ' Other lines are matched to order lines with PLU
                                                ' number 0, quantity 1 and no discounts.
                                                objPepperOrderItm = objPepperResult.m_objOrder.FindItem(CType(objOthersRec.m_iItemType, EposDatabase.cTransItem.eLineTypes), 0, 1, objOthersRec.m_dTotalValue, objAddedItems, False, Nothing)
                                                If objPepperOrderItm IsNot Nothing AndAlso Not objAddedItems.ContainsKey(objPepperOrderItm.m_lPepperLineID) Then
                                                    objAddedItems.Add(objPepperOrderItm.m_lPepperLineID, objPepperOrderItm)
                                                End If
                                            End If

                                            Dim iQty As Integer = objOthersRec.m_iQty + objOthersRec.m_iRefundQty
                                            Dim dValue As Double = objOthersRec.m_dTotalValue + objOthersRec.m_dRefundValue
                                            Dim objRefundItem As cRefundItemRec = New cRefundItemRec()
                                            objRefundItem.m_lLineNum = objOthersRec.m_lLineNum
                                            objRefundItem.m_iQty = iQty
                                            objRefundItem.m_iOriginalQty = objOthersRec.m_iQty
                                            objRefundItem.m_dOriginalValue = objOthersRec.m_dTotalValue
                                            objRefundItem.m_szDescription = objOthersRec.m_szDescription
                                            objRefundItem.m_dAdjustmentsValue = 0D
                                            objRefundItem.m_dTaxNonAddValue = 0.0#
                                            objRefundItem.m_dTaxAddOnValue = 0.0#
                                            objRefundItem.m_dTotalValue = dValue
                                            objRefundItem.m_lPluNo = objOthersRec.m_lOffset
                                            objRefundItem.m_eLineType = CType(objOthersRec.m_iItemType, EposDatabase.cTransItem.eLineTypes)
                                            objRefundItem.m_iPriceLevel = 0
                                            objRefundItem.m_dCompValue = 0D
                                            objRefundItem.m_dServiceChargeValue = 0D
                                            objRefundItem.m_dStockQty = objOthersRec.m_iQty
                                            objRefundItem.m_dWeight = 0D
                                            objRefundItem.m_iSeatingArea = 0
                                            objRefundItem.m_iModifierNo = 0
                                            objRefundItem.m_iManagerOveride = 0
                                            objRefundItem.m_lLineKey = objOthersRec.m_lLineNum
                                            objRefundItem.m_lParentLineKey = 0
                                            objRefundItem.m_bCondiment = False
                                            objRefundItem.m_szCardNoUsed = ""
                                            objRefundItem.m_szCardNoHash = ""
                                            objRefundItem.m_lReasonCode = objOthersRec.m_iReasonCode
                                            ' Internal items get no card, order or fiscal details
                                            ' and are not added to the display list, so they
                                            ' cannot be refunded from this form.
                                            If objRefundItem.m_eLineType <> EposDatabase.cTransItem.eLineTypes.ecrInternalItem Then
                                                If lngReceiptResults.m_arrCardTypes IsNot Nothing Then
                                                    For Each objCardTypeRec In lngReceiptResults.m_arrCardTypes
                                                        If objCardTypeRec.m_lLineNum = objOthersRec.m_lLineNum Then
                                                            objRefundItem.m_szCardNoUsed = objCardTypeRec.m_szCardNo
                                                            objRefundItem.m_szCardNoHash = objCardTypeRec.m_szCardNoHash
                                                        End If
                                                    Next
                                                End If
                                                If objPepperOrderItm IsNot Nothing Then
                                                    objRefundItem.m_lPepperLineID = objPepperOrderItm.m_lPepperLineID
                                                End If
                                                If lngReceiptResults.m_arrFiscalInfo IsNot Nothing Then
                                                    For Each objFiscalRec In lngReceiptResults.m_arrFiscalInfo
                                                        If objFiscalRec.m_lLineNum = objRefundItem.m_lLineNum Then
                                                            objRefundItem.AddFiscalInfo(objFiscalRec)
                                                        End If
                                                    Next
                                                End If
                                                arrCondiments.Add(objRefundItem)
                                            End If
                                        End If
                                    Next
                                End If
                                ' Customer lines keep only their identity, value, manager override
                                ' and card fields; they are never shown and go into the result as
                                ' a whole.
                                If lngReceiptResults.m_arrCustomers IsNot Nothing Then
                                    For Each objCustomerRec In lngReceiptResults.m_arrCustomers
                                        If objCustomerRec IsNot Nothing Then
                                            Dim objRefundItem As cRefundItemRec = New cRefundItemRec()
                                            objRefundItem.m_lLineNum = objCustomerRec.m_lLineNum
                                            objRefundItem.m_dOriginalValue = objCustomerRec.m_dTotalValue
                                            objRefundItem.m_szDescription = objCustomerRec.m_szDescription
                                            objRefundItem.m_dTotalValue = objCustomerRec.m_dTotalValue
                                            objRefundItem.m_lCustomerNo = objCustomerRec.m_lCustomerNo
                                            objRefundItem.m_eLineType = CType(objCustomerRec.m_iItemType, EposDatabase.cTransItem.eLineTypes)
                                            objRefundItem.m_iManagerOveride = CType(objCustomerRec.m_lManagerOveride, Integer)
                                            objRefundItem.m_lLineKey = objCustomerRec.m_lLineNum
                                            objRefundItem.m_szCardNoUsed = objCustomerRec.m_szCardNoUsed
                                            objRefundItem.m_szCardNoHash = objCustomerRec.m_szCardNoHash
                                            m_arrCustomers.Add(objRefundItem)
                                        End If
                                    Next
                                End If

                                ' Each media line becomes a row with open quantity 1 whatever its
                                ' original quantity, and its value and base value are sale plus
                                ' refund amounts.
                                If lngReceiptResults.m_arrMedias IsNot Nothing AndAlso lngReceiptResults.m_arrMedias.Length > 0 Then
                                    For Each objMediaRec In lngReceiptResults.m_arrMedias
                                        If objMediaRec IsNot Nothing Then

                                            Dim objPepperOrderItm As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem = Nothing
                                            If objPepperResult IsNot Nothing AndAlso objPepperResult.m_objOrder IsNot Nothing Then
                                                objPepperOrderItm = objPepperResult.m_objOrder.FindItem(EposDatabase.cTransItem.eLineTypes.ecrMediaItem, objMediaRec.m_iMediaNo, 1, objMediaRec.m_dTotalValue, objAddedItems, False, Nothing)
                                                If objPepperOrderItm IsNot Nothing AndAlso Not objAddedItems.ContainsKey(objPepperOrderItm.m_lPepperLineID) Then
                                                    objAddedItems.Add(objPepperOrderItm.m_lPepperLineID, objPepperOrderItm)
                                                End If
                                            End If
                                            Dim iQty As Integer = 1
                                            Dim dValue As Double = objMediaRec.m_dTotalValue + objMediaRec.m_dRefundValue
                                            Dim dBaseValue As Double = objMediaRec.m_dMediaBaseValue + objMediaRec.m_dRefundMediaBaseValue
                                            Dim objRefundItem As cRefundItemRec = New cRefundItemRec()
                                            objRefundItem.m_lLineNum = objMediaRec.m_lLineNum
                                            objRefundItem.m_iQty = iQty
                                            objRefundItem.m_iOriginalQty = objMediaRec.m_iQty
                                            objRefundItem.m_dOriginalValue = objMediaRec.m_dTotalValue
                                            objRefundItem.m_szDescription = objMediaRec.m_szDescription
                                            objRefundItem.m_dAdjustmentsValue = 0D
                                            objRefundItem.m_dTaxNonAddValue = 0.0#
                                            objRefundItem.m_dTaxAddOnValue = 0.0#
                                            objRefundItem.m_dTotalValue = dValue
                                            objRefundItem.m_lPluNo = objMediaRec.m_iMediaNo
                                            ' Change lines get the change line type so they stay
                                            ' apart from ordinary media lines.
                                            If objMediaRec.m_bIsChange Then
                                                objRefundItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.ecrChange
                                            Else
                                                objRefundItem.m_eLineType = EposDatabase.cTransItem.eLineTypes.ecrMediaItem
                                            End If
                                            objRefundItem.m_iPriceLevel = 0
                                            objRefundItem.m_dCompValue = 0D
                                            objRefundItem.m_dServiceChargeValue = 0D
                                            objRefundItem.m_dStockQty = objMediaRec.m_iQty
                                            objRefundItem.m_dWeight = 0D
                                            objRefundItem.m_iSeatingArea = 0
                                            objRefundItem.m_iModifierNo = 0
                                            objRefundItem.m_iManagerOveride = 0
                                            objRefundItem.m_lLineKey = objMediaRec.m_lLineNum
                                            objRefundItem.m_lParentLineKey = 0
                                            objRefundItem.m_bCondiment = False
                                            objRefundItem.m_dMediaBaseValue = dBaseValue
                                            objRefundItem.m_szVoucherCode = objMediaRec.m_szVoucherCode
                                            objRefundItem.m_iVoucherSystem = objMediaRec.m_iVoucherSystem
                                            objRefundItem.m_szCardNoHash = objMediaRec.m_szCardNoHash
                                            objRefundItem.m_szReference = objMediaRec.m_szReference
                                            Dim objMediaRecord As EposDatabase.cMediaRec
                                            ' The media type is filled only when the media number
                                            ' is found in the media cache; otherwise it keeps its
                                            ' default.
                                            objMediaRecord = objMedia.FindCache(objMediaRec.m_iMediaNo)
                                            If objMediaRecord IsNot Nothing Then
                                                objRefundItem.m_eMediaType = objMediaRecord.MediaType
                                            End If
                                            If objPepperOrderItm IsNot Nothing Then
                                                objRefundItem.m_lPepperLineID = objPepperOrderItm.m_lPepperLineID
                                            End If
                                            If lngReceiptResults.m_arrFiscalInfo IsNot Nothing Then
                                                For Each objFiscalRec In lngReceiptResults.m_arrFiscalInfo
                                                    If objFiscalRec.m_lLineNum = objRefundItem.m_lLineNum Then
                                                        objRefundItem.AddFiscalInfo(objFiscalRec)
                                                    End If
                                                Next
                                            End If
                                            ' Media lines are shown only when m_bAddMedias is set,
                                            ' but all of them are kept in m_arrMedias for the
                                            ' result.
                                            If m_bAddMedias Then
                                                arrCondiments.Add(objRefundItem)
                                            End If
                                            m_arrMedias.Add(objRefundItem)
                                        End If
                                    Next
                                End If
                                ' Each row shows the original discount, one unit's value, the tax,
                                ' and one unit's total with discount, plus a refund entry starting
                                ' at 0 and capped at the open quantity. E.g. original value 10.00
                                ' for 2 units with discount -1.00 shows Value 5.00 and Total 4.50.
                                If arrCondiments.Count > 0 Then
                                    For Each objRefundItem As cRefundItemRec In arrCondiments
                                        objLVItem = New CustomControl.RoundedListview.RoundedListViewItem()
                                        objLVItem.SetItem(1, 1, objRefundItem.m_iQty)
                                        objLVItem.SetItem(2, 1, objRefundItem.m_szDescription)
                                        objLVItem.SetItem(3, 1, EposDatabase.cUtilities.FormatVal(CDbl(objRefundItem.OriginalAdjustmentsTotal)))
                                        objLVItem.SetItem(4, 1, EposDatabase.cUtilities.FormatVal(CDbl(objRefundItem.ValueOf1)))
                                        objLVItem.SetItem(5, 1, EposDatabase.cUtilities.FormatVal(Math.Round(objRefundItem.m_dTaxNonAddValue + objRefundItem.m_dTaxAddOnValue, 2)))
                                        ' Any non-zero original quantity counts as true; zero
                                        ' shows 0.00 rather than dividing by zero.
                                        If objRefundItem.m_iOriginalQty Then
                                            objLVItem.SetItem(6, 1, EposDatabase.cUtilities.FormatVal(CDbl(Math.Round((objRefundItem.OriginalAdjustmentsTotal + objRefundItem.m_dOriginalValue) / objRefundItem.m_iOriginalQty, 2))))
                                        Else
                                            objLVItem.SetItem(6, 1, "0.00")
                                        End If
                                        objLVItem.SetItem(7, 1, 0)
                                        objLVItem.SetMaxVal(7, 1, objRefundItem.m_iQty)
                                        objLVItem.ItemData = objRefundItem
                                        Me.lstTransactions.Items.Add(objLVItem)
                                    Next
                                    ' The add-new button is relabelled and, when pressed, calls
                                    ' DoOKMode(True) to take every open quantity.
                                    AddNewButtonText = "Refund All"
                                    WantAddNewButton = True
                                Else
                                    WantAddNewButton = False
                                    DisplayError("No Items To Refund")
                                End If
                                Me.lstTransactions.SafeInvalidate()
                            End If

                        Else
                            DisplayError(lngReceiptResults.m_szError)
                        End If
                    Else
                        If m_objService IsNot Nothing Then
                            DisplayError(m_objService.LastException)
                        End If
                    End If
                End If
                WantExitButton = True
        End Select
    End Sub
    ''' <summary>
    ''' Runs on the thread started by LoadForm. When the first pass changed the mode, which happens
    ''' when the header search found exactly one transaction, a second pass loads that transaction's
    ''' details.
    ''' </summary>
    Private Sub DoWork()
        Dim eOldMode As eListMode
        eOldMode = m_eCurrentListMode
        DoMode()
        If eOldMode <> m_eCurrentListMode Then
            DoMode()
        End If
    End Sub

    ''' <summary>
    ''' Handles this form's own Load event; only the list padding is set here.
    ''' </summary>
    Private Sub frmCashDec_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lstTransactions.ItemPadding = 15
    End Sub

    ''' <summary>
    ''' Refund selection built by DoOKMode; Nothing until at least one positive quantity has been
    ''' taken.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As cSelectedTrans
        Get
            Return m_objSelectedTrans
        End Get
    End Property

    ''' <summary>
    ''' Acts on OK for the current mode. In header mode it stores the chosen row's transaction and,
    ''' through eOldMode, switches to detail mode and reloads. In detail mode it turns each row with
    ''' a positive quantity into a refunded line, attaches condiments to parents, adds all medias
    ''' and customers when any line was taken, and closes with OK.
    ''' </summary>
    Private Sub DoOKMode(ByVal bRefundAll As Boolean)
        Dim objLVItem As CustomControl.RoundedListview.RoundedListViewItem
        Dim eOldMode As eListMode
        eOldMode = m_eCurrentListMode
        Select Case m_eCurrentListMode
            Case eListMode.eTransactionHeader
                objLVItem = Me.lstTransactions.SelectedItem()
                If objLVItem IsNot Nothing Then

                    m_objSelTrans = CType(objLVItem.ItemData, EposDataImport.cReportingTransRec)
                    If m_objSelTrans IsNot Nothing Then
                        ' eOldMode here holds the target mode; the check at the end sees it differ
                        ' from the current mode, makes it current and calls DoMode to load the
                        ' details.
                        eOldMode = eListMode.eTransactionDetail
                        m_lSelectedTransID = m_objSelTrans.m_lTransID
                    End If
                End If

            Case eListMode.eTransactionDetail
                Dim iQty As Integer = 0
                Dim iNextItem As Integer = 0
                Dim objNewItems As New ArrayList()

                For Each objLVItem In Me.lstTransactions.Items
                    Dim objItemRec As cRefundItemRec = CType(objLVItem.ItemData, cRefundItemRec)
                    Try
                        ' Entry text that does not convert counts as 0, so that row is skipped.
                        iQty = CInt(objLVItem.Item(7, 1))
                    Catch ex As Exception
                        iQty = 0
                    End Try
                    ' Either flag makes every row use its full open quantity, whatever was typed.
                    If bRefundAll Or m_bRefundAll = True Then
                        iQty = objItemRec.m_iQty
                    End If
                    If iQty > 0 Then
                        If m_objSelectedTrans Is Nothing Then
                            m_objSelectedTrans = New cSelectedTrans()
                            m_objSelectedTrans.m_szPepperUserID = m_szPepperUserID
                            m_objSelectedTrans.m_szPepperOrderID = m_szPepperOrderID

                        End If
                        If m_objSelectedTrans.m_objTransaction Is Nothing Then
                            m_objSelectedTrans.m_objTransaction = m_objSelTrans
                        End If
                        ' Factor is refund quantity over open quantity; e.g. 1 of 3 open with open
                        ' value 9.00 gives about 0.3333 and a refund value of 3.00 after rounding
                        ' to two places. Refunding the whole open quantity keeps factor 1, sets
                        ' the full-quantity flag and copies the open value unrounded.
                        objItemRec.m_dRefundFactor = 1D
                        objItemRec.m_iRefundQty = iQty
                        If iQty <> objItemRec.m_iQty Then
                            objItemRec.m_dRefundFactor = iQty / objItemRec.m_iQty
                            objItemRec.m_dRefundValue = Math.Round(CDbl(objItemRec.m_dTotalValue) * objItemRec.m_dRefundFactor, 2)
                        Else
                            objItemRec.m_bRefundingFullQty = True
                            objItemRec.m_dRefundValue = objItemRec.m_dTotalValue
                        End If
                        ' Condiments are held back until every row has been read, so their parents
                        ' are already in m_arrItems whatever the row order.
                        If objItemRec.m_bCondiment Then

                            objNewItems.Add(objItemRec)
                        Else
                            If m_objSelectedTrans.m_arrItems Is Nothing Then
                                iNextItem = 0
                            Else
                                iNextItem = m_objSelectedTrans.m_arrItems.Length
                            End If
                            ReDim Preserve m_objSelectedTrans.m_arrItems(iNextItem)
                            m_objSelectedTrans.m_arrItems(iNextItem) = New cSelectedItems()
                            m_objSelectedTrans.m_arrItems(iNextItem).m_objItem = objItemRec
                        End If
                    End If
                Next

                ' A condiment goes under the first selected line whose key is above zero and
                ' equals its parent key. Without one it becomes a top-level entry, and since the
                ' search runs over m_arrItems as it grows, a later condiment can attach to such an
                ' entry.
                If objNewItems.Count > 0 Then
                    For Each objRefundItem As frmRefundTransaction.cRefundItemRec In objNewItems
                        Dim bFound As Boolean = False
                        If m_objSelectedTrans.m_arrItems IsNot Nothing Then
                            For Each objItemRec As cSelectedItems In m_objSelectedTrans.m_arrItems
                                If objItemRec.m_objItem IsNot Nothing Then
                                    If objItemRec.m_objItem.m_lLineKey > 0 AndAlso objItemRec.m_objItem.m_lLineKey = objRefundItem.m_lParentLineKey Then
                                        objItemRec.m_objItem.AddCondimentItem(objRefundItem)
                                        bFound = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        If bFound = False Then
                            If m_objSelectedTrans.m_arrItems Is Nothing Then
                                iNextItem = 0
                            Else
                                iNextItem = m_objSelectedTrans.m_arrItems.Length
                            End If
                            ReDim Preserve m_objSelectedTrans.m_arrItems(iNextItem)
                            m_objSelectedTrans.m_arrItems(iNextItem) = New cSelectedItems()
                            m_objSelectedTrans.m_arrItems(iNextItem).m_objItem = objRefundItem
                        End If
                    Next
                End If
                ' Medias and customers are added only when at least one line is refunded, and all
                ' of them are added, not only those shown as rows.
                If m_objSelectedTrans IsNot Nothing AndAlso m_objSelectedTrans.m_arrItems IsNot Nothing AndAlso m_objSelectedTrans.m_arrItems.Length > 0 Then
                    For Each objRefundItem As cRefundItemRec In m_arrMedias
                        If m_objSelectedTrans.m_arrMedias Is Nothing Then
                            iNextItem = 0
                        Else
                            iNextItem = m_objSelectedTrans.m_arrMedias.Length
                        End If
                        ReDim Preserve m_objSelectedTrans.m_arrMedias(iNextItem)
                        m_objSelectedTrans.m_arrMedias(iNextItem) = objRefundItem
                    Next
                    For Each objRefundItem As cRefundItemRec In m_arrCustomers
                        If m_objSelectedTrans.m_arrCustomers Is Nothing Then
                            iNextItem = 0
                        Else
                            iNextItem = m_objSelectedTrans.m_arrCustomers.Length
                        End If
                        ReDim Preserve m_objSelectedTrans.m_arrCustomers(iNextItem)
                        m_objSelectedTrans.m_arrCustomers(iNextItem) = objRefundItem
                    Next
                End If
                ' Closes even when no quantity was entered, in which case SelectedItem returns
                ' Nothing unless an earlier pass created the selection.
                CloseForm(System.Windows.Forms.DialogResult.OK)
        End Select
        If eOldMode <> m_eCurrentListMode Then
            m_eCurrentListMode = eOldMode
            DoMode()
        End If
    End Sub



    Private Sub lstMedias_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstTransactions.OnCancelPressed
        DoExitMode()
    End Sub

    Private Sub frmRefundTransaction_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        DoExitMode()
    End Sub

    ''' <summary>
    ''' Cancel closes the form, except in detail mode after a multi-result search, where it returns
    ''' to header mode and DoMode runs the search again to rebuild the list.
    ''' </summary>
    Private Sub DoExitMode()
        Select Case m_eCurrentListMode
            Case eListMode.eTransactionHeader
                CloseForm(System.Windows.Forms.DialogResult.Cancel)
            Case eListMode.eTransactionDetail
                If m_bMultiTransactions Then
                    m_eCurrentListMode = eListMode.eTransactionHeader
                    DoMode()
                Else
                    CloseForm(System.Windows.Forms.DialogResult.Cancel)
                End If
            Case Else
                CloseForm(System.Windows.Forms.DialogResult.Cancel)
        End Select
    End Sub
    ''' <summary>
    ''' With refund-all set, OK in header mode first opens the chosen transaction and then refunds
    ''' every open line in the same press, and in detail mode refunds everything at once. Otherwise
    ''' the typed quantities are used.
    ''' </summary>
    Private Sub frmRefundTransaction_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        If m_bRefundAll Then
            If m_eCurrentListMode = eListMode.eTransactionHeader Then
                DoOKMode(False)
                If m_bRefundAll Then
                    DoOKMode(True)
                End If
            Else
                DoOKMode(True)
            End If
        Else
            DoOKMode(False)
        End If
    End Sub

    ''' <summary>
    ''' Double-click only opens a transaction from the header list and does nothing in detail mode;
    ''' with refund-all set the opened transaction is refunded in full straight away.
    ''' </summary>
    Private Sub lstTransactions_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstTransactions.OnItemDoubleClicked
        If m_eCurrentListMode = eListMode.eTransactionHeader Then
            DoOKMode(False)
            If m_bRefundAll Then
                DoOKMode(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Refund All button, shown only after details load, takes every open quantity regardless
    ''' of what was typed.
    ''' </summary>
    Private Sub frmRefundTransaction_OnAddNewPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        DoOKMode(True)
    End Sub

End Class
