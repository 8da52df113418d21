''' <summary>
''' Lets the user pick a customer for one location from a touch list, and add or edit customers on
''' the way. The constructor settles the location, and Load builds the columns and calls InitList,
''' which loads every Customer row for that location from the StockLink database. OK, Enter or a
''' list OK press hands the highlighted row's cCustomerInfo to SelectedCustomer and closes with
''' DialogResult.OK, while either cancel path clears it and closes with Cancel. "Add New" and a
''' double click open frmCustomerAddEdit, save the result through AddCustomer and then reload the
''' list. The last header sort is kept in m_stSortOrderList so that each reload applies it again.
''' </summary>
Public Class frmCustomerSearch
    Private m_objSelected As EposDatabase.cCustomerInfo = Nothing
    ''' <summary>
    ''' Written only by RoundedListview1_OnSort and read by InitList. lSortCol starts at 0, which
    ''' InitList treats as "no sort yet".
    ''' </summary>
    Private m_stSortOrderList As LastSort
    ''' <summary>
    ''' Fixed in the constructor and used as the Location filter in InitList. AddCustomer uses the
    ''' record's own m_szLocation instead of this field.
    ''' </summary>
    Private m_szLocation As String

    Public ReadOnly Property SelectedCustomer As EposDatabase.cCustomerInfo
        Get
            Return m_objSelected
        End Get
    End Property
    Private Structure LastSort
        Dim lSortCol As Long
        Dim eSortType As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder
    End Structure
    ''' <summary>
    ''' Load runs after the constructor, so ItemPadding 15 here replaces the 10 set at the end of
    ''' New. The column numbers 1 to 6 must match the SetItem column numbers in InitList.
    ''' </summary>
    Private Sub frmCustomerSearch_Load(sender As Object, e As EventArgs) Handles Me.Load

        RoundedListview1.AddCol(1, 1, 50, StringAlignment.Near, "Title")
        RoundedListview1.AddCol(2, 1, 130, StringAlignment.Near, "ForeName")
        RoundedListview1.AddCol(3, 1, 130, StringAlignment.Near, "SurName")
        RoundedListview1.AddCol(4, 1, 240, StringAlignment.Near, "Address")
        RoundedListview1.AddCol(5, 1, 80, StringAlignment.Near, "Postcode")
        RoundedListview1.AddCol(6, 1, 100, StringAlignment.Near, "Telephone")
        RoundedListview1.ShowHeaders = True
        RoundedListview1.ItemPadding = 15

        InitList()

    End Sub

    ''' <summary>
    ''' Rebuilds the whole list from the database rather than patching single rows, so it is called
    ''' again after every add or edit. Each row's ItemData holds the full cCustomerInfo, including
    ''' fields such as email and DOB that have no column.
    ''' </summary>
    Private Sub InitList()
        RoundedListview1.ClearItems()

        Dim rsTemp As New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Single quotes in the location are doubled so the value stays inside the SQL string
        ' literal. If Open fails, the list is simply left empty, and Close below still runs.
        If rsTemp.Open("Select * From Customer Where Location='" & Replace(m_szLocation, "'", "''") & "'") Then
            Do While rsTemp.EOF = False
                Dim objCustomer As New EposDatabase.cCustomerInfo
                objCustomer.m_lCustomerNo = rsTemp.Fields("Code")
                objCustomer.m_szTitle = rsTemp.Fields("Title")
                objCustomer.m_szFirstName = rsTemp.Fields("FName")
                objCustomer.m_szLastName = rsTemp.Fields("Name")
                objCustomer.m_szAddress1 = rsTemp.Fields("Address")
                objCustomer.m_szAddress2 = rsTemp.Fields("Address2")
                objCustomer.m_szAddress3 = rsTemp.Fields("Address3")
                objCustomer.m_szAddress4 = rsTemp.Fields("Address4")
                objCustomer.m_szPostCode = rsTemp.Fields("PostCode")
                objCustomer.m_szPhone = rsTemp.Fields("Phone")
                objCustomer.m_szLocation = rsTemp.Fields("Location")
                objCustomer.m_szEmail = rsTemp.Fields("Email")
                objCustomer.m_szFax = rsTemp.Fields("Fax")
                objCustomer.m_dtDOB = rsTemp.Fields("DOB")
                objCustomer.m_szCompanyName = rsTemp.Fields("CompanyName")
                'FleetLink additional
                objCustomer.m_szMobile = rsTemp.Fields("Mobile")
                Dim itmX As New CustomControl.RoundedListview.RoundedListViewItem
                itmX.SetItem(1, 1, objCustomer.m_szTitle)
                itmX.SetItem(2, 1, objCustomer.m_szFirstName)
                itmX.SetItem(3, 1, objCustomer.m_szLastName)
                itmX.SetItem(4, 1, objCustomer.m_szAddress1)
                itmX.SetItem(5, 1, objCustomer.m_szPostCode)
                itmX.SetItem(6, 1, objCustomer.m_szPhone)
                itmX.ItemData = objCustomer

                RoundedListview1.AddItem(itmX)
                rsTemp.MoveNext()
            Loop
        End If
        rsTemp.Close()
        ' Re-applies the column and order last picked in the header. Without this, a reload after
        ' an add or edit would come back in query order.
        If m_stSortOrderList.lSortCol > 0 Then
            RoundedListview1.Sort(m_stSortOrderList.lSortCol, m_stSortOrderList.eSortType)
        End If

    End Sub

    ''' <summary>
    ''' Clears the selection first, so a caller reading SelectedCustomer after Cancel gets Nothing.
    ''' </summary>
    Private Sub OnCancel()
        m_objSelected = Nothing
        'close form
        CloseForm(DialogResult.Cancel)
    End Sub
    Private Sub frmCustomerSearch_OnCancelPressed(sender As Object, e As EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmCustomerSearch_OnOKPressed(sender As Object, e As EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' With no highlighted row the method returns and the form stays open. The OK button, the
    ''' keyboard Enter key and the list's OK press all end up here.
    ''' </summary>
    Private Sub OnSelect()
        Dim itmX As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If itmX Is Nothing Then Exit Sub

        m_objSelected = itmX.ItemData
        'Close form
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Inserts the customer or updates the existing one, keyed on Code and Location. Returns True
    ''' only when Update succeeds. A failed Update shows a message box. A failed Open shows a message
    ''' box and returns False, because bRes starts as False.
    ''' </summary>
    Private Function AddCustomer(ByVal objAddedRec As EposDatabase.cCustomerInfo) As Boolean

        ' The record is opened again by Code and Location, so the same method serves both "Add
        ' New" and double-click edits.
        If objAddedRec Is Nothing Then Return False

        Dim bRes As Boolean, szError As String
        Dim rsTemp As New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)

        ' A customer number below 1 means the customer is new, so the next number is taken per
        ' location. For example, if the highest Code for location "A1" is 41, the new customer
        ' gets 42. The number is written back into objAddedRec.
        If objAddedRec.m_lCustomerNo < 1 Then
            objAddedRec.m_lCustomerNo = rsTemp.MaxNo("Customer", "Code", "Location='" & Replace(objAddedRec.m_szLocation, "'", "''") & "'") + 1
        End If

        If rsTemp.Open("Select * From Customer Where Code=" & objAddedRec.m_lCustomerNo & " AND Location='" & Replace(objAddedRec.m_szLocation, "'", "''") & "'") Then
            ' Location and Code are set only on a new row. When an existing row is edited, its key
            ' columns stay as they are.
            If rsTemp.EOF Then
                rsTemp.AddNew()
                rsTemp.SetFields("Location", objAddedRec.m_szLocation)
                rsTemp.SetFields("Code", objAddedRec.m_lCustomerNo)
            Else
                rsTemp.Edit()
            End If

            rsTemp.SetFields("Title", objAddedRec.m_szTitle)
            rsTemp.SetFields("FName", objAddedRec.m_szFirstName)
            rsTemp.SetFields("Name", objAddedRec.m_szLastName)
            rsTemp.SetFields("Address", objAddedRec.m_szAddress1)
            rsTemp.SetFields("Address2", objAddedRec.m_szAddress2)
            rsTemp.SetFields("Address3", objAddedRec.m_szAddress3)
            rsTemp.SetFields("Address4", objAddedRec.m_szAddress4)
            rsTemp.SetFields("PostCode", objAddedRec.m_szPostCode)
            rsTemp.SetFields("Phone", objAddedRec.m_szPhone)
            rsTemp.SetFields("Fax", objAddedRec.m_szFax)
            rsTemp.SetFields("Mobile", objAddedRec.m_szMobile)
            rsTemp.SetFields("eMail", objAddedRec.m_szEmail)
            ' A date whose year is 1900 or earlier, such as an unset Date (year 1), is not
            ' written, so the DOB column keeps its stored value.
            If objAddedRec.m_dtDOB.Year > 1900 Then rsTemp.SetFields("DOB", EposDatabase.cUtilities.FormatDateString(objAddedRec.m_dtDOB, False, "/"))
            rsTemp.SetFields("CompanyName", objAddedRec.m_szCompanyName)
            ' This text is replaced by GetLastError before it is ever shown, so the message box
            ' shows the recordset's own error.
            szError = "Cannot Update Customer Table"
            bRes = rsTemp.Update()
            If bRes = False Then
                szError = rsTemp.GetLastError
                Dim msg As New frmMsgBox("Error On Customer Table", szError)
                msg.initOK()
                msg.ShowDialog()
                msg.Dispose()
            End If
        Else
            Dim msg As New frmMsgBox("Error On Customer Table", rsTemp.GetLastError)
            msg.initOK()
            msg.ShowDialog()
            msg.Dispose()
        End If
        rsTemp.Close()

        Return bRes
    End Function

    ''' <summary>
    ''' Only the user key, labelled "Add New" in the constructor, is handled here. Other keys are
    ''' left to the keyboard control, which has RoundedListview1 as its focus control.
    ''' </summary>
    Private Sub InputKeyboard1_OnButton(sender As Object, e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        If Not e.ButtonKey Is Nothing Then
            If e.ButtonKey.IsUserKey Then
                Dim FormObj As New frmCustomerAddEdit(Nothing, EposDatabase.cGlobalOptions.GetOption.StockLinkLocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.Telephone, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, False, True, Nothing, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.Add)
                FormObj.ShowDialog()
                If FormObj.DialogResult = DialogResult.OK Then
                    Dim objNewCustomer As EposDatabase.cCustomerInfo = FormObj.SelectedCustomer
                    ' The Boolean result is not checked. The list is reloaded whether or not the
                    ' save succeeded, and a failure has already shown its own message box.
                    AddCustomer(objNewCustomer)
                    InitList()
                    Dim objSelected As EposDatabase.cCustomerInfo = FormObj.SelectedCustomer
                    ' Finds the new customer in the reloaded list by customer number alone. That
                    ' is enough because InitList loads only one location.
                    For Each itmX As CustomControl.RoundedListview.RoundedListViewItem In RoundedListview1.GetItems()
                        If CType(itmX.ItemData, EposDatabase.cCustomerInfo).m_lCustomerNo = objSelected.m_lCustomerNo Then
                            RoundedListview1.SelectItemFromItemData(itmX.ItemData)
                            Exit For
                        End If
                    Next
                End If
                FormObj.Dispose()
                FormObj = Nothing
            End If
        End If
    End Sub

    Private Sub InputKeyboard1_OnButtonEnter(sender As Object, e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        OnSelect()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    ''' <summary>
    ''' Opens the editor in Edit mode with the row's existing object. Because that object already
    ''' has a Code, AddCustomer updates the matching row instead of inserting one. After the reload,
    ''' no row is selected again.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If Not e.Item Is Nothing Then
            Dim objSelected As EposDatabase.cCustomerInfo = e.Item.ItemData
            Dim FormObj As New frmCustomerAddEdit(objSelected, EposDatabase.cGlobalOptions.GetOption.StockLinkLocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.Telephone, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, False, True, Nothing, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.Edit)
            FormObj.ShowDialog()
            If FormObj.DialogResult = DialogResult.OK Then
                Dim objNewCustomer As EposDatabase.cCustomerInfo = FormObj.SelectedCustomer
                AddCustomer(objNewCustomer)
                InitList()
            End If
            FormObj.Dispose()
            FormObj = Nothing
        End If
    End Sub

    Public Sub New(ByVal szLocation As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        m_szLocation = szLocation
        ' An empty location is replaced by the Code of the first Location row with Type 'M'. If no
        ' such row exists, the location stays empty and InitList looks for customers with an empty
        ' Location.
        If m_szLocation.Length = 0 Then
            'No Location Provided So Override And Use First To Be Found In LOcation Table
            Dim rsTemp As New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass,
                                                           EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
            If rsTemp.Open("Select * From Location Where Type='M'") Then
                If rsTemp.EOF = False Then
                    m_szLocation = rsTemp.Fields("Code")
                End If
            End If
            rsTemp.Close()
        End If

        InputKeyboard1.FocusControl = RoundedListview1
        InputKeyboard1.UserKey1 = "Add New"
        ' Widens key (0,4) and sets the offset width of key (0,5) to 0, changing the layout of the
        ' on-screen keyboard's bottom row.
        InputKeyboard1.Key(0, 4).m_dKeyOffsetWidth = 2.4
        InputKeyboard1.Key(0, 5).m_dKeyOffsetWidth = 0

        ' The beep setting comes from the current ECR's flags, and only when an ECR record is
        ' loaded. Otherwise both controls keep their default.
        If Not gblOptions.cThisECR Is Nothing Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.BeepDisabled)
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.BeepDisabled)
        End If
        RoundedListview1.ItemPadding = 10
    End Sub

    Private Sub RoundedListview1_OnOkPressed(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Besides recording the sort for InitList, this makes typed keyboard input search the column
    ''' that was just sorted.
    ''' </summary>
    Private Sub RoundedListview1_OnSort(sender As Object, e As CustomControl.RoundedListview.RoundedListViewSortArgs) Handles RoundedListview1.OnSort
        RoundedListview1.SearchCol = e.SortCol
        m_stSortOrderList.eSortType = e.SortOrder
        m_stSortOrderList.lSortCol = e.SortCol
    End Sub

End Class
