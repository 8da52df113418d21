' Shows one customer's open ledger entries at a location, each with its amount paid and amount
' outstanding, and returns the one the user picks or a new one added through
' frmEnterLedgerDetails. The constructor fixes the customer and the location. The Load handler
' adds the columns and calls StockLinkInitList. That method fills a customer cache and per-invoice
' balance totals first, then builds the list rows from both. OnSelect, OnCancel and the Add Ledger
' key set m_objSelected before closing, and the caller reads it back through SelectedLedger.
Imports EposDatabase
Imports EposComms
Imports System.Data.SqlClient
Imports CustomControl

Public Class frmSelectLedger

#Region "Members"
    ''' <summary>
    ''' Running credit and debit totals for one invoice, built up from Balances rows in
    ''' StockLinkInitList.
    ''' </summary>
    Private Class cBalanceTotal
        Public Sub New()
            m_dTotalCredits = 0
            m_dTotalDebits = 0
        End Sub
        Public m_dTotalCredits As Double = 0
        Public m_dTotalDebits As Double = 0
        ''' <summary>
        ''' Credits minus debits, e.g. credits 50 and debits 20 give 30.
        ''' </summary>
        ReadOnly Property Balance As Double
            Get
                Balance = m_dTotalCredits - m_dTotalDebits
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Set by OnSelect or the Add Ledger key and cleared by OnCancel, so after a cancel the caller
    ''' gets Nothing.
    ''' </summary>
    Private m_objSelected As frmEnterLedgerDetails.cLedgerDetails
    ''' <summary>
    ''' Starts with column 0, which means no sort is applied until the user sorts a column.
    ''' </summary>
    Private m_stSortOrderList As LastSort
    Private m_szLocation As String = String.Empty
    ''' <summary>
    ''' Keyed by the customer code as a string, because Collection keys are strings; FindCache uses
    ''' the same form of key.
    ''' </summary>
    Private m_arrCustomerCache As Collection = New Collection
    ''' <summary>
    ''' Keyed by the invoice number boxed as a Long. A lookup with a boxed Integer would not match,
    ''' so callers must pass a Long.
    ''' </summary>
    Private m_arrBalances As Hashtable = New Hashtable
    Private m_dValueToUse As Double
    Private m_objCustomer As cCustomerInfo
#End Region
#Region "Properties"
    Public ReadOnly Property SelectedLedger() As frmEnterLedgerDetails.cLedgerDetails
        Get
            SelectedLedger = m_objSelected
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Result codes that go with an amount in UsedDepsoit_Result.
    ''' </summary>
    Public Enum eUsedResult
        eNOError = 0
        eNoSelectedCustomer = 1
        eInsufficentFunds = 2
        eDataBaseUpdateError = 3
    End Enum

    Public Structure UsedDepsoit_Result
        Public dValueUsed As Double
        Public eResult As eUsedResult
    End Structure

#Region "Form Handlers"

    ''' <summary>
    ''' Runs after the constructor, so the ItemPadding of 15 here replaces the 10 set there.
    ''' </summary>
    Private Sub frmCustomerSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "Ref")
        RoundedListview1.AddCol(2, 1, 150, StringAlignment.Near, "Customer")
        RoundedListview1.AddCol(3, 1, 150, StringAlignment.Near, "Contact")
        RoundedListview1.AddCol(4, 1, 90, StringAlignment.Near, "Date")
        RoundedListview1.AddCol(5, 1, 90, StringAlignment.Near, "Amount")
        RoundedListview1.AddCol(6, 1, 90, StringAlignment.Near, "Paid")
        RoundedListview1.AddCol(7, 1, 90, StringAlignment.Near, "Outstanding")
        RoundedListview1.ShowHeaders = True
        RoundedListview1.ItemPadding = 15
        StockLinkInitList()
    End Sub

    ''' <summary>
    ''' Returns Nothing when the customer was not loaded by StockLinkInitList, and the caller then
    ''' skips that ledger row.
    ''' </summary>
    Private Function FindCache(ByVal lCustomer As Long) As cCustomerInfo
        Dim szItem As String = CStr(lCustomer)
        If m_arrCustomerCache.Contains(szItem) Then
            FindCache = CType(m_arrCustomerCache.Item(szItem), cCustomerInfo)
        Else
            FindCache = Nothing
        End If
    End Function

    ''' <summary>
    ''' Never returns Nothing: an invoice with no Balances rows gets a fresh zeroed total, so its
    ''' Paid column shows 0.00.
    ''' </summary>
    Private Function FindBalance(ByVal lInvoiceNo As Long) As cBalanceTotal
        If m_arrBalances.Contains(lInvoiceNo) Then
            FindBalance = CType(m_arrBalances.Item(lInvoiceNo), cBalanceTotal)
        Else
            FindBalance = New cBalanceTotal
        End If
    End Function

    ''' <summary>
    ''' Runs three queries in order. The customer cache and the balance totals must be filled before
    ''' the ledger loop reads them through FindCache and FindBalance.
    ''' </summary>
    Private Sub StockLinkInitList()
        RoundedListview1.ClearItems()
        m_arrCustomerCache.Clear()
        Dim objRS As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Single quotes in the location are doubled so it stays inside the SQL string literal. The
        ' customer number goes in unquoted, as a number.
        If objRS.Open("Select * From Customer Where Location='" & m_szLocation.Replace("'", "''") & "' AND CODE=" & m_objCustomer.m_lCustomerNo) = True Then
            While objRS.EOF = False
                Dim szCustomer As String = objRS.Fields("Code")
                ' A repeated code is ignored, so the cache keeps only the first row for each code.
                If m_arrCustomerCache.Contains(szCustomer) = False Then
                    Dim objCustomer As New cCustomerInfo
                    objCustomer.m_lCustomerNo = objRS.Fields("Code")
                    objCustomer.m_szTitle = objRS.Fields("Title")
                    objCustomer.m_szFirstName = objRS.Fields("FName")
                    objCustomer.m_szLastName = objRS.Fields("Name")
                    objCustomer.m_szAddress1 = objRS.Fields("Address")
                    objCustomer.m_szAddress2 = objRS.Fields("Address2")
                    objCustomer.m_szAddress3 = objRS.Fields("Address3")
                    objCustomer.m_szAddress4 = objRS.Fields("Address4")
                    objCustomer.m_szPostCode = objRS.Fields("PostCode")
                    objCustomer.m_szPhone = objRS.Fields("Phone")
                    objCustomer.m_szLocation = objRS.Fields("Location")
                    objCustomer.m_szEmail = objRS.Fields("Email")
                    objCustomer.m_szFax = objRS.Fields("Fax")
                    objCustomer.m_dtDOB = CDate(objRS.Fields("DOB"))
                    objCustomer.m_szCompanyName = objRS.Fields("CompanyName")
                    objCustomer.m_szMobile = objRS.Fields("Mobile")
                    m_arrCustomerCache.Add(objCustomer, szCustomer)
                End If
                objRS.MoveNext()
            End While
        End If
        objRS.Close()

        Dim objRS3 As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Totals are built for every invoice at the location, not only this customer's, and are
        ' later matched to ledger rows by invoice number.
        If objRS3.Open("Select * From Balances Where Location='" & m_szLocation.Replace("'", "''") & "' AND LedgerType='L' AND BalanceType='+'") = True Then
            While objRS3.EOF = False
                Dim lBillRef As Long = objRS3.Fields("Invoice")
                Dim objBalanceTotals As cBalanceTotal
                ' Several Balances rows for the same invoice add into one cBalanceTotal.
                If m_arrBalances.ContainsKey(lBillRef) Then
                    objBalanceTotals = CType(m_arrBalances.Item(lBillRef), cBalanceTotal)
                Else
                    objBalanceTotals = New cBalanceTotal
                    m_arrBalances.Add(lBillRef, objBalanceTotals)
                End If
                ' The BalanceType of each row decides whether its amount is added to debits or to
                ' credits.
                Select Case CStr(objRS3.Fields("BalanceType"))
                    Case "-" : objBalanceTotals.m_dTotalDebits += cUtilities.ObjectToDouble(objRS3.Fields("Amount"))
                    Case "+" : objBalanceTotals.m_dTotalCredits += cUtilities.ObjectToDouble(objRS3.Fields("Amount"))
                End Select
                objRS3.MoveNext()
            End While
        End If
        objRS3.Close()

        Dim rsComps As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Only ledger rows for this customer that are not complete and are still editable are
        ' listed, ordered by booking date.
        If rsComps.Open("Select * From Ledger Where Location='" & m_szLocation.Replace("'", "''") & "' AND CustomerCode=" & m_objCustomer.m_lCustomerNo & " AND Type='L' AND Complete=0 AND Editable=1 ORDER BY CustomerCode,BookingDate") = True Then
            While rsComps.EOF = False

                Dim lBillRef As Long = rsComps.Fields("BillRef")
                Dim objBalanceTotals As cBalanceTotal = FindBalance(lBillRef)
                If objBalanceTotals IsNot Nothing Then
                    ' A ledger row whose customer is not in the cache is left out of the list.
                    Dim objCustomer As cCustomerInfo = FindCache(rsComps.Fields("CustomerCode"))
                    If objCustomer IsNot Nothing Then
                        Dim objDeposit As New frmEnterLedgerDetails.cLedgerDetails
                        objDeposit.m_lCustomerNo = objCustomer.m_lCustomerNo
                        objDeposit.m_szContactName = rsComps.Fields("ContactName")
                        objDeposit.m_szContactName = Trim(objDeposit.m_szContactName)
                        objDeposit.m_lBillRef = rsComps.Fields("BillRef")
                        objDeposit.m_dtEntryDate = rsComps.Fields("EntryDate")
                        objDeposit.m_dBalance = rsComps.Fields("BillTotal")
                        ' Paid is the summed credits for this invoice number.
                        objDeposit.m_dPaid = objBalanceTotals.m_dTotalCredits
                        objDeposit.m_lLedgerID = rsComps.Fields("ID")

                        Dim objNewItem As New RoundedListview.RoundedListViewItem
                        objNewItem.SetItem(1, 1, objDeposit.m_lBillRef)
                        objNewItem.SetItem(2, 1, objCustomer.FormattedName)
                        objNewItem.SetItem(3, 1, objDeposit.m_szContactName)
                        objNewItem.SetItem(4, 1, objDeposit.m_dtEntryDate)
                        objNewItem.SetItem(5, 1, Format$(objDeposit.m_dBalance, "#0.00"))
                        objNewItem.SetItem(6, 1, Format$(objDeposit.m_dPaid, "#0.00"))
                        ' Outstanding is the bill total minus paid, e.g. a BillTotal of 100 with
                        ' 30 paid shows 70.00.
                        objNewItem.SetItem(7, 1, Format$(objDeposit.m_dBalance - objDeposit.m_dPaid, "#0.00"))
                        ' The details object rides on the row, so OnSelect can return it without
                        ' reading the database again.
                        objNewItem.ItemData = objDeposit
                        RoundedListview1.AddItem(objNewItem)
                    End If
                End If
                rsComps.MoveNext()
            End While
        End If
        rsComps.Close()
        ' Re-applies the last column sort the user picked, if any.
        If m_stSortOrderList.lSortCol > 0 Then
            RoundedListview1.Sort(CInt(m_stSortOrderList.lSortCol), m_stSortOrderList.eSortType)
        End If
    End Sub
    Private Sub OnCancel()
        m_objSelected = Nothing
        Me.CloseForm(DialogResult.Cancel)
    End Sub
    Private Sub frmCustomerSearch_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmCustomerSearch_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' With no row selected, nothing happens and the form stays open.
    ''' </summary>
    Private Sub OnSelect()
        Dim objItem As RoundedListview.RoundedListViewItem = Me.RoundedListview1.SelectedItem
        If objItem IsNot Nothing Then
            m_objSelected = CType(objItem.ItemData, frmEnterLedgerDetails.cLedgerDetails)
            CloseForm(DialogResult.OK)
        End If
    End Sub
    ''' <summary>
    ''' The user key is labelled Add Ledger in the constructor.
    ''' </summary>
    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        If e.ButtonKey.IsUserKey Then
            Dim objNew As New frmEnterLedgerDetails(m_objCustomer)
            Dim bOkToEnter As Boolean = False
            ' A new ledger can only be entered when the location has an open business week;
            ' otherwise a message is shown instead.
            If objNew.HasOpenBusWeek Then
                objNew.ShowDialog()
                If objNew.DialogResult = Windows.Forms.DialogResult.OK Then
                    m_objSelected = objNew.ReturnData
                    bOkToEnter = True
                End If
            Else
                Dim objMsg As New frmMsgBox("Error", cUsrTxt.Txt("No Open Business Week For Location #1", cGlobalOptions.GetOption.LocationCode))
                ' The message closes by itself after the timeout as if its first button were
                ' pressed.
                objMsg.SetAutoCloseTimeOut(20, eButtonSelected.eButton1)
                objMsg.initOK()
                objMsg.ShowDialog()
                objMsg.Dispose()
            End If
            ' The entry form is disposed before this form closes; ReturnData has already been
            ' copied into m_objSelected.
            objNew.Dispose()
            objNew = Nothing
            ' A new entry closes this form with OK, so the caller gets it through SelectedLedger
            ' just like a picked row.
            If bOkToEnter Then
                CloseForm(DialogResult.OK)
            End If

        End If
    End Sub
    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        OnSelect()
    End Sub
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked

    End Sub

#End Region

    ''' <summary>
    ''' Last sort chosen by the user, recorded in RoundedListview1_OnSort.
    ''' </summary>
    Private Structure LastSort
        Public lSortCol As Long
        Public eSortType As RoundedListview.RoundedListViewItem.eSortOrder
    End Structure

    ''' <summary>
    ''' The location and customer given here limit every query in StockLinkInitList.
    ''' </summary>
    Public Sub New(ByVal objCustomer As cCustomerInfo, ByVal szLocation As String, ByVal dValueToUse As Double)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()
        m_objCustomer = objCustomer
        m_dValueToUse = dValueToUse
        m_szLocation = szLocation
        ' With no location given, the first Location row of type M is used. If there is none, the
        ' location stays empty and the queries match it literally.
        If m_szLocation.Length = 0 Then
            Dim objLocation As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, cGlobalOptions.GetOption.m_szStockLinkDataBasePass, cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            If objLocation.Open("Select * From Location Where Type='M'") Then
                If objLocation.EOF = False Then
                    m_szLocation = objLocation.Fields("Code")
                End If
            End If
            objLocation.Close()
        End If
        InputKeyboard1.FocusControl = RoundedListview1
        InputKeyboard1.UserKey1 = "Add Ledger"
        InputKeyboard1.Key(0, 4).m_dKeyOffsetWidth = 2.4
        InputKeyboard1.Key(0, 5).m_dKeyOffsetWidth = 0

        ' The beep setting of both controls comes from the current terminal record's NoBeep flag,
        ' when that record exists.
        If gblOptions.cThisECR IsNot Nothing Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.NoBeep)
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.NoBeep)
        End If
        RoundedListview1.ItemPadding = 10
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Stores the sorted column and order so StockLinkInitList can sort the same way, and makes
    ''' that column the list's search column.
    ''' </summary>
    Private Sub RoundedListview1_OnSort(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListViewSortArgs) Handles RoundedListview1.OnSort
        RoundedListview1.SearchCol = e.SortCol
        m_stSortOrderList.eSortType = e.SortOrder
        m_stSortOrderList.lSortCol = e.SortCol
    End Sub
End Class
