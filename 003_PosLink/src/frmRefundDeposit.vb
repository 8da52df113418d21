' Shows a touch-screen popup that lists open deposit bookings at one location whose remaining
' balance covers a requested refund, and lets the operator pick one. InitList builds the list in
' three passes: it totals debit rows from Balances per invoice, caches the location's customers,
' then walks open deposit Ledger rows and joins each to its debit total and cached customer. OK,
' Enter or the list's OK stores the chosen row's cCustomerInfo for the caller to read through
' SelectedCustomer. The caller can then call useDeposit, which needs that selection and writes a
' Balances row and a Ledger total change for the chosen bill.
Imports EposDatabase

Public Class frmRefundDeposit
    Inherits frmPopupBase

    ''' <summary>
    ''' Set only by OnSelect and cleared by OnCancel, so after a cancelled dialog SelectedCustomer
    ''' returns Nothing.
    ''' </summary>
    Private m_objSelected As cCustomerInfo = Nothing

    ''' <summary>
    ''' Holds the last column and direction the user sorted by, so InitList can sort the same way
    ''' again after it rebuilds the list.
    ''' </summary>
    Private Structure LastSort
        Dim lSortCol As Long
        Dim eSortType As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
    End Structure
    ''' <summary>
    ''' lSortCol stays 0 until the user sorts, and InitList treats 0 as "no sort to reapply".
    ''' </summary>
    Private m_stSortOrderList As LastSort

    ''' <summary>
    ''' Every query in this form filters on this code. The constructor fills it from the first
    ''' Type='M' Location row when the caller passes an empty string.
    ''' </summary>
    Private m_szLocation As String = String.Empty

    ''' <summary>
    ''' Running totals for one invoice. Debits are summed from Balances rows, while the credit is
    ''' set from the Ledger row's BillTotal.
    ''' </summary>
    Private Class cBalanceTotal
        Public m_dTotalCredits As Double
        Public m_dTotalDebits As Double
        ''' <summary>
        ''' For example, BillTotal 100 with debits of 30 and 20 gives a balance of 50.
        ''' </summary>
        Public ReadOnly Property Balance() As Double
            Get
                Return m_dTotalCredits - m_dTotalDebits
            End Get
        End Property

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Customers keyed by the string form of their Code, so FindCache must convert a numeric code
    ''' with CStr to find a match.
    ''' </summary>
    Private m_arrCustomerCache As New Collection
    ''' <summary>
    ''' Maps a Long invoice number to its cBalanceTotal. Rows are keyed by the Long value, which is
    ''' why FindBalance looks them up with a Long too.
    ''' </summary>
    Private m_arrBalances As New Hashtable

    Public ReadOnly Property SelectedCustomer() As cCustomerInfo
        Get
            Return m_objSelected
        End Get
    End Property
    ''' <summary>
    ''' Outcome codes for useDeposit. eNOError is also returned when the Balances row was written
    ''' but no ledger row was updated.
    ''' </summary>
    Public Enum eUsedResult As Integer
        eNOError
        eNoSelectedCustomer
        eInsufficentFunds
        eDataBaseUpdateError
    End Enum
    ''' <summary>
    ''' dValueUsed stays 0 unless the ledger's BillTotal update succeeded, so eNOError with
    ''' dValueUsed 0 means only the Balances row was written.
    ''' </summary>
    Public Structure UsedDepsoit_Result
        Dim dValueUsed As Double
        Dim eResult As eUsedResult
    End Structure

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal. For example, O'Neil
    ''' becomes O''Neil.
    ''' </summary>
    Private Shared Function SqlText(ByVal szValue As String) As String
        Return Replace(szValue, "'", "''")
    End Function

    ''' <summary>
    ''' Checks the selected booking's cached balance, appends a Balances row for dValue, then adds
    ''' dValue to the matching Ledger row's BillTotal. Each step runs only if the one before it
    ''' succeeded.
    ''' </summary>
    Public Function useDeposit(ByVal dValue As Double) As UsedDepsoit_Result
        Dim stRet As New UsedDepsoit_Result
        stRet.eResult = eUsedResult.eNOError
        ' The balance checked is the value cached when the list was built, not a fresh read. A
        ' balance of 50 with dValue 60 gives eInsufficentFunds, and nothing is written.
        If m_objSelected Is Nothing = False Then
            If m_objSelected.m_dBalance < dValue Then
                stRet.eResult = eUsedResult.eInsufficentFunds
            End If
        Else
            stRet.eResult = eUsedResult.eNoSelectedCustomer
        End If

        ' Both database writes are skipped unless the selection and funds checks passed.
        If stRet.eResult = eUsedResult.eNOError Then

            Dim rstBalances As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            ' The query only positions an updatable recordset for AddNew. Its rows are never read,
            ' and the new row takes its Location from the selected customer rather than
            ' m_szLocation.
            If rstBalances.Open("Select * From Balances Where Location='" & SqlText(m_szLocation) & "' AND LedgerType='D'") = True Then
                rstBalances.AddNew()
                rstBalances.SetFields("Location", m_objSelected.m_szLocation)
                rstBalances.SetFields("Invoice", m_objSelected.m_lBillRef)
                rstBalances.SetFields("CustCode", m_objSelected.m_lCustomerNo)
                rstBalances.SetFields("Status", String.Empty)
                rstBalances.SetFields("Amount", dValue)
                rstBalances.SetFields("BalDate", cUtilities.FormatDateString(Date.Now, False, "/"))
                rstBalances.SetFields("LedgerType", "D")
                rstBalances.SetFields("BalanceType", "+")
                rstBalances.SetFields("PaymentType", 1)
                ' If the Balances insert fails, the Ledger step is not attempted.
                If rstBalances.Update = False Then
                    stRet.eResult = eUsedResult.eDataBaseUpdateError
                Else
                    Dim rstLedger As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                    ' BillRef is numeric, so it is appended without quotes, while Location goes
                    ' through SqlText.
                    If rstLedger.Open("Select * From Ledger Where Location='" & SqlText(m_szLocation) & "' AND Type='D' AND BillRef=" & m_objSelected.m_lBillRef) = True Then
                        If rstLedger.EOF = False Then
                            rstLedger.Edit()
                            ' Adds to the stored total instead of overwriting it. For example, a
                            ' BillTotal of 100 with dValue 25 becomes 125.
                            rstLedger.SetFields("BillTotal", cUtilities.ObjectToDouble(rstLedger.Fields("BillTotal")) + dValue)
                            If rstLedger.Update = False Then
                                stRet.eResult = eUsedResult.eDataBaseUpdateError
                            Else
                                ' dValueUsed is set only here, after both writes succeeded.
                                stRet.dValueUsed = dValue
                            End If
                        End If
                    End If
                    rstLedger.Close()
                End If

            End If
            rstBalances.Close()
        End If
        Return stRet
    End Function


    ''' <summary>
    ''' Defines the five list columns before the first InitList so the items' column indexes 1 to 5
    ''' line up with them.
    ''' </summary>
    Private Sub frmCustomerSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "Ref")
        RoundedListview1.AddCol(2, 1, 150, StringAlignment.Near, "Customer")
        RoundedListview1.AddCol(3, 1, 150, StringAlignment.Near, "Contact")
        RoundedListview1.AddCol(4, 1, 100, StringAlignment.Near, "Booking Date")
        RoundedListview1.AddCol(5, 1, 100, StringAlignment.Near, "Balance")
        RoundedListview1.ShowHeaders = True
        InitList()
    End Sub


    ''' <summary>
    ''' Returns Nothing when the code is not cached, for example when the customer belongs to
    ''' another location.
    ''' </summary>
    Private Function FindCache(ByVal lCustomer As Long) As cCustomerInfo
        Dim szKey As String
        Dim objReturned As cCustomerInfo

        szKey = CStr(lCustomer)
        If m_arrCustomerCache.Contains(szKey) = True Then
            objReturned = m_arrCustomerCache.Item(szKey)
        Else
            objReturned = Nothing
        End If

        Return objReturned
    End Function


    ''' <summary>
    ''' When no debit rows exist for the invoice, a new total is returned that is not added to
    ''' m_arrBalances. Its debits are 0, so the balance equals that ledger row's BillTotal.
    ''' </summary>
    Private Function FindBalance(ByVal lInvoiceNo As Long) As cBalanceTotal
        Dim objReturned As cBalanceTotal
        If m_arrBalances.Contains(lInvoiceNo) = True Then
            objReturned = m_arrBalances.Item(lInvoiceNo)
        Else
            objReturned = New cBalanceTotal
        End If
        Return objReturned
    End Function
    ''' <summary>
    ''' Rebuilds the list from the database. It clears both caches first, so entries from an earlier
    ''' load cannot remain, and it is called again after a customer is added.
    ''' </summary>
    Private Sub InitList()
        RoundedListview1.ClearItems()
        m_arrCustomerCache.Clear()
        m_arrBalances.Clear()

        'Build up a hashtable of the balances set up the total credits/debits for each group

        Dim rstBalance As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Only debit rows are fetched. Rows with BalanceType '+', such as those useDeposit writes,
        ' are not part of these totals.
        If rstBalance.Open("Select * From Balances Where Location='" & SqlText(m_szLocation) & "' AND LedgerType='D' AND BalanceType='-'") = True Then
            While rstBalance.EOF = False
                Dim lInvoiceNo As Long
                Dim objBalanceTotal As cBalanceTotal
                lInvoiceNo = CLng(rstBalance.Fields("Invoice"))

                ' Several debit rows for one invoice share a single cBalanceTotal, so their
                ' amounts add up.
                If m_arrBalances.ContainsKey(lInvoiceNo) = True Then
                    objBalanceTotal = CType(m_arrBalances.Item(lInvoiceNo), cBalanceTotal)
                Else
                    objBalanceTotal = New cBalanceTotal
                    m_arrBalances.Add(lInvoiceNo, objBalanceTotal)
                End If
                ' The query already limits rows to '-', so this case matches every row it returns.
                Select Case CType(rstBalance.Fields("BalanceType"), String)
                    Case "-"
                        objBalanceTotal.m_dTotalDebits += cUtilities.ObjectToDouble(rstBalance.Fields("Amount"))
                End Select
                rstBalance.MoveNext()
            End While
        End If
        rstBalance.Close()


        'We now load all the customers and cache them for the current location
        Dim rstCustomerCache As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Customer codes repeated within the location are kept once, using the first row read.
        If rstCustomerCache.Open("Select * From Customer Where Location='" & SqlText(m_szLocation) & "'") = True Then
            While rstCustomerCache.EOF = False
                Dim szHash As String
                Dim objCustomerInfo As cCustomerInfo
                szHash = CType(rstCustomerCache.Fields("Code"), String)
                If m_arrCustomerCache.Contains(szHash) = False Then
                    objCustomerInfo = New cCustomerInfo
                    objCustomerInfo.m_lCustomerNo = CLng(rstCustomerCache.Fields("Code"))
                    objCustomerInfo.m_szTitle = CStr((rstCustomerCache.Fields("Title")))
                    objCustomerInfo.m_szFirstName = CStr((rstCustomerCache.Fields("FName")))
                    objCustomerInfo.m_szLastName = CStr((rstCustomerCache.Fields("Name")))
                    objCustomerInfo.m_szAddress1 = CStr((rstCustomerCache.Fields("Address")))
                    objCustomerInfo.m_szAddress2 = CStr((rstCustomerCache.Fields("Address2")))
                    objCustomerInfo.m_szAddress3 = CStr((rstCustomerCache.Fields("Address3")))
                    objCustomerInfo.m_szAddress4 = CStr((rstCustomerCache.Fields("Address4")))
                    objCustomerInfo.m_szPostCode = CStr((rstCustomerCache.Fields("PostCode")))
                    objCustomerInfo.m_szPhone = CStr((rstCustomerCache.Fields("Phone")))
                    objCustomerInfo.m_szLocation = CStr((rstCustomerCache.Fields("Location")))
                    objCustomerInfo.m_szEmail = CStr((rstCustomerCache.Fields("Email")))
                    objCustomerInfo.m_szFax = CStr((rstCustomerCache.Fields("Fax")))
                    objCustomerInfo.m_dtDOB = CType(rstCustomerCache.Fields("DOB"), Date)
                    objCustomerInfo.m_szCompanyName = CStr((rstCustomerCache.Fields("CompanyName")))
                    objCustomerInfo.m_szMobile = CStr((rstCustomerCache.Fields("Mobile")))
                    m_arrCustomerCache.Add(objCustomerInfo, szHash)
                End If
                rstCustomerCache.MoveNext()
            End While
        End If
        rstCustomerCache.Close()


        'Open up all open deposit ledger entries for the current location

        Dim rst As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Ordered by customer and booking date, so the list comes out in that order unless a saved
        ' sort is reapplied at the end.
        If rst.Open("Select * From Ledger Where Location='" & SqlText(m_szLocation) & "' AND Type='D' AND Complete=0 ORDER BY CustomerCode,BookingDate") = True Then
            While rst.EOF = False
                Dim objBalanceTotal As cBalanceTotal
                Dim lInvoiceNo As Long
                lInvoiceNo = CLng(rst.Fields("BillRef"))
                ' FindBalance returns a stored total when one exists, so the credit set below is
                ' written into the shared object.
                objBalanceTotal = FindBalance(lInvoiceNo)
                If objBalanceTotal Is Nothing = False Then
                    ' Sets, rather than adds, the credit from this ledger row's BillTotal.
                    objBalanceTotal.m_dTotalCredits = CDbl(rst.Fields("BillTotal"))
                    ' Bookings already fully used, with a balance of 0 or less, are left out.
                    If objBalanceTotal.Balance > 0 Then
                        ' Ledger rows whose customer code is not in this location's cache are
                        ' skipped.
                        Dim objCustomer As cCustomerInfo = FindCache(CLng(rst.Fields("CustomerCode")))
                        If objCustomer Is Nothing = False Then
                            ' A separate copy is made for each ledger row so it can carry its own
                            ' bill ref, balance and booking details. A customer with two open
                            ' deposits therefore appears as two rows.
                            Dim objLedger As cCustomerInfo = New cCustomerInfo
                            objLedger.m_lCustomerNo = objCustomer.m_lCustomerNo
                            objLedger.m_szTitle = objCustomer.m_szTitle
                            objLedger.m_szFirstName = objCustomer.m_szFirstName
                            objLedger.m_szLastName = objCustomer.m_szLastName
                            objLedger.m_szAddress1 = objCustomer.m_szAddress1
                            objLedger.m_szAddress2 = objCustomer.m_szAddress2
                            objLedger.m_szAddress3 = objCustomer.m_szAddress3
                            objLedger.m_szAddress4 = objCustomer.m_szAddress4
                            objLedger.m_szPostCode = objCustomer.m_szPostCode
                            objLedger.m_szPhone = objCustomer.m_szPhone
                            objLedger.m_szLocation = objCustomer.m_szLocation
                            objLedger.m_szEmail = objCustomer.m_szEmail
                            objLedger.m_szFax = objCustomer.m_szFax
                            objLedger.m_dtDOB = objCustomer.m_dtDOB
                            objLedger.m_szCompanyName = objCustomer.m_szCompanyName
                            objLedger.m_szMobile = objCustomer.m_szMobile

                            objLedger.m_dBalance = objBalanceTotal.Balance
                            objLedger.m_lBillRef = lInvoiceNo
                            objLedger.m_dtBookingDate = CDate(rst.Fields("BookingDate"))
                            objLedger.m_szContactName = CStr(rst.Fields("ContactName"))
                            objLedger.m_szContactName = Trim(objLedger.m_szContactName)

                            Dim objLItem As CustomControl.RoundedListview.RoundedListViewItem = New CustomControl.RoundedListview.RoundedListViewItem
                            objLItem.SetItem(1, 1, objLedger.m_lBillRef)
                            objLItem.SetItem(2, 1, objLedger.FormattedName)
                            objLItem.SetItem(3, 1, objLedger.m_szContactName)
                            objLItem.SetItem(4, 1, objLedger.m_dtBookingDate)
                            objLItem.SetItem(5, 1, Format(objLedger.m_dBalance, "#0.00"))

                            ' The row's data object is what OnSelect hands back through
                            ' SelectedCustomer.
                            objLItem.ItemData = objLedger
                            ' Hides bookings that cannot cover the refund. For example, with
                            ' m_dValueToRefund 40, a balance of 50 is listed and a balance of 30
                            ' is not.
                            If objLedger.m_dBalance >= m_dValueToRefund Then
                                RoundedListview1.AddItem(objLItem)
                            End If
                        End If
                    End If
                End If
                rst.MoveNext()
            End While
        End If
        rst.Close()


        ' Reapplies the sort the user last chose in RoundedListview1_OnSort, since ClearItems and
        ' AddItem rebuild the list in query order.
        If m_stSortOrderList.lSortCol > 0 Then
            RoundedListview1.Sort(CInt(m_stSortOrderList.lSortCol), m_stSortOrderList.eSortType)
        End If

    End Sub

    ''' <summary>
    ''' Clears the selection before closing, so a caller reading SelectedCustomer after Cancel gets
    ''' Nothing.
    ''' </summary>
    Private Sub OnCancel()
        m_objSelected = Nothing
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub
    Private Sub frmCustomerSearch_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmCustomerSearch_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' With no highlighted row this does nothing and the form stays open.
    ''' </summary>
    Private Sub OnSelect()
        Dim objLVItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objLVItem Is Nothing = False Then
            m_objSelected = CType(objLVItem.ItemData, cCustomerInfo)
            CloseForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Inserts or updates a customer keyed by Code and Location. It returns False for Nothing, for
    ''' a failed open and for a failed update.
    ''' </summary>
    Private Function AddCustomer(ByVal objAddedRec As cCustomerInfo) As Boolean
        If objAddedRec Is Nothing = True Then
            AddCustomer = False
            Exit Function
        End If

        Dim rst As cStockLinkRecordSet
        rst = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)

        ' A code below 1 means the customer is new. It gets the location's highest code plus 1,
        ' for example 42 becomes 43, and the code is written back into the passed object.
        If objAddedRec.m_lCustomerNo < 1 Then
            objAddedRec.m_lCustomerNo = rst.MaxNo("Customer", "Code", "Location='" & SqlText(objAddedRec.m_szLocation) & "'") + 1
        End If

        Dim bUpdateOK As Boolean
        ' Finding no row means insert with Location and Code set. Finding a row means edit, and
        ' the key fields are left unchanged.
        If rst.Open("Select * From Customer Where Code=" & objAddedRec.m_lCustomerNo & " AND Location='" & SqlText(objAddedRec.m_szLocation) & "'") = True Then
            If rst.EOF = True Then
                rst.AddNew()
                rst.SetFields("Location", objAddedRec.m_szLocation)
                rst.SetFields("Code", objAddedRec.m_lCustomerNo)
            Else
                rst.Edit()
            End If
            rst.SetFields("Title", objAddedRec.m_szTitle)
            rst.SetFields("FName", objAddedRec.m_szFirstName)
            rst.SetFields("Name", objAddedRec.m_szLastName)
            rst.SetFields("Address", objAddedRec.m_szAddress1)
            rst.SetFields("Address2", objAddedRec.m_szAddress2)
            rst.SetFields("Address3", objAddedRec.m_szAddress3)
            rst.SetFields("Address4", objAddedRec.m_szAddress4)
            rst.SetFields("PostCode", objAddedRec.m_szPostCode)
            rst.SetFields("Phone", objAddedRec.m_szPhone)
            rst.SetFields("Fax", objAddedRec.m_szFax)
            rst.SetFields("Mobile", objAddedRec.m_szMobile)
            rst.SetFields("eMail", objAddedRec.m_szEmail)
            rst.SetFields("DOB", cUtilities.FormatDateString(objAddedRec.m_dtDOB, False, "/"))
            rst.SetFields("CompanyName", objAddedRec.m_szCompanyName)

            Dim szError As String
            szError = "Cannot Update Customer Table"
            bUpdateOK = rst.Update
            ' On failure the recordset's own error text replaces the default message before it is
            ' shown modally.
            If bUpdateOK = False Then
                szError = rst.GetLastError
                Dim objMsgForm As frmMsgBox = New frmMsgBox("Error On Customer Table", szError)
                objMsgForm.initOK()
                objMsgForm.ShowDialog()
                objMsgForm.Dispose()
            End If
        End If
        rst.Close()
        ' bUpdateOK is still False here if Open failed, because the update was never tried.
        AddCustomer = bUpdateOK
    End Function

    ''' <summary>
    ''' A user key opens the new-customer form. After OK, it saves the customer, reloads the list,
    ''' and highlights the first row for that customer if one exists.
    ''' </summary>
    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        If e.ButtonKey.IsUserKey = True Then
            Dim frmCustomer As frmCustomerAddEdit = New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.StockLinkLocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eNewCustomer, cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, False, False, Nothing, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eUpdate)
            frmCustomer.ShowDialog()
            If frmCustomer.DialogResult = System.Windows.Forms.DialogResult.OK Then
                Dim objCust As cCustomerInfo = frmCustomer.SelectedCustomer
                AddCustomer(objCust)
                ' The reload picks up the new customer, but the customer only appears in the list
                ' once they have an open deposit ledger entry at this location.
                InitList()
                Dim objSelectedCustomer As cCustomerInfo = frmCustomer.SelectedCustomer
                ' The comparison uses the customer number that AddCustomer may have just assigned
                ' to the same object.
                For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In RoundedListview1.GetItems
                    If CType(objItem.ItemData, cCustomerInfo).m_lCustomerNo = objSelectedCustomer.m_lCustomerNo Then
                        RoundedListview1.SelectItemFromItemData(objItem.ItemData)
                        Exit For
                    End If
                Next
            End If
            frmCustomer.Dispose()
            frmCustomer = Nothing
        End If
    End Sub

    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        OnSelect()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked

    End Sub
    ''' <summary>
    ''' Always stored as a positive number and used by InitList as the minimum balance a booking
    ''' must have to be listed.
    ''' </summary>
    Private m_dValueToRefund As Double = 0
    Private m_iCurrentSession As Integer
    ''' <summary>
    ''' The location must be settled before the form loads, since the Load handler calls InitList,
    ''' which queries by m_szLocation.
    ''' </summary>
    Public Sub New(ByVal szLocation As String, ByVal dValueToRefund As Double, ByVal iCurrentSession As Integer)
        m_objSelected = Nothing
        InitializeComponent()
        SetControlFonts()
        m_dValueToRefund = dValueToRefund
        m_iCurrentSession = iCurrentSession
        ' A negative refund value is made positive. For example, -25 becomes 25.
        If m_dValueToRefund < 0 Then
            m_dValueToRefund *= -1
        End If

        m_szLocation = szLocation
        ' With no location given, the first Location row of Type 'M' is used. If there is none,
        ' the location stays empty and the queries look for an empty Location.
        If m_szLocation.Length = 0 Then
            Dim rst As cStockLinkRecordSet = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            If rst.Open("Select * From Location Where Type='M'") = True Then
                If rst.EOF = False Then
                    m_szLocation = CStr(rst.Fields("Code"))
                End If
            End If
            rst.Close()
        End If
        ' Keyboard input is routed to the list so typed keys act on it.
        InputKeyboard1.FocusControl = RoundedListview1

        ' Both controls follow the terminal's beep setting only when a terminal record is loaded.
        ' Otherwise their defaults are kept.
        If gblOptions.cThisECR Is Nothing = False Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableKeyboardBeep)
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableKeyboardBeep)
        End If
        RoundedListview1.ItemPadding = 10
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Records the user's sort so that InitList can apply it again after a reload.
    ''' </summary>
    Private Sub RoundedListview1_OnSort(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListViewSortArgs) Handles RoundedListview1.OnSort
        RoundedListview1.SearchCol = e.SortCol
        m_stSortOrderList.eSortType = e.SortOrder
        m_stSortOrderList.lSortCol = e.SortCol
    End Sub
End Class
