' Lists deposit bookings at one location that still have unused credit, and lets the caller draw
' money against the chosen booking. InitList builds the list in three passes. First it totals
' deposit debits per invoice from Balances. Then it caches the location's customers by code.
' Finally it walks open deposit ledger rows, subtracts those debits from each bill total, and
' lists the rows that stay positive. Choosing a row stores a per-booking copy of the customer
' record that carries its balance and bill reference; the caller reads it through SelectedCustomer
' and may then call useDeposit. useDeposit writes a new debit to Balances and raises the ledger's
' outstanding amount, so the next InitList shows the reduced balance.
Imports EposDatabase

Public Class frmSelectCustomerWithBalance

    ''' <summary>
    ''' Holds the column and direction the user last sorted by, so InitList can sort again after it
    ''' clears and refills the list. lSortCol starts at 0, which means no sort is applied.
    ''' </summary>
    Private Structure LastSort
        Dim lSortCol As Long
        Dim eSortType As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
    End Structure

    Public Enum eUsedResult
        eNOError = 0
        eNoSelectedCustomer = 1
        eInsufficentFunds = 2
        eDataBaseUpdateError = 3

    End Enum
    ''' <summary>
    ''' Returned by useDeposit: the amount actually drawn and an outcome code from eUsedResult.
    ''' </summary>
    Public Structure UsedDepsoit_Result
        Public dValueUsed As Double
        Public eResult As eUsedResult
    End Structure

    ''' <summary>
    ''' Running totals for one invoice. Balance is credits minus debits; for example, 100 in credits
    ''' and 35 in debits gives 65.
    ''' </summary>
    Private Class cBalanceTotal
        Public m_dTotalCredits As Double
        Public m_dTotalDebits As Double

        Public Sub New()

        End Sub

        Public ReadOnly Property Balance() As Double
            Get
                Return m_dTotalCredits - m_dTotalDebits
            End Get
        End Property
    End Class
    ''' <summary>
    ''' The booking picked in OnSelect. It is Nothing until a pick is made and is reset by OnCancel.
    ''' useDeposit depends on its m_dBalance and m_lBillRef, which only InitList fills in.
    ''' </summary>
    Private m_objSelected As EposDatabase.cCustomerInfo = Nothing
    Private m_stSortOrderList As LastSort
    ''' <summary>
    ''' Location code that filters every query in the form. The constructor takes it from the
    ''' Location table when the caller passes an empty string.
    ''' </summary>
    Private m_szLocation As String = String.Empty

    ''' <summary>
    ''' Customer records for the location, keyed by the Code field as text. Each InitList clears and
    ''' rebuilds it.
    ''' </summary>
    Private m_arrCustomerCache As New Collection

    ''' <summary>
    ''' Maps a Long invoice number to its cBalanceTotal. It is filled from the Balances pass in
    ''' InitList and read through FindBalance.
    ''' </summary>
    Private m_arrBalances As New Hashtable

    Private m_dValueToUse As Double

    Private m_iCurrentSession As Integer
    Public ReadOnly Property SelectedCustomer() As EposDatabase.cCustomerInfo
        Get
            Return m_objSelected
        End Get
    End Property


    ''' <summary>
    ''' Draws the smaller of dValue and the selected booking's balance. It records the draw as a
    ''' deposit debit and adds the same amount to the ledger's outstanding figure.
    ''' </summary>
    Public Function useDeposit(ByVal dValue As Double) As UsedDepsoit_Result
        useDeposit = New UsedDepsoit_Result
        useDeposit.eResult = eUsedResult.eNOError
        Dim dValueToUse As Double = 0

        ' For example, with a balance of 50, a request of 30 uses 30 and a request of 80 uses 50.
        ' With no selection, no database work is done and eNoSelectedCustomer is returned.
        If m_objSelected IsNot Nothing Then
            dValueToUse = m_objSelected.m_dBalance
            If dValue < dValueToUse Then
                dValueToUse = dValue
            End If
        Else
            useDeposit.eResult = eUsedResult.eNoSelectedCustomer
        End If
        ' The two writes run one after the other. The Balances insert is already saved before the
        ' ledger step, so a ledger failure reports eDataBaseUpdateError while the debit row
        ' remains.
        If useDeposit.eResult = eUsedResult.eNOError Then
            Dim objRs As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            ' This query only opens a recordset on the Balances table so that AddNew can be used;
            ' the rows it matches are never read.
            If objRs.Open("Select * From Balances Where Location='" & Replace(m_szLocation, "'", "''") & "' AND LedgerType='D'") = True Then
                objRs.AddNew()
                objRs.SetFields("Location", m_objSelected.m_szLocation)
                objRs.SetFields("Invoice", m_objSelected.m_lBillRef)
                objRs.SetFields("CustCode", m_objSelected.m_lCustomerNo)
                objRs.SetFields("Status", String.Empty)
                ' Written as a '-' deposit debit for this invoice. The next InitList adds it to
                ' m_dTotalDebits, which lowers the balance shown for the booking.
                objRs.SetFields("Amount", dValueToUse)
                objRs.SetFields("BalDate", cUtilities.FormatDateString(Date.Now, False, "/"))
                objRs.SetFields("LedgerType", "D")
                objRs.SetFields("BalanceType", "-")
                objRs.SetFields("PaymentType", cGlobalValues.ePaymentType.eCredit)
                If objRs.Update() = False Then
                    useDeposit.eResult = eUsedResult.eDataBaseUpdateError
                Else
                    Dim objLedger As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                    ' Finds the deposit ledger row for the same bill. If no row matches, the
                    ' ledger is left unchanged, eResult stays eNOError and dValueUsed stays 0.
                    If objLedger.Open("Select * From Ledger Where Location='" & Replace(m_szLocation, "'", "''") & "' AND Type='D' AND BillRef=" & m_objSelected.m_lBillRef) = True Then
                        If objLedger.EOF = False Then
                            objLedger.Edit()
                            objLedger.SetFields("BillOutstanding", cUtilities.ObjectToDouble(objLedger.Fields("BillOutstanding")) + dValueToUse)
                            If objLedger.Update() = False Then
                                useDeposit.eResult = eUsedResult.eDataBaseUpdateError
                            Else
                                ' dValueUsed is set only here, after both the Balances insert and
                                ' the ledger update have succeeded.
                                useDeposit.dValueUsed = dValueToUse
                            End If
                        End If
                    End If
                    objLedger.Close()
                End If
            End If
            objRs.Close()
        End If
        Return useDeposit
    End Function

    ''' <summary>
    ''' Column numbers 1 to 5 match the SetItem indices used in InitList, so the columns must exist
    ''' before InitList adds any rows.
    ''' </summary>
    Private Sub frmCustomerSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "Ref")
        RoundedListview1.AddCol(2, 1, 150, StringAlignment.Near, "Customer")
        RoundedListview1.AddCol(3, 1, 150, StringAlignment.Near, "Contact")
        RoundedListview1.AddCol(4, 1, 100, StringAlignment.Near, "Booking Date")
        RoundedListview1.AddCol(5, 1, 100, StringAlignment.Near, "Balance")

        RoundedListview1.ShowHeaders = True
        InitList()
    End Sub

    ''' <summary>
    ''' Turns the number into text so it matches the keys InitList stored from the Code field. It
    ''' returns Nothing when the customer is not cached, and InitList then skips that ledger row.
    ''' </summary>
    Private Function FindCache(ByVal lCustomer As Long) As cCustomerInfo
        Dim szKey As String = lCustomer
        If m_arrCustomerCache.Contains(szKey) = True Then
            FindCache = CType(m_arrCustomerCache(szKey), cCustomerInfo)
        Else
            FindCache = Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the stored totals. When an invoice has no debit rows it returns a new zero total
    ''' without adding it to the table, so the ledger row shows its full BillTotal. It never returns
    ''' Nothing.
    ''' </summary>
    Private Function FindBalance(ByVal lInvoiceNo As Long) As cBalanceTotal
        If m_arrBalances.Contains(lInvoiceNo) = True Then
            FindBalance = CType(m_arrBalances(lInvoiceNo), cBalanceTotal)
        Else
            FindBalance = New cBalanceTotal
        End If
    End Function
    ''' <summary>
    ''' The order of the passes matters. The debit totals and the customer cache must both be filled
    ''' before the ledger pass, which reads them through FindBalance and FindCache.
    ''' </summary>
    Private Sub InitList()

        RoundedListview1.ClearItems()

        m_arrCustomerCache.Clear()
        m_arrBalances.Clear()

        Dim objCust As cStockLinkRecordSet = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Pass one sums deposit debit amounts per invoice.
        If objCust.Open("Select * From Balances Where Location='" & Replace(m_szLocation, "'", "''") & "' AND LedgerType='D' AND BalanceType='-'") = True Then
            While objCust.EOF = False
                Dim lInvoice As Long = CLng(objCust.Fields("Invoice"))

                Dim objBalance As cBalanceTotal
                ' An invoice may have several debit rows; they all add into one shared
                ' cBalanceTotal.
                If m_arrBalances.ContainsKey(lInvoice) = True Then
                    objBalance = CType(m_arrBalances(lInvoice), cBalanceTotal)
                Else
                    objBalance = New cBalanceTotal
                    m_arrBalances.Add(lInvoice, objBalance)
                End If

                Dim szBalanceType As String = CStr(objCust.Fields("BalanceType"))

                If szBalanceType = "-" Then
                    objBalance.m_dTotalDebits += cUtilities.ObjectToDouble(objCust.Fields("Amount"))
                End If

                objCust.MoveNext()
            End While
        End If
        objCust.Close()

        Dim szCustomer As String

        Dim objCust2 As cStockLinkRecordSet = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)

        ' Pass two caches every customer at the location. If a code appears more than once, the
        ' first row wins.
        If objCust2.Open("Select * From Customer Where Location='" & Replace(m_szLocation, "'", "''") & "'") = True Then
            While objCust2.EOF = False
                szCustomer = objCust2.Fields("Code")

                If m_arrCustomerCache.Contains(szCustomer) = False Then
                    Dim objHolder As New cCustomerInfo
                    objHolder.m_lCustomerNo = CType(objCust2.Fields("Code"), Long)
                    objHolder.m_szTitle = CType(objCust2.Fields("Title"), String)
                    objHolder.m_szFirstName = CType(objCust2.Fields("FName"), String)
                    objHolder.m_szLastName = CType(objCust2.Fields("Name"), String)
                    objHolder.m_szAddress1 = CType(objCust2.Fields("Address"), String)
                    objHolder.m_szAddress2 = CType(objCust2.Fields("Address2"), String)
                    objHolder.m_szAddress3 = CType(objCust2.Fields("Address3"), String)
                    objHolder.m_szAddress4 = CType(objCust2.Fields("Address4"), String)
                    objHolder.m_szPostCode = CType(objCust2.Fields("PostCode"), String)
                    objHolder.m_szPhone = CType(objCust2.Fields("Phone"), String)
                    objHolder.m_szLocation = CType(objCust2.Fields("Location"), String)
                    objHolder.m_szEmail = CType(objCust2.Fields("Email"), String)
                    objHolder.m_szFax = CType(objCust2.Fields("Fax"), String)
                    objHolder.m_dtDOB = CType(objCust2.Fields("DOB"), Date)
                    objHolder.m_szCompanyName = CType(objCust2.Fields("CompanyName"), String)
                    objHolder.m_szMobile = CType(objCust2.Fields("Mobile"), String)
                    m_arrCustomerCache.Add(objHolder, szCustomer)
                End If
                objCust2.MoveNext()
            End While
        End If
        objCust2.Close()

        Dim objLedger As cStockLinkRecordSet = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Pass three reads open deposit bookings. The ORDER BY gives the display order when no
        ' sort has been saved.
        If objLedger.Open("Select * From Ledger Where Location='" & Replace(m_szLocation, "'", "''") & "' AND Type='D' AND Complete=0 ORDER BY CustomerCode,BookingDate") = True Then

            Dim lInvoice As Long

            Dim objCustomerLocate As cCustomerInfo

            While objLedger.EOF = False

                lInvoice = CLng(objLedger.Fields("BillRef"))

                Dim objBalance As cBalanceTotal = FindBalance(lInvoice)
                If objBalance IsNot Nothing Then
                    ' Credits are replaced with BillTotal rather than added to. For example, a
                    ' BillTotal of 100 with debits of 30 and 20 gives a balance of 50, so the row
                    ' is listed as 50.00, while debits of 100 give 0 and the row is skipped.
                    objBalance.m_dTotalCredits = CType(objLedger.Fields("BillTotal"), Double)
                    If objBalance.Balance > 0 Then  'Customer Has A Credit
                        objCustomerLocate = FindCache(CType(objLedger.Fields("CustomerCode"), Long))
                        If objCustomerLocate IsNot Nothing Then
                            ' A new cCustomerInfo is built for each ledger row instead of reusing
                            ' the cached one. A customer with two open bookings therefore gets two
                            ' items, each with its own balance and bill reference.
                            Dim objHolder As New cCustomerInfo
                            objHolder.m_lCustomerNo = objCustomerLocate.m_lCustomerNo
                            objHolder.m_szTitle = objCustomerLocate.m_szTitle
                            objHolder.m_szFirstName = objCustomerLocate.m_szFirstName
                            objHolder.m_szLastName = objCustomerLocate.m_szLastName
                            objHolder.m_szAddress1 = objCustomerLocate.m_szAddress1
                            objHolder.m_szAddress2 = objCustomerLocate.m_szAddress2
                            objHolder.m_szAddress3 = objCustomerLocate.m_szAddress3
                            objHolder.m_szAddress4 = objCustomerLocate.m_szAddress4
                            objHolder.m_szPostCode = objCustomerLocate.m_szPostCode
                            objHolder.m_szPhone = objCustomerLocate.m_szPhone
                            objHolder.m_szLocation = objCustomerLocate.m_szLocation
                            objHolder.m_szEmail = objCustomerLocate.m_szEmail
                            objHolder.m_szFax = objCustomerLocate.m_szFax
                            objHolder.m_dtDOB = objCustomerLocate.m_dtDOB
                            objHolder.m_szCompanyName = objCustomerLocate.m_szCompanyName
                            objHolder.m_szMobile = objCustomerLocate.m_szMobile
                            objHolder.m_dBalance = objBalance.Balance
                            objHolder.m_lBillRef = lInvoice
                            ' If the booking date can't be converted to a Date, 1 January 1900 is
                            ' used instead.
                            Try
                                objHolder.m_dtBookingDate = CType(objLedger.Fields("BookingDate"), Date)
                            Catch ex As Exception
                                objHolder.m_dtBookingDate = New Date(1900, 1, 1)
                            End Try

                            objHolder.m_szContactName = CType(objLedger.Fields("ContactName"), String)
                            objHolder.m_szContactName = Trim(objHolder.m_szContactName)

                            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                            objItem.SetItem(1, 1, objHolder.m_lBillRef)
                            objItem.SetItem(2, 1, objHolder.FormattedName)
                            objItem.SetItem(3, 1, objHolder.m_szContactName)
                            objItem.SetItem(4, 1, objHolder.m_dtBookingDate)
                            ' Shows the balance to two decimals; for example, 12.5 is shown as
                            ' 12.50.
                            objItem.SetItem(5, 1, Format(objHolder.m_dBalance, "#0.00"))
                            ' This copy is what OnSelect later stores as m_objSelected.
                            objItem.ItemData = objHolder

                            If objHolder.m_dBalance > 0 Then
                                RoundedListview1.AddItem(objItem)
                            End If
                        End If
                    End If
                End If

                objLedger.MoveNext()
            End While
        End If

        objLedger.Close()

        ' Sorts again by the last column the user chose, because ClearItems threw away the
        ' previous order.
        If m_stSortOrderList.lSortCol > 0 Then
            RoundedListview1.Sort(CInt(m_stSortOrderList.lSortCol), m_stSortOrderList.eSortType)
        End If
    End Sub

    ''' <summary>
    ''' Clearing the selection makes SelectedCustomer return Nothing after a cancel.
    ''' </summary>
    Private Sub OnCancel()
        m_objSelected = Nothing
        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub
    Private Sub frmCustomerSearch_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmCustomerSearch_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' OK, Enter, double-click and the list's own OK all arrive here. With nothing selected, the
    ''' form stays open.
    ''' </summary>
    Private Sub OnSelect()
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem

        If objItem IsNot Nothing Then
            m_objSelected = CType(objItem.ItemData, cCustomerInfo)
            Me.CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Inserts or updates a customer row for the record's own location. It returns False for
    ''' Nothing, for a failed open or for a failed update, and True only when Update succeeds.
    ''' </summary>
    Private Function AddCustomer(ByVal objAddedRec As EposDatabase.cCustomerInfo) As Boolean
        If objAddedRec Is Nothing Then
            AddCustomer = False
        Else
            Dim objRs As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            ' A customer number below 1 marks a new customer. It gets one more than the highest
            ' Code at the location (for example, 41 gives 42), and the number is written back into
            ' objAddedRec.
            If objAddedRec.m_lCustomerNo < 1 Then
                objAddedRec.m_lCustomerNo = objRs.MaxNo("Customer", "Code", "Location='" & Replace(objAddedRec.m_szLocation, "'", "''") & "'") + 1
            End If
            Dim bSt As Boolean = False
            If objRs.Open("Select * From Customer Where Code=" & objAddedRec.m_lCustomerNo & " AND Location='" & Replace(objAddedRec.m_szLocation, "'", "''") & "'") = True Then

                ' EOF means no row has this code at this location, so a new row is added with
                ' Location and Code set. An existing row keeps its Location and Code and has only
                ' the other fields overwritten.
                If objRs.EOF = True Then
                    objRs.AddNew()
                    objRs.SetFields("Location", objAddedRec.m_szLocation)
                    objRs.SetFields("Code", objAddedRec.m_lCustomerNo)
                Else
                    objRs.Edit()
                End If
                objRs.SetFields("Title", objAddedRec.m_szTitle)
                objRs.SetFields("FName", objAddedRec.m_szFirstName)
                objRs.SetFields("Name", objAddedRec.m_szLastName)
                objRs.SetFields("Address", objAddedRec.m_szAddress1)
                objRs.SetFields("Address2", objAddedRec.m_szAddress2)
                objRs.SetFields("Address3", objAddedRec.m_szAddress3)
                objRs.SetFields("Address4", objAddedRec.m_szAddress4)
                objRs.SetFields("PostCode", objAddedRec.m_szPostCode)
                objRs.SetFields("Phone", objAddedRec.m_szPhone)
                objRs.SetFields("Fax", objAddedRec.m_szFax)
                objRs.SetFields("Mobile", objAddedRec.m_szMobile)
                objRs.SetFields("eMail", objAddedRec.m_szEmail)
                objRs.SetFields("DOB", cUtilities.FormatDateString(objAddedRec.m_dtDOB, False, "/"))
                objRs.SetFields("CompanyName", objAddedRec.m_szCompanyName)
                Dim szError As String = "Cannot Update Customer Table"
                bSt = objRs.Update()
                ' The recordset's last error replaces the default text and is shown in a modal
                ' box. The function still returns False.
                If bSt = False Then
                    szError = objRs.GetLastError
                    Dim objMsg As New frmMsgBox("Error On Customer Table", szError)
                    objMsg.initOK()
                    objMsg.ShowDialog()
                    objMsg.Dispose()
                End If
            End If
            objRs.Close()
            AddCustomer = bSt
        End If
    End Function

    ''' <summary>
    ''' Only a user key is handled here. It opens the new-customer form; on OK it saves the
    ''' customer, rebuilds the list and tries to select that customer's entry.
    ''' </summary>
    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton

        If e.ButtonKey IsNot Nothing Then

            If e.ButtonKey.IsUserKey Then

                Dim objForm As frmCustomerAddEdit = New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.StockLinkLocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eNewCust, cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, False, False, Nothing, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eNormal)
                objForm.ShowDialog()
                If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim objCustInfo As cCustomerInfo = objForm.SelectedCustomer
                    AddCustomer(objCustInfo)
                    ' The list is rebuilt so that it reflects the database after the save.
                    InitList()

                    Dim objCustomer As cCustomerInfo = objForm.SelectedCustomer

                    ' Selects the first item whose customer number matches. If the customer has no
                    ' open deposit with credit, nothing matches and the selection is left as it
                    ' was.
                    For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In RoundedListview1.GetItems()
                        Dim objCustItem As cCustomerInfo = objItem.ItemData

                        If objCustItem.m_lCustomerNo = objCustomer.m_lCustomerNo Then
                            RoundedListview1.SelectItemFromItemData(objItem.ItemData)
                            Exit For
                        End If
                    Next objItem
                End If

                objForm.Dispose()
                objForm = Nothing


            End If

        End If

    End Sub

    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        OnSelect()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        OnSelect()
    End Sub

    ''' <summary>
    ''' szLocation limits the list to one location; dValueToUse and iCurrentSession are stored in
    ''' fields.
    ''' </summary>
    Public Sub New(ByVal szLocation As String, ByVal dValueToUse As Double, iCurrentSession As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        SetControlFonts()
        ' Add any initialization after the InitializeComponent() call.
        m_dValueToUse = dValueToUse
        m_iCurrentSession = iCurrentSession
        m_szLocation = szLocation
        ' With no location given, the first Location row of Type 'M' is used. If there is none,
        ' the location stays empty.
        If m_szLocation.Length = 0 Then
            Dim objLocation As cStockLinkRecordSet = New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            If objLocation.Open("Select * From Location Where Type='M'") = True Then
                If objLocation.EOF = False Then
                    m_szLocation = objLocation.Fields("Code")
                End If
            End If
            objLocation.Close()
        End If
        ' Keystrokes from the on-screen keyboard go to the list.
        InputKeyboard1.FocusControl = RoundedListview1

        If gblOptions.cThisECR IsNot Nothing Then

            ' The ECR flag for disabled beeps is applied to both the keyboard and the list.
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableBeeps)
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableBeeps)

        End If

        RoundedListview1.ItemPadding = 10

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Saves the column and order so InitList can apply them after a rebuild. It also makes the
    ''' sorted column the one searched from the keyboard.
    ''' </summary>
    Private Sub RoundedListview1_OnSort(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListViewSortArgs) Handles RoundedListview1.OnSort
        RoundedListview1.SearchCol = e.SortCol
        m_stSortOrderList.eSortType = e.SortOrder
        m_stSortOrderList.lSortCol = e.SortCol
    End Sub

End Class
