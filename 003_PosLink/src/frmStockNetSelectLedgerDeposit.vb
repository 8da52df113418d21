' Shows a popup list of ledger accounts or deposits from the ledger/deposit web service and lets
' the user pick one, ask for a new one, filter deposits by date range, or print details to the
' receipt printer. The constructor stores the mode, refund flag, business date and print type, and
' creates the service object. It does not fill the list, so rows only appear once InitList is
' called with an array of records. The mode decides the title, the Add New button, which columns
' and rows InitList shows, and the labels used when printing. The form closes with OK either
' through OnSelect, after which the caller reads SelectedItem, or through Add New, which sets
' NewLedgerSelected instead. CloseForm disposes the service, so HandleChecked cannot query it
' after the form closes.
Imports CustomControl.RoundedListview
Imports EposDatabase
Imports EposDatabase.cGlobalSettings

Public Class frmStockNetSelectLedgerDeposit
    Inherits frmPopupBase

    ''' <summary>
    ''' Each alias below shares its base member's value, so every Select Case on a base member also
    ''' matches its aliases; eDeposit and eMTMIngredientListMode both behave exactly as eDepositAdd.
    ''' There is no member with value 3.
    ''' </summary>
    Public Enum enumMode As Byte
        eLedgerSale = 0
        eDepositUse = 1
        eDepositAdd = 2
        eLedgerSettlement = 4
        ' The names the engine gives the modes: paying on account and viewing ledgers are ledger
        ' sales, taking a deposit (for a PLU too) adds one, taking an amount uses one.
        eMakePayment = eLedgerSale
        eSelectLedgerCodeMisc = eLedgerSale
        eSettlement = eLedgerSettlement
        eDeposit = eDepositAdd
        eMTMIngredientListMode = eDepositAdd
        eTakeAmount = eDepositUse
    End Enum

    ''' <summary>
    ''' The print button is only offered when the terminal has a receipt printer and the type is one
    ''' of the two print values; the print handler uses the type to decide whether to ask between
    ''' all and current.
    ''' </summary>
    Public Enum ePrintType As Integer
        eNone = 0
        ePrintAllCurrent = 1
        ePrintCurrent = 2
    End Enum


    ''' <summary>
    ''' The selected filter decides which service list mode HandleChecked requests, and for
    ''' eNext7Days how the returned records are narrowed down.
    ''' </summary>
    Public Enum eFilterOption As Byte
        eTodays = 0
        eALL = 1
        eNext7Days = 2
    End Enum

    Private m_eMode As enumMode
    Private m_dValueToUse As Double = 0
    ''' <summary>
    ''' Set only by the Add New handler, so a caller can tell "create a new account" apart from an
    ''' OK with a row selected.
    ''' </summary>
    Private m_bNewLedgerSelected As Boolean = False
    ''' <summary>
    ''' Built in the constructor and used for the printed date header and the no-records text; the
    ''' filter queries read the terminal's BusinessDate directly instead.
    ''' </summary>
    Private m_dtBusDate As Date
    Private m_ePrintType As ePrintType
    ''' <summary>
    ''' In eDepositAdd mode this hides deposits with no remaining credit and removes the Add New
    ''' button.
    ''' </summary>
    Private m_bIsRefundMode As Boolean = False

    ''' <summary>
    ''' Owned by this form: it is created in the constructor and disposed and set to Nothing in
    ''' CloseForm.
    ''' </summary>
    Private m_objService As cPosLinkLedgerDepositRequests
    ''' <summary>
    ''' Starts as eTodays to match the initial deposit-use no-records text, so a first click on the
    ''' Today's box makes no service call.
    ''' </summary>
    Private m_eCurrentFilter As eFilterOption = eFilterOption.eTodays

    Public ReadOnly Property NewLedgerSelected() As Boolean
        Get
            Return m_bNewLedgerSelected
        End Get
    End Property
    ''' <summary>
    ''' Returns the record InitList attached to the selected row through ItemData, or Nothing when
    ''' no row is selected. Callers that closed through Add New may therefore get Nothing here.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As SoapApis.LedgerReference.cLedgerDepositListRec
        Get
            Dim newRec As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing
            Dim objItem As RoundedListViewItem = RoundedListview1.SelectedItem
            If Not objItem Is Nothing Then
                newRec = objItem.ItemData
            End If
            Return newRec
        End Get
    End Property

    ''' <summary>
    ''' Joins title, forename and surname, skipping empty parts, with one space between the parts
    ''' kept. For example, "", "Ann", "Lee" gives "Ann Lee" with no leading space. Each field must
    ''' be non-Nothing, because .Length on Nothing throws a NullReferenceException.
    ''' </summary>
    Public Function FormattedName(ByVal objRec As SoapApis.LedgerReference.cLedgerDepositListRec) As String
        Dim szCustomerName As String = String.Empty
        If objRec.m_szTitle.Length > 0 Then
            If szCustomerName.Length > 0 Then
                szCustomerName += " "
            End If
            szCustomerName += objRec.m_szTitle
        End If
        If objRec.m_szForename.Length > 0 Then
            If szCustomerName.Length > 0 Then
                szCustomerName += " "
            End If
            szCustomerName += objRec.m_szForename
        End If
        If objRec.m_szSurname.Length > 0 Then
            If szCustomerName.Length > 0 Then
                szCustomerName += " "
            End If
            szCustomerName += objRec.m_szSurname
        End If
        Return szCustomerName
    End Function

    ''' <summary>
    ''' Rebuilds the list from scratch. It clears the rows, defines the columns for the current
    ''' mode, then adds each record that passes the mode's filter, storing the record itself in
    ''' ItemData. The return value is the number of rows actually added, which can be fewer than the
    ''' array length.
    ''' </summary>
    Public Function InitList(ByVal arrRet() As SoapApis.LedgerReference.cLedgerDepositListRec) As Integer
        Dim iNoFound As Integer = 0
        RoundedListview1.ClearItems()
        RoundedListview1.AddCol(1, 1, "99999", StringAlignment.Near, "Ref")
        RoundedListview1.AddCol(2, 1, "Some Customer Name Here", StringAlignment.Near, "Customer")
        ' Forms wider than 900 define the Description column with a longer template string than
        ' narrower forms.
        If Me.Width > 900 Then
            RoundedListview1.AddCol(3, 1, "SomeXContactXNameXXX", StringAlignment.Near, "Description")
        Else
            RoundedListview1.AddCol(3, 1, "Some Contact Name", StringAlignment.Near, "Description")
        End If
        Select Case m_eMode
            Case enumMode.eLedgerSale
                ' When the dealer-hidden financial details option is set, the ledger modes get
                ' only the Ref, Customer and Description columns.
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLedgerAccountFinancialDetailsDealerHidden) = False Then
                    RoundedListview1.AddCol(4, 1, "SettlementsX", StringAlignment.Far, "Sales", enumDataType.eNumeric)
                    RoundedListview1.AddCol(5, 1, "SettlementsX", StringAlignment.Far, "Settlements", enumDataType.eNumeric)
                    RoundedListview1.AddCol(6, 1, "SettlementsX", StringAlignment.Far, "Balance", enumDataType.eNumeric)
                End If
            Case enumMode.eLedgerSettlement
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLedgerAccountFinancialDetailsDealerHidden) = False Then
                    RoundedListview1.AddCol(4, 1, "SettlementsX", StringAlignment.Far, "Sales", enumDataType.eNumeric)
                    RoundedListview1.AddCol(5, 1, "SettlementsX", StringAlignment.Far, "Settlements", enumDataType.eNumeric)
                    RoundedListview1.AddCol(6, 1, "SettlementsX", StringAlignment.Far, "Balance", enumDataType.eNumeric)
                End If
                RoundedListview1.NoRecordsText = "No Ledgers To Settle"
            Case enumMode.eDepositUse
                ' Deposits read the balance from the other side to ledgers: Taken is credits, Used
                ' is debits and Available is credits minus debits. Ledgers show debits as Sales,
                ' credits as Settlements and debits minus credits as Balance.
                RoundedListview1.AddCol(4, 1, "Available.", StringAlignment.Far, "Taken", enumDataType.eNumeric)
                RoundedListview1.AddCol(5, 1, "Available.", StringAlignment.Far, "Used", enumDataType.eNumeric)
                RoundedListview1.AddCol(6, 1, "Available.", StringAlignment.Far, "Available", enumDataType.eNumeric)
                RoundedListview1.AddCol(7, 1, "99/99/991", StringAlignment.Near, "Date", enumDataType.eDate)
                RoundedListview1.AddCol(8, 1, "Party.", StringAlignment.Near, "Party", enumDataType.eNumeric)
            Case enumMode.eDepositAdd
                RoundedListview1.AddCol(4, 1, "Available.", StringAlignment.Far, "Taken", enumDataType.eNumeric)
                RoundedListview1.AddCol(5, 1, "Available.", StringAlignment.Far, "Used", enumDataType.eNumeric)
                RoundedListview1.AddCol(6, 1, "Available.", StringAlignment.Far, "Available", enumDataType.eNumeric)
                RoundedListview1.AddCol(7, 1, "99/99/991", StringAlignment.Near, "Date", enumDataType.eDate)
                RoundedListview1.AddCol(8, 1, "Party.", StringAlignment.Near, "Party", enumDataType.eNumeric)
        End Select

        RoundedListview1.ShowHeaders = True
        RoundedListview1.ItemPadding = 15
        ' A Nothing array leaves the list empty, InitList returns 0, and the control shows
        ' whatever NoRecordsText was last set.
        If Not arrRet Is Nothing Then
            For Each objRec As SoapApis.LedgerReference.cLedgerDepositListRec In arrRet
                Dim bDoAdd As Boolean = True
                Select Case m_eMode
                    Case enumMode.eDepositAdd
                        If m_bIsRefundMode Then
                            ' Rounding to four places stops floating-point residue from counting
                            ' as a balance. For example, credits 0.3 and debits 0.1+0.2 differ by
                            ' about 5.6E-17, which rounds to 0, so a refund in deposit-add mode
                            ' skips that deposit. Only deposits with credit left after rounding
                            ' are listed.
                            If Math.Round(objRec.m_dTotalCredits - objRec.m_dTotalDebits, 4) <= 0 Then
                                bDoAdd = False
                            End If
                        End If
                    Case enumMode.eLedgerSettlement
                        ' Settlement mode lists only ledgers that still owe money. Debits 120.00
                        ' and credits 100.00 round to 20 and are shown with a balance of 20.00.
                        ' Debits and credits of 120.00 each round to 0 and the ledger is skipped.
                        If Math.Round(objRec.m_dTotalDebits - objRec.m_dTotalCredits, 4) <= 0 Then
                            bDoAdd = False
                        End If
                End Select
                If bDoAdd Then
                    Dim objItem As New RoundedListViewItem
                    objItem.SetItem(1, 1, objRec.m_lRef)
                    objItem.SetItem(2, 1, FormattedName(objRec))
                    objItem.SetItem(3, 1, objRec.m_szDescription)
                    Select Case m_eMode
                        Case enumMode.eLedgerSale
                            objItem.SetItem(4, 1, Format(objRec.m_dTotalDebits, "#0.00"))
                            objItem.SetItem(5, 1, Format(objRec.m_dTotalCredits, "#0.00"))
                            objItem.SetItem(6, 1, Format(objRec.m_dTotalDebits - objRec.m_dTotalCredits, "#0.00"))
                        Case enumMode.eLedgerSettlement
                            objItem.SetItem(4, 1, Format(objRec.m_dTotalDebits, "#0.00"))
                            objItem.SetItem(5, 1, Format(objRec.m_dTotalCredits, "#0.00"))
                            objItem.SetItem(6, 1, Format(objRec.m_dTotalDebits - objRec.m_dTotalCredits, "#0.00"))
                        Case enumMode.eDepositUse
                            objItem.SetItem(4, 1, Format(objRec.m_dTotalCredits, "#0.00"))
                            objItem.SetItem(5, 1, Format(objRec.m_dTotalDebits, "#0.00"))
                            objItem.SetItem(6, 1, Format(objRec.m_dTotalCredits - objRec.m_dTotalDebits, "#0.00"))
                            objItem.SetItem(7, 1, cUtilities.FormatDateString(objRec.m_dtDateFrom, True, "/"))
                            objItem.SetItem(8, 1, objRec.m_iNoInParty)
                        Case enumMode.eDepositAdd
                            objItem.SetItem(4, 1, Format(objRec.m_dTotalCredits, "#0.00"))
                            objItem.SetItem(5, 1, Format(objRec.m_dTotalDebits, "#0.00"))
                            objItem.SetItem(6, 1, Format(objRec.m_dTotalCredits - objRec.m_dTotalDebits, "#0.00"))
                            objItem.SetItem(7, 1, cUtilities.FormatDateString(objRec.m_dtDateFrom, True, "/"))
                            objItem.SetItem(8, 1, objRec.m_iNoInParty)

                    End Select
                    iNoFound += 1
                    ' This reference is what SelectedItem returns and what the print handler reads
                    ' back from each row.
                    objItem.ItemData = objRec
                    RoundedListview1.AddItem(objItem)
                End If
            Next
        End If
        RoundedListview1.SizeToCols(2)
        Return iNoFound
    End Function

    Private Sub OnCancel()
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' The service is disposed and cleared before the base close runs, and the Nothing check makes
    ''' repeated calls, or a form built without a service, harmless.
    ''' </summary>
    Public Overloads Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        If Not m_objService Is Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
        MyBase.CloseForm(objResult)
    End Sub

    ''' <summary>
    ''' Closes with OK without needing a selected row, so the caller must check NewLedgerSelected
    ''' before relying on SelectedItem.
    ''' </summary>
    Private Sub frmStockNetSelectLedgerDeposit_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        'new ledger account required
        m_bNewLedgerSelected = True
        CloseForm(DialogResult.OK)
    End Sub
    Private Sub frmCustomerSearch_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmCustomerSearch_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' An OK, Enter or double-click with no row selected is ignored and the form stays open.
    ''' </summary>
    Private Sub OnSelect()
        If Not RoundedListview1.SelectedItem() Is Nothing Then
            CloseForm(DialogResult.OK)
        End If
    End Sub
    Private Sub InputKeyboard1_OnButtonEnter(ByVal szText As String, ByVal bFromOKButton As Boolean)
        OnSelect()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first because everything after it touches controls. The
    ''' business date is built from the three parts, so an invalid day, month or year combination
    ''' throws from the Date constructor. With no receipt printer configured, WantPrintButton is
    ''' left as the base form set it.
    ''' </summary>
    Public Sub New(ByVal dValueToUse As Double, ByVal eMode As enumMode, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal enumPrintType As ePrintType, ByVal bIsRefundMode As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetControlFonts()
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        m_objService = New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        m_bIsRefundMode = bIsRefundMode
        m_eMode = eMode
        m_dtBusDate = New Date(iBusYear, iBusMonth, iBusDay)
        m_ePrintType = enumPrintType
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            Select Case m_ePrintType
                Case ePrintType.ePrintAllCurrent, ePrintType.ePrintCurrent
                    WantPrintButton = True
                Case ePrintType.eNone
                    WantPrintButton = False
                Case Else

            End Select
        End If

        m_dValueToUse = dValueToUse

        If Not gblOptions.cThisECR Is Nothing Then
            ' Beeps from the list are turned off when the terminal's keypad bulk flag is set.
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eKeypadBulk)
        End If

        ' The date filters are hidden by default; only eDepositUse turns them back on below.
        ShowFilter(False)
        Select Case m_eMode
            Case enumMode.eLedgerSale
                WantAddNewButton = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLedgerAccountManagement)
                Me.Title = "Select Ledger"
            Case enumMode.eLedgerSettlement
                WantAddNewButton = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLedgerAccountManagement)
                Me.Title = "Select Outstanding Ledger"
                'Here I don't want them creating new ones.
                WantAddNewButton = False
            Case enumMode.eDepositAdd
                WantAddNewButton = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDepositManagement)
                'we cannot add new deposits in reversal mode. Was causing crash too.
                If m_bIsRefundMode Then
                    WantAddNewButton = False
                End If
                Me.Title = "Select Deposit"
            Case enumMode.eDepositUse
                WantAddNewButton = False
                Me.Title = "Select Deposit"
                ' This text assumes the Today's filter, which matches the starting value of
                ' m_eCurrentFilter.
                RoundedListview1.NoRecordsText = "No Deposits Available For " & cUtilities.FormatDateString(m_dtBusDate, False, "/")
                ShowFilter(True)
            Case Else
                WantAddNewButton = False
        End Select
        RoundedListview1.ItemPadding = 15
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        OnSelect()
    End Sub

    Private Sub ShowFilter(ByVal bShow As Boolean)
        chkTodays.Visible = bShow
        chkNext7Days.Visible = bShow
        chkAllDays.Visible = bShow
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Keeps the list's search column in step with whichever column the user last sorted by.
    ''' </summary>
    Private Sub RoundedListview1_OnSort(ByVal sender As Object, ByVal e As RoundedListViewSortArgs) Handles RoundedListview1.OnSort
        RoundedListview1.SearchCol = e.SortCol
    End Sub

    ''' <summary>
    ''' Appends one record's block of lines to the print document passed in; bLedgerType switches
    ''' the labels between Ledger and Deposit wording. The balance is always credits minus debits
    ''' for both types. For example, credits 50.00 and debits 20.00 print a balance of 30.00.
    ''' </summary>
    Private Sub PrintDepositDetail(ByRef objPrintDoc As cPrintDocument, ByVal objDetailsRec As SoapApis.LedgerReference.cLedgerDepositListRec, ByVal bLedgerType As Boolean)
        Dim objTitleLine As cPrintDocLine
        Dim dBalance As Double = objDetailsRec.m_dTotalCredits - objDetailsRec.m_dTotalDebits

        Dim objCurrencyGlobalSettings As cGlobalSettings.cCurrencySettings
        objCurrencyGlobalSettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencyGlobalSettings)


        ' A reference of zero or below prints no reference line.
        If objDetailsRec.m_lRef > 0 Then
            objTitleLine = New cPrintDocLine
            If bLedgerType = True Then
                objTitleLine.AddDepositTakenStatementItem("Ledger Ref:", objDetailsRec.m_lRef.ToString)
            Else
                objTitleLine.AddDepositTakenStatementItem("Deposit Ref:", objDetailsRec.m_lRef.ToString)
            End If
            objPrintDoc.AddLine = objTitleLine
        End If

        objTitleLine = New cPrintDocLine
        objTitleLine.AddDepositTakenStatementItem("Customers Name:", cUtilities.MakeName(0, objDetailsRec.m_szTitle, objDetailsRec.m_szForename, objDetailsRec.m_szSurname))
        objPrintDoc.AddLine = objTitleLine

        If objDetailsRec.m_szDescription.Length > 0 Then
            objTitleLine = New cPrintDocLine
            objTitleLine.AddDepositTakenStatementItem("Description:", objDetailsRec.m_szDescription)
            objPrintDoc.AddLine = objTitleLine
        End If

        ' Dates and party size are printed for deposits only. A deposit whose from and to dates
        ' are equal gets a single Date line; otherwise it gets Active From and Active To lines.
        If bLedgerType = False Then
            If objDetailsRec.m_dtDateFrom = objDetailsRec.m_dtDateTo Then
                objTitleLine = New cPrintDocLine
                objTitleLine.AddDepositTakenStatementItem("Date:", cUtilities.FormatDateString(objDetailsRec.m_dtDateFrom, False, "/"))
                objPrintDoc.AddLine = objTitleLine
            Else
                objTitleLine = New cPrintDocLine
                objTitleLine.AddDepositTakenStatementItem("Active From:", cUtilities.FormatDateString(objDetailsRec.m_dtDateFrom, False, "/"))
                objPrintDoc.AddLine = objTitleLine
                objTitleLine = New cPrintDocLine
                objTitleLine.AddDepositTakenStatementItem("Active To:", cUtilities.FormatDateString(objDetailsRec.m_dtDateTo, False, "/"))
                objPrintDoc.AddLine = objTitleLine
            End If
            If objDetailsRec.m_iNoInParty > 0 Then
                objTitleLine = New cPrintDocLine
                objTitleLine.AddDepositTakenStatementItem("No In Party:", objDetailsRec.m_iNoInParty.ToString)
                objPrintDoc.AddLine = objTitleLine
            End If
        End If

        If objDetailsRec.m_szInternalRef.Length > 0 Then
            objTitleLine = New cPrintDocLine
            objTitleLine.AddDepositTakenStatementItem("Internal Ref:", objDetailsRec.m_szInternalRef)
            objPrintDoc.AddLine = objTitleLine
        End If

        ' The credit and debit lines are left out when their total is zero, but the balance line
        ' below is always printed, even at 0.00.
        If objDetailsRec.m_dTotalCredits <> 0 Then
            objTitleLine = New cPrintDocLine
            If bLedgerType Then
                objTitleLine.AddDepositTakenStatementItem("Ledger Settlements:", cPrinting.FormatVal(objCurrencyGlobalSettings.CurrencySymbol, objDetailsRec.m_dTotalCredits))
            Else
                objTitleLine.AddDepositTakenStatementItem("Deposit Taken:", cPrinting.FormatVal(objCurrencyGlobalSettings.CurrencySymbol, objDetailsRec.m_dTotalCredits))
            End If
            objPrintDoc.AddLine = objTitleLine
        End If
        If objDetailsRec.m_dTotalDebits <> 0 Then
            objTitleLine = New cPrintDocLine
            If bLedgerType Then
                objTitleLine.AddDepositTakenStatementItem("Ledger Sales:", cPrinting.FormatVal(objCurrencyGlobalSettings.CurrencySymbol, objDetailsRec.m_dTotalDebits))
            Else
                objTitleLine.AddDepositTakenStatementItem("Deposit Used:", cPrinting.FormatVal(objCurrencyGlobalSettings.CurrencySymbol, objDetailsRec.m_dTotalDebits))
            End If
            objPrintDoc.AddLine = objTitleLine
        End If

        objTitleLine = New cPrintDocLine
        If bLedgerType = True Then
            objTitleLine.AddDepositTakenStatementItem("Ledger Balance:", cPrinting.FormatVal(objCurrencyGlobalSettings.CurrencySymbol, dBalance))
        Else
            objTitleLine.AddDepositTakenStatementItem("Deposit Balance:", cPrinting.FormatVal(objCurrencyGlobalSettings.CurrencySymbol, dBalance))
        End If

        objPrintDoc.AddLine = objTitleLine
    End Sub

    ''' <summary>
    ''' Prints either the whole list or the selected row to the terminal's receipt printer. Ledger
    ''' modes use Ledger labels and the deposit modes use Deposit labels. Nothing happens when the
    ''' terminal has no receipt printer.
    ''' </summary>
    Private Sub frmStockNetSelectLedgerDeposit_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        Dim objRec As SoapApis.LedgerReference.cLedgerDepositListRec

        Dim szItemType As String = "Deposit"
        Dim bLedgerType As Boolean = False
        Select Case m_eMode
            Case enumMode.eLedgerSale
                bLedgerType = True
                szItemType = "Ledger"
            Case enumMode.eLedgerSettlement
                bLedgerType = True
                szItemType = "Ledger"
        End Select

        Dim objCurrencyGlobalSettings As cGlobalSettings.cCurrencySettings
        objCurrencyGlobalSettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencyGlobalSettings)

        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            Dim objSelected As RoundedListViewItem = RoundedListview1.SelectedItem

            ' Defaults to the Print All choice. When no row is selected, or the print type is
            ' eNone, it stays eButton1 and every listed record is printed.
            Dim eVoidAction As frmPopupBase.eButtonSelected = eButtonSelected.eButton1
            If Not objSelected Is Nothing Then
                Select Case m_ePrintType
                    Case ePrintType.eNone
                    Case ePrintType.ePrintAllCurrent
                        Dim frmPrint As frmMsgBox = New frmMsgBox("Print " & szItemType, "Print All Or Current ?")
                        frmPrint.ButtonText(1, "Print ALL")
                        frmPrint.ButtonText(2, "Print Current")
                        frmPrint.ShowDialog()
                        ' The message box's first button maps to Print ALL and its second to Print
                        ' Current. Any other result matches neither case below, so iNoPrinted
                        ' stays 0 and nothing prints.
                        eVoidAction = frmPrint.ButtonSelected
                        frmPrint.Dispose()
                        frmPrint = Nothing
                    Case ePrintType.ePrintCurrent
                        eVoidAction = eButtonSelected.eButton2
                    Case Else
                        'this not possible

                End Select
            End If

            Dim objPrintDoc As New cPrintDocument
            objPrintDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
            objPrintDoc.CurrencyChar = objCurrencyGlobalSettings.CurrencySymbol
            Dim objTitleLine As cPrintDocLine
            Dim iNoPrinted As Integer = 0
            Select Case eVoidAction
                Case eButtonSelected.eButton1
                    'PRINT ALL
                    For Each objItem As RoundedListViewItem In RoundedListview1.GetItems
                        objRec = objItem.ItemData
                        If Not objRec Is Nothing Then
                            ' The title and business date header is added only once, before the
                            ' first record.
                            If iNoPrinted = 0 Then
                                objTitleLine = New cPrintDocLine
                                objTitleLine.AddFooter(szItemType & " List", False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                                objPrintDoc.AddLine = objTitleLine
                                objTitleLine = New cPrintDocLine
                                objTitleLine.AddFooter(cUtilities.FormatDateString(m_dtBusDate, False, "/"), False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                                objPrintDoc.AddLine = objTitleLine
                            End If
                            objPrintDoc.AddBlankLine()
                            PrintDepositDetail(objPrintDoc, objRec, bLedgerType)
                            iNoPrinted += 1
                        End If
                    Next
                ' eButton2 is only ever chosen inside the branch where objSelected is not Nothing,
                ' so it can be read here without a check.
                Case eButtonSelected.eButton2
                    'PRINT SELECTED
                    objRec = objSelected.ItemData
                    If Not objRec Is Nothing Then
                        If iNoPrinted = 0 Then
                            objTitleLine = New cPrintDocLine
                            objTitleLine.AddFooter(szItemType & " Details", False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                            objPrintDoc.AddLine = objTitleLine
                            objTitleLine = New cPrintDocLine
                            objTitleLine.AddFooter(cUtilities.FormatDateString(m_dtBusDate, False, "/"), False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                            objPrintDoc.AddLine = objTitleLine

                        End If
                        objPrintDoc.AddBlankLine()
                        PrintDepositDetail(objPrintDoc, objRec, bLedgerType)
                        iNoPrinted += 1
                    End If
            End Select


            ' The clerk footer and the actual print happen only when at least one record was
            ' added, so an empty list sends nothing to the printer.
            If iNoPrinted <> 0 Then
                objPrintDoc.AddBlankLine()
                objPrintDoc.AddFooterLine(gblOptions.objCurrentClerk, gblOptions.cThisECR, "R")
                objPrintDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR)
            End If
        End If
        objCurrencyGlobalSettings = Nothing
    End Sub

    ''' <summary>
    ''' Works out the chosen filter from the sender and reloads the list only when it differs from
    ''' the current filter. A sender that is none of the three boxes leaves eNewOption at its
    ''' default of eTodays. In each case the filter, the check boxes and the list are only updated
    ''' after a non-Nothing result with no error code. After a failure, m_eCurrentFilter and the
    ''' rows stay as they were.
    ''' </summary>
    Private Sub HandleChecked(ByVal sender As Object)
        Dim eNewOption As eFilterOption
        If sender Is chkAllDays Then eNewOption = eFilterOption.eALL
        If sender Is chkTodays Then eNewOption = eFilterOption.eTodays
        If sender Is chkNext7Days Then eNewOption = eFilterOption.eNext7Days

        If eNewOption <> m_eCurrentFilter Then
            Dim objRet As New SoapApis.LedgerReference.cGetLedgerDepositListResult
            Select Case eNewOption
                Case eFilterOption.eALL
                    ' All and Today's send the current hour and minute, while the seven-day query
                    ' below sends 0, 0.
                    objRet = m_objService.GetLedgerDepositList(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, Now.Hour, Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.eAll)
                    If Not objRet Is Nothing Then
                        If objRet.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eNone Then
                            If m_eMode = enumMode.eDepositUse Then
                                RoundedListview1.NoRecordsText = "No Deposits Available"
                            End If
                            m_eCurrentFilter = eNewOption
                            chkAllDays.Checked = True
                            chkTodays.Checked = False
                            chkNext7Days.Checked = False
                            InitList(objRet.m_arrRecords)
                        End If
                    End If
                Case eFilterOption.eTodays
                    objRet = m_objService.GetLedgerDepositList(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, Now.Hour, Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.eTodays)
                    If Not objRet Is Nothing Then
                        If objRet.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eNone Then
                            If m_eMode = enumMode.eDepositUse Then
                                RoundedListview1.NoRecordsText = "No Deposits Available For " & cUtilities.FormatDateString(m_dtBusDate, False, "/")
                            End If
                            chkAllDays.Checked = False
                            m_eCurrentFilter = eNewOption
                            chkTodays.Checked = True
                            chkNext7Days.Checked = False
                            InitList(objRet.m_arrRecords)
                        End If
                    End If
                ' The service is asked for all records and the seven-day window is applied here.
                ' The window starts at the business date's midnight and ends at 23:59:59 seven
                ' days later. For example, a business date of the 10th accepts records starting on
                ' or after the 10th and ending no later than the 17th at 23:59:59.
                Case eFilterOption.eNext7Days
                    'We need all and filter
                    objRet = m_objService.GetLedgerDepositList(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, 0, 0, SoapApis.LedgerReference.enumLedgerDepositListMode.eAll)
                    If Not objRet Is Nothing Then
                        If objRet.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eNone Then
                            Dim dtTodaysDate As New Date(gblOptions.cThisECR.BusinessDate.Year, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Day)
                            Dim dtRequreDate As Date = dtTodaysDate.AddDays(7)
                            Dim dtLastDate As New Date(dtRequreDate.Year, dtRequreDate.Month, dtRequreDate.Day, 23, 59, 59)
                            If m_eMode = enumMode.eDepositUse Then
                                RoundedListview1.NoRecordsText = "No Deposits Available Between " & cUtilities.FormatDateString(dtTodaysDate, False, "/") & " And " & cUtilities.FormatDateString(dtLastDate, False, "/")
                            End If
                            chkAllDays.Checked = False
                            chkTodays.Checked = False
                            m_eCurrentFilter = eNewOption
                            chkNext7Days.Checked = True

                            Dim bAdd As Boolean
                            Dim arrRecords() As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing
                            If Not objRet.m_arrRecords Is Nothing Then
                                Dim iNoFound As Integer = 0
                                For Each objRec As SoapApis.LedgerReference.cLedgerDepositListRec In objRet.m_arrRecords
                                    bAdd = False
                                    ' A DateTo year of 1900 or earlier is treated as having no end
                                    ' date, so only the start date is checked against the window.
                                    If objRec.m_dtDateTo.Year > 1900 Then
                                        If objRec.m_dtDateFrom >= dtTodaysDate And objRec.m_dtDateTo <= dtLastDate Then
                                            bAdd = True
                                        End If
                                    Else
                                        If objRec.m_dtDateFrom >= dtTodaysDate Then
                                            bAdd = True
                                        End If
                                    End If
                                    If bAdd = True Then
                                        ' The array grows by one element per match. If nothing
                                        ' matches, arrRecords stays Nothing and InitList shows an
                                        ' empty list with the between-dates text.
                                        If iNoFound = 0 Then
                                            ReDim arrRecords(iNoFound)
                                        Else
                                            ReDim Preserve arrRecords(iNoFound)
                                        End If
                                        arrRecords(iNoFound) = objRec
                                        iNoFound += 1
                                    End If
                                Next
                            End If
                            InitList(arrRecords)
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' All three boxes route their Click events to HandleChecked, which tells them apart by the
    ''' sender.
    ''' </summary>
    Private Sub chkNext7Days_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNext7Days.Click
        HandleChecked(sender)
    End Sub

    Private Sub chkTodays_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTodays.Click
        HandleChecked(sender)
    End Sub

    Private Sub chkAllDays_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllDays.Click
        HandleChecked(sender)
    End Sub

    ''' <summary>
    ''' Builds only the controls. The mode stays at its default, eLedgerSale, and no service is
    ''' created; CloseForm tolerates that through its Nothing check.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
