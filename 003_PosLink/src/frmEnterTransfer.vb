' Lets the user build a stock transfer note for one location, keyed by location, the transfer
' order type and the note number, and then save it or send it on. The constructor stores the
' note's identity, opens a keyboard-device instance when device comms exist and fills the
' destination combo. On Load, a worker thread fills the shared product list m_arrItems under a
' SyncLock, then marshals InitHeader to the UI thread to load or start the header and list the
' stored lines. Lines come from barcode packets or the product selection dialog and are edited by
' double click; OK writes header and lines to the database. Send saves first, then posts the order
' through frmSendStockTakingUpdates and deletes the local copy only when that send reports no
' error.
Option Explicit On

Imports EposDatabase.cStockTakingOrderDetail
Imports EposDatabase
Imports System.Windows.Forms

Public Class frmEnterTransfer
    ''' <summary>
    ''' Declared WithEvents so barcode packets raise OnPacketRecieved below. It is created with the
    ''' form but opened only in the constructor, and only when device comms exist.
    ''' </summary>
    Private WithEvents m_objKeyboardInstance As cKeyboardInput.cKeyboardInstance = New cKeyboardInput.cKeyboardInstance

    ''' <summary>
    ''' Holds the selection dialog only while it is shown modally, so its OnProductAdd events reach
    ''' the handler below; it is disposed and reset to Nothing afterwards.
    ''' </summary>
    Private WithEvents m_frmProductSelection As frmAddProduct = Nothing

    Private m_szLocation As String
    Private m_szNoteNumber As String
    Private m_bAutoCompleteTransfers As Boolean
    ''' <summary>
    ''' May be Nothing; the send path then sends an empty clerk name.
    ''' </summary>
    Private m_objCuurentClerk As cClerkRec
    Private m_lSubCatFilter As Long
    ''' <summary>
    ''' Product records for this location that have a non-empty description. InitArray fills it on
    ''' the worker thread, and it also serves as the lock object for every reader, including the
    ''' barcode lookup and the selection dialog.
    ''' </summary>
    Private m_arrItems As ArrayList = New ArrayList
    Private m_arrKeys As HashTable = New HashTable
    ''' <summary>
    ''' These recordsets are reused by several methods; each Open is followed by Close so the next
    ''' caller starts from a closed recordset.
    ''' </summary>
    Private m_rstStockTakingProducts As cStockTakingProducts = New cStockTakingProducts
    Private m_rstStockTakingOrderDetail As cStockTakingOrderDetail = New cStockTakingOrderDetail
    Private m_rstStockTakingOrderHeader As cStockTakingOrderHeader = New cStockTakingOrderHeader
    Private m_rstStockTakingTaxRates As cStockTakingTaxRates = New cStockTakingTaxRates
    ''' <summary>
    ''' True between the on-screen keyboard's OnButton and AfterOnButton events, so the KeyPress
    ''' handler does not forward those keys to the keyboard instance.
    ''' </summary>
    Private m_bOSKPress As Boolean = False
    ''' <summary>
    ''' Filled from the stored header or set up as a new one in InitHeader. Save then rewrites its
    ''' totals, dates and destination, and the send path reads them back.
    ''' </summary>
    Private m_objHeaderRec As cStockTakingOrderHeader.cOrderHeaderRec = New cStockTakingOrderHeader.cOrderHeaderRec
    Private m_eEntryMode As FunctionFlags.cStockTaking.eEntryMethod

    Public Sub New(ByVal szLocation As String, ByVal szNoteNumber As String, ByVal bAutoCompleteTransfers As Boolean, ByVal objCurrentClerk As cClerkRec, ByVal eEntryMode As FunctionFlags.cStockTaking.eEntryMethod)
        MyBase.New()
        Dim objLocations As cStockTakingLocations
        Dim objTransferLocations As cStockTakingTransferLocations
        Me.InitializeComponent()
        AllowMoveDialog = False
        m_eEntryMode = eEntryMode
        m_szLocation = szLocation
        m_szNoteNumber = szNoteNumber
        m_bAutoCompleteTransfers = bAutoCompleteTransfers
        m_objCuurentClerk = objCurrentClerk
        ' Starts the line list empty; the stored lines are added later by InitHeader.
        lstItems.ClearItems()
        lstItems.ItemPadding = 12

        ' Without device comms the instance is never opened, so InstanceOpened stays false and
        ' WndProc passes every message straight to the base form.
        If cKeyboardInput.HasAnyDeviceComms Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, False)
        End If

        objLocations = New cStockTakingLocations
        objTransferLocations = New cStockTakingTransferLocations
        ' If any transfer locations are configured, the destination combo lists those; otherwise
        ' it falls back to the general location list. Both are given the current location.
        If objTransferLocations.Count("*", "") > 0 Then
            objTransferLocations.InitCombo(Me.comToLocation, m_szLocation)
        Else
            objLocations.InitCombo(Me.comToLocation, m_szLocation)
        End If
    End Sub
    ''' <summary>
    ''' Gives the opened keyboard instance the first look at each window message. The base form sees
    ''' the message only when the instance did not handle it, and any exception from the base
    ''' handler is discarded.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim blnHandled As Boolean = False
        If m_objKeyboardInstance IsNot Nothing AndAlso m_objKeyboardInstance.InstanceOpened Then
            blnHandled = m_objKeyboardInstance.WndProc(m)
        End If
        If blnHandled = False Then
            Try
                MyBase.WndProc(m)
            Catch objEx As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal, for example O'Neil
    ''' becomes O''Neil. Every query in this form builds its string values through this.
    ''' </summary>
    Private Function SqlText(ByVal szValue As String) As String
        Return Replace(szValue, "'", "''")
    End Function

    ''' <summary>
    ''' Runs on the worker thread started at Load. Holding the lock for the whole reload means a
    ''' barcode lookup or product dialog waits until the list is complete rather than seeing it half
    ''' filled.
    ''' </summary>
    Private Sub InitArray()
        Dim szSQL As String
        SyncLock m_arrItems
        m_arrItems.Clear()
        m_arrKeys.Clear()

        'Add all stock to the array
        szSQL = ""
        szSQL = "SELECT * FROM " & m_rstStockTakingProducts.TableName & " " &
            "Where Location = '" & SqlText(m_szLocation) & "'"
        If m_rstStockTakingProducts.Open(szSQL, True) Then
            Do While Not m_rstStockTakingProducts.EOF
                ' Products with an empty description are left out, so they can be neither scanned
                ' nor picked.
                If m_rstStockTakingProducts.StringValue("Description").Length > 0 Then
                    Dim objProduct As cStockTakingProducts.cProductRec = New cStockTakingProducts.cProductRec
                    objProduct.InitFromDatabase(m_rstStockTakingProducts)
                    ' Cleared after loading so that only products edited afterwards count as
                    ' changed in SaveProducts.
                    objProduct.ProductChanged = False
                    m_arrItems.Add(objProduct)
                End If
                m_rstStockTakingProducts.MoveNext()
            Loop
            m_rstStockTakingProducts.Close()
        End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Sets form controls, so it must run on the UI thread; DoWork reaches it through Invoke. It
    ''' reads the header with the same location, transfer type and note number key that Save and
    ''' DeleteOrder use.
    ''' </summary>
    Private Sub InitHeader()
        If m_rstStockTakingOrderHeader.Open("Select * From StockTakingOrderHeader Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & CInt(cStockTakingOrderHeader.eNumOrderType.eStockTransfer) & " AND OrderNo='" & SqlText(m_szNoteNumber) & "'", False) Then
            ' An existing note restores its three dates and its destination into the form.
            If m_rstStockTakingOrderHeader.EOF = False Then
                m_objHeaderRec.InitFromDatabase(m_rstStockTakingOrderHeader)
                txtOrderDate.DateTimeValue = m_objHeaderRec.m_dtOrderDate
                txtChargeDate.DateTimeValue = m_objHeaderRec.m_dtChargeDate
                txtExpectedDate.DateTimeValue = m_objHeaderRec.m_dtExpectedDate
                comToLocation.SelectedItemData = m_objHeaderRec.m_szToLocation
            Else
                ' A new note gets today's date with no time part, and the header record gets its
                ' key fields so a later Save can insert it. The first destination is preselected.
                txtOrderDate.DateTimeValue = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)

                m_objHeaderRec.m_szOrderNo = m_szNoteNumber
                m_objHeaderRec.m_szLocation = m_szLocation
                m_objHeaderRec.m_eOrderType = cStockTakingOrderHeader.eNumOrderType.eStockTransfer

                comToLocation.SelectFirstItem()
            End If
        End If
        ' Close is called whether or not Open succeeded.
        m_rstStockTakingOrderHeader.Close()
        ' Lists the note's stored detail lines in lstItems, passing an empty supplier. Each list
        ' item's ItemData is then read back as a cOrderDetRec by Save, the send path and the
        ' double-click handler.
        m_rstStockTakingOrderDetail.InitRoundedListView(cStockTakingOrderHeader.eNumOrderType.eStockTransfer, m_szLocation, String.Empty, m_szNoteNumber, lstItems)
    End Sub


    ''' <summary>
    ''' Entry point of the Load worker thread. Products are loaded off the UI thread first, then the
    ''' header and list are set up on the UI thread. Any exception from Invoke, including one raised
    ''' inside InitHeader, is discarded, so the form can stay without a header or lines.
    ''' </summary>
    Private Sub DoWork()
        InitArray()

        If Me.InvokeRequired Then
            Dim d As New DelegateInitHeader(AddressOf InitHeader)
            Try
                Me.Invoke(d)
            Catch ex As Exception

            End Try
        Else
            InitHeader()
        End If
    End Sub
    Private Delegate Sub DelegateInitHeader()


    ''' <summary>
    ''' Unless the key came from the on-screen keyboard, the key is marked handled and its data is
    ''' passed to the keyboard instance.
    ''' </summary>
    Private Sub frmEnterDelivery_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If m_bOSKPress = False Then
            e.Handled = True
            If m_objKeyboardInstance IsNot Nothing Then
                m_objKeyboardInstance.AddData(e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the keyboard instance before the base form closes. Every exit path (cancel, delete,
    ''' OK and a successful send) calls this before Me.Close.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        cKeyboardInput.CloseInstance(m_objKeyboardInstance)
        MyBase.CloseForm(objResult)
    End Sub

    ''' <summary>
    ''' Starts the loading thread and returns at once; the thread is not waited on.
    ''' </summary>
    Private Sub frmEnterStockCount_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Th As New Threading.Thread(AddressOf DoWork)
        Th.Start()
    End Sub

    ''' <summary>
    ''' The dialog gets the shared product list and runs modally inside the lock. Products it adds
    ''' arrive through OnProductAdd while it is still open, and each is appended straight to
    ''' lstItems.
    ''' </summary>
    Private Sub frmEnterDelivery_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnAddNewPressed
        SyncLock m_arrItems
        m_frmProductSelection = New frmAddProduct(m_arrItems)
        Dim sz As Size
        sz.Width = Me.ClientRectangle.Width - 10
        sz.Height = Me.ClientRectangle.Height - 10
        ' The requested size is the client area less 10 pixels in each direction, passed with the
        ' dialog's own size to cUtilities.ScaleDimensions.
        Dim szNew As Size = cUtilities.ScaleDimensions(m_frmProductSelection.Size, sz, 150)
        m_frmProductSelection.Size = szNew
        m_frmProductSelection.ShowDialog(Me)
        End SyncLock

        ' Disposing and clearing the field after the dialog ends its event hookup.
        m_frmProductSelection.Dispose()
        m_frmProductSelection = Nothing
    End Sub

    ''' <summary>
    ''' Closes without saving, so lines added or edited since the last Save are lost. Rows already
    ''' in the database stay.
    ''' </summary>
    Private Sub frmWebBrowse_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(DialogResult.Cancel)
        Me.Close()
    End Sub


    ''' <summary>
    ''' Removes the detail rows first and the header only if that succeeds. If the detail delete
    ''' fails, the header is kept along with the lines it still owns.
    ''' </summary>
    Private Sub DeleteOrder()
        If m_rstStockTakingOrderDetail.Execute("DELETE From StockTakingOrderDetail Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & CInt(cStockTakingOrderHeader.eNumOrderType.eStockTransfer) & " AND OrderNo='" & SqlText(m_szNoteNumber) & "'", True) Then
            m_rstStockTakingOrderHeader.Execute("DELETE From StockTakingOrderHeader Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & CInt(cStockTakingOrderHeader.eNumOrderType.eStockTransfer) & " AND OrderNo='" & SqlText(m_szNoteNumber) & "'", True)
        End If
    End Sub

    ''' <summary>
    ''' The form closes with OK whether or not the delete was confirmed.
    ''' </summary>
    Private Sub frmEnterStockCount_OnDeleteButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeleteButtonPressed
        Dim objMsgBox As frmMsgBox = New frmMsgBox("Delete", "Delete This Transfer ?")
        objMsgBox.initYesNo()
        objMsgBox.ShowDialog(Me)
        ' The Yes answer of the yes/no box comes back as DialogResult.OK.
        If objMsgBox.DialogResult = Windows.Forms.DialogResult.OK Then
            DeleteOrder()
        End If

        objMsgBox.Dispose()
        CloseForm(DialogResult.OK)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Upserts each listed line, keyed by note and LineNum, then upserts the header. Header totals
    ''' are rebuilt from the lines on every call, so saving twice does not double them; for example,
    ''' lines with Net 10 and 5 give a header Net of 15.
    ''' </summary>
    Private Sub Save()
        Dim objDetail As cOrderDetRec
        m_objHeaderRec.m_dNet = 0
        m_objHeaderRec.m_dVat = 0
        m_objHeaderRec.m_dDiscount = 0

        For Each Item As CustomControl.RoundedListview.RoundedListViewItem In lstItems.Items
            objDetail = DirectCast(Item.ItemData, cOrderDetRec)
            If m_rstStockTakingOrderDetail.Open("Select * From StockTakingOrderDetail Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & CInt(cStockTakingOrderHeader.eNumOrderType.eStockTransfer) & " AND OrderNo='" & SqlText(m_szNoteNumber) & "' And LineNum=" & objDetail.m_iLineNum, False) Then
                ' No row for this line number means a new line: the key fields are set once on
                ' insert. An existing row is edited in place.
                If m_rstStockTakingOrderDetail.EOF Then
                    m_rstStockTakingOrderDetail.AddNew()
                    m_rstStockTakingOrderDetail.SetFields("Location", m_szLocation)
                    m_rstStockTakingOrderDetail.SetFields("OrderType", cStockTakingOrderHeader.eNumOrderType.eStockTransfer)
                    m_rstStockTakingOrderDetail.SetFields("Supplier", String.Empty)
                    m_rstStockTakingOrderDetail.SetFields("OrderNo", m_szNoteNumber)
                    m_rstStockTakingOrderDetail.SetFields("LineNum", objDetail.m_iLineNum)
                Else
                    m_rstStockTakingOrderDetail.Edit()
                End If

                m_rstStockTakingOrderDetail.SetFields("ProdNum", objDetail.m_lProductNo)
                m_rstStockTakingOrderDetail.SetFields("Category", objDetail.m_iCategory)
                m_rstStockTakingOrderDetail.SetFields("Price", objDetail.m_dPrice)
                m_rstStockTakingOrderDetail.SetFields("Qty", objDetail.m_dQty)
                m_rstStockTakingOrderDetail.SetFields("DelUnit", objDetail.m_szDelUnit)
                m_rstStockTakingOrderDetail.SetFields("DelSize", objDetail.m_dDelSize)
                m_rstStockTakingOrderDetail.SetFields("Discount", objDetail.m_dDiscount)
                m_rstStockTakingOrderDetail.SetFields("VAT", objDetail.m_dVAT)
                m_rstStockTakingOrderDetail.SetFields("SupLineNum", objDetail.m_iSupLineNum)
                m_rstStockTakingOrderDetail.SetFields("TaxNo", objDetail.m_iTaxCode)
                m_rstStockTakingOrderDetail.SetFields("Temperature", objDetail.m_dTemperature)

                ' Totals only include lines whose recordset opened.
                m_objHeaderRec.m_dNet += objDetail.Net
                m_objHeaderRec.m_dVat += objDetail.m_dVAT
                m_objHeaderRec.m_dDiscount += objDetail.m_dDiscount
                ' An existing line whose values did not change is not written back.
                If m_rstStockTakingOrderDetail.DataHasChanged Then m_rstStockTakingOrderDetail.Update()
            End If
            m_rstStockTakingOrderDetail.Close()
        Next

        ' The form's dates and destination are copied into the header record so that both the
        ' database write and the send path see the values shown on screen.
        m_objHeaderRec.m_dtOrderDate = Me.txtOrderDate.DateTimeValue
        m_objHeaderRec.m_dtChargeDate = Me.txtChargeDate.DateTimeValue
        m_objHeaderRec.m_dtExpectedDate = Me.txtExpectedDate.DateTimeValue
        m_objHeaderRec.m_szToLocation = CStr(Me.comToLocation.SelectedItemData)
        If m_rstStockTakingOrderHeader.Open("Select * From StockTakingOrderHeader Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & CInt(cStockTakingOrderHeader.eNumOrderType.eStockTransfer) & " AND OrderNo='" & SqlText(m_szNoteNumber) & "'", False) Then
            If m_rstStockTakingOrderHeader.EOF Then
                m_rstStockTakingOrderHeader.AddNew()
                m_rstStockTakingOrderHeader.SetFields("Location", m_szLocation)
                m_rstStockTakingOrderHeader.SetFields("OrderType", cStockTakingOrderHeader.eNumOrderType.eStockTransfer)
                m_rstStockTakingOrderHeader.SetFields("Supplier", String.Empty)
                m_rstStockTakingOrderHeader.SetFields("OrderNo", m_szNoteNumber)
            Else
                m_rstStockTakingOrderHeader.Edit()
            End If
            m_rstStockTakingOrderHeader.SetFields("LocationTo", m_objHeaderRec.m_szToLocation)
            m_rstStockTakingOrderHeader.SetFields("OrderDate", m_objHeaderRec.m_dtOrderDate)
            m_rstStockTakingOrderHeader.SetFields("Net", m_objHeaderRec.m_dNet)
            m_rstStockTakingOrderHeader.SetFields("Vat", m_objHeaderRec.m_dVat)
            m_rstStockTakingOrderHeader.SetFields("Comments", m_objHeaderRec.m_szComments)
            m_rstStockTakingOrderHeader.SetFields("ChargeDate", m_objHeaderRec.m_dtChargeDate)
            m_rstStockTakingOrderHeader.SetFields("ExpectedDate", m_objHeaderRec.m_dtExpectedDate)
            m_rstStockTakingOrderHeader.SetFields("PurNo", m_objHeaderRec.m_szPurNo)
            m_rstStockTakingOrderHeader.SetFields("Discount", m_objHeaderRec.m_dDiscount)
            m_rstStockTakingOrderHeader.SetFields("DeliveryNum", m_objHeaderRec.m_lDeliveryNum)
            m_rstStockTakingOrderHeader.SetFields("Posted", m_objHeaderRec.m_bPosted)
            m_rstStockTakingOrderHeader.SetFields("Locked", m_objHeaderRec.m_bLocked)
            m_rstStockTakingOrderHeader.SetFields("AutoDelivery", m_objHeaderRec.m_bAutoDelivery)
            ' The header is always written, even when nothing changed.
            m_rstStockTakingOrderHeader.Update()
        End If
        m_rstStockTakingOrderHeader.Close()

    End Sub
    ''' <summary>
    ''' Saves, then closes; nothing is sent.
    ''' </summary>
    Private Sub frmEnterStockCount_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        Save()
        CloseForm(DialogResult.OK)
        Me.Close()
    End Sub

    Private Sub lstItems_OnItemDoubleClicked(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs)
        If e.Item IsNot Nothing Then
            Dim objDetail As cOrderDetRec
            objDetail = DirectCast(e.Item.ItemData, cOrderDetRec)
            If objDetail IsNot Nothing Then
                Dim objProductRec As cStockTakingProducts.cProductRec
                ' The product is looked up by location, category, product number and supplier
                ' line. The edit dialog gets the very object held in the item's ItemData, and the
                ' row is redrawn from it afterwards whatever the dialog result.
                objProductRec = Me.m_rstStockTakingProducts.FindCache(objDetail.m_szLocation, objDetail.m_iCategory, objDetail.m_lProductNo, objDetail.m_iSupLineNum)

                Dim frmEnter As New frmEditOrderValue(objDetail, objProductRec)
                frmEnter.ShowDialog(Me)

                frmEnter.Dispose()

                UpdateItem(e.Item, objDetail)
                lstItems.SafeInvalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes VAT from the line's SubTotal and tax code, keeping the previous VAT if the tax
    ''' lookup reports an error, then writes every display column from the record. SubTotal, Net and
    ''' Gross come from the record's own properties.
    ''' </summary>
    Private Sub UpdateItem(ByRef exItem As CustomControl.RoundedListview.RoundedListViewItem, ByVal objDetRec As cOrderDetRec)
        Dim objResult As cStockTakingTaxRates.cTaxResult = m_rstStockTakingTaxRates.CalcTaxFromNet(objDetRec.SubTotal, objDetRec.m_iTaxCode)
        If objResult.m_bError = False Then
            objDetRec.m_dVAT = objResult.m_dTax
        End If
        exItem.SetItem(eColumnID.eProduct, 1, objDetRec.m_lProductNo)
        exItem.SetItem(eColumnID.eDesc, 1, objDetRec.m_szDescription)
        exItem.SetItem(eColumnID.eUnit, 1, objDetRec.FormattedUnit)
        exItem.SetItem(eColumnID.eUnitPrice, 1, objDetRec.m_dPrice)
        exItem.SetItem(eColumnID.eQty, 1, objDetRec.m_dQty)
        exItem.SetItem(eColumnID.eSubTotal, 1, objDetRec.SubTotal)
        exItem.SetItem(eColumnID.eNet, 1, objDetRec.Net)
        exItem.SetItem(eColumnID.eVat, 1, objDetRec.m_dVAT)
        exItem.SetItem(eColumnID.eTotal, 1, objDetRec.Gross)
        exItem.SetItem(eColumnID.eTemperature, 1, objDetRec.m_dTemperature)
    End Sub

    ''' <summary>
    ''' A new line's number is one more than the highest number already listed, not the count of
    ''' lines: numbers 1, 2 and 5 give 6, and an empty list gives 1. Save uses this number as the
    ''' row key.
    ''' </summary>
    Private Sub AddProduct(ByVal objItem As cStockTakingOrderDetail.cOrderDetRec, ByVal objProd As cStockTakingProducts.cProductRec)
        Dim exItem As New CustomControl.RoundedListview.RoundedListViewItem

        UpdateItem(exItem, objItem)

        'Work out our index and insert
        Dim lIndex As Long = 0
        Dim objOrderDetail As cStockTakingOrderDetail.cOrderDetRec
        For Each objExItem As CustomControl.RoundedListview.RoundedListViewItem In lstItems.Items
            objOrderDetail = objExItem.ItemData
            If objOrderDetail.m_iLineNum > lIndex Then
                lIndex = objOrderDetail.m_iLineNum
            End If
        Next

        objItem.m_iLineNum = lIndex + 1
        exItem.ItemData = objItem
        lstItems.AddItem(exItem)
        lstItems.SafeInvalidate()
    End Sub

    ''' <summary>
    ''' Collects each product marked changed into an update array, writes its barcode to the
    ''' matching local product row, and sends all updates in one call. If no product changed,
    ''' nothing is sent.
    ''' </summary>
    Private Sub SaveProducts()
        Dim arrItems() As SoapApis.EposDataImport.cProductUpdateRec = Nothing
        Dim iLen As Integer
        For Each objProduct As cStockTakingProducts.cProductRec In m_arrItems
            If objProduct.ProductChanged = True Then
                If arrItems Is Nothing Then
                    iLen = 0
                Else
                    iLen = arrItems.Length
                End If
                ' The array grows by one for each changed product: an upper bound of iLen gives a
                ' length of iLen+1, and Preserve keeps the entries already filled.
                ReDim Preserve arrItems(iLen)
                arrItems(iLen) = New SoapApis.EposDataImport.cProductUpdateRec
                arrItems(iLen).m_szLocation = objProduct.m_szLocation
                arrItems(iLen).m_iProdCat = objProduct.m_lCategory
                arrItems(iLen).m_lProdNo = objProduct.m_lProductNo
                arrItems(iLen).m_iLineNo = objProduct.m_lSuppProdLineNo
                arrItems(iLen).m_szBarCode = objProduct.Barcode
                arrItems(iLen).m_eItemType = SoapApis.EposDataImport.eStockLineType.eBarCode

                If m_rstStockTakingProducts.Open("Select * From StockTakingProducts Where Location='" & SqlText(objProduct.m_szLocation) & "' AND Category=" & objProduct.m_lCategory & " AND ProductNo=" & objProduct.m_lProductNo & " AND LineNum=" & objProduct.m_lSuppProdLineNo, False) Then
                    ' Only an existing local row is edited. A product with no matching row is
                    ' still included in the updates sent.
                    If m_rstStockTakingProducts.EOF = False Then
                        m_rstStockTakingProducts.Edit()
                        m_rstStockTakingProducts.SetFields("BarCode", objProduct.Barcode)
                        m_rstStockTakingProducts.Update()
                    End If
                End If
                m_rstStockTakingProducts.Close()
            End If
        Next
        If arrItems IsNot Nothing Then
            Dim frm As New frmSendStockTakingUpdates(m_szLocation)
            frm.AutoCloseTimeOut = 0
            frm.SendProductUpdates(arrItems)
            frm.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Needs at least one line. Save runs first so the header record's totals and dates match the
    ''' screen. The header and lines are then copied into the send records, and on a clean send the
    ''' local note is deleted. On error the form stays open with the saved note intact.
    ''' </summary>
    Private Sub btnSendCount_Click_1(sender As System.Object, e As System.EventArgs) Handles btnSendCount.Click
        If lstItems.Items.Count > 0 Then
            Save()
            Dim objHeader As New SoapApis.EposDataImport.cOrderHeaderRec
            objHeader.m_szLocation = m_szLocation
            objHeader.m_szToLocation = m_objHeaderRec.m_szToLocation
            objHeader.m_szOrderNo = m_szNoteNumber
            ' The order type is sent as the literal code "T" rather than as the numeric enum used
            ' in the database.
            objHeader.m_szOrderType = "T"
            objHeader.m_szSupplier = m_objHeaderRec.m_szSupplier
            objHeader.m_bAutoDelivery = m_objHeaderRec.m_bAutoDelivery
            objHeader.m_bDontSendEDI = False
            objHeader.m_bLocked = m_objHeaderRec.m_bLocked
            objHeader.m_bPosted = m_objHeaderRec.m_bPosted
            objHeader.m_dDiscount = m_objHeaderRec.m_dDiscount
            objHeader.m_dNett = m_objHeaderRec.m_dNet
            objHeader.m_dVat = m_objHeaderRec.m_dVat
            ' Each date is sent as separate day, month and year integers.
            objHeader.m_iChargeDateDay = m_objHeaderRec.m_dtChargeDate.Day
            objHeader.m_iChargeDateMonth = m_objHeaderRec.m_dtChargeDate.Month
            objHeader.m_iChargeDateYear = m_objHeaderRec.m_dtChargeDate.Year
            objHeader.m_iExpectedDateDay = m_objHeaderRec.m_dtExpectedDate.Day
            objHeader.m_iExpectedDateMonth = m_objHeaderRec.m_dtExpectedDate.Month
            objHeader.m_iExpectedDateYear = m_objHeaderRec.m_dtExpectedDate.Year
            objHeader.m_iHttpStatusCode = 0
            objHeader.m_iOrderDateDay = m_objHeaderRec.m_dtOrderDate.Day
            objHeader.m_iOrderDateMonth = m_objHeaderRec.m_dtOrderDate.Month
            objHeader.m_iOrderDateYear = m_objHeaderRec.m_dtOrderDate.Year
            ' Delivery number and EDI confirm code are sent as zero, not taken from the header
            ' record.
            objHeader.m_lDeliveryNum = 0
            objHeader.m_lEDIConfirmCode = 0
            objHeader.m_szComments = m_objHeaderRec.m_szComments
            objHeader.m_szEDIComment = String.Empty
            objHeader.m_szField1 = String.Empty
            objHeader.m_szField2 = String.Empty
            objHeader.m_szField3 = String.Empty
            objHeader.m_szField4 = String.Empty
            objHeader.m_szPurNo = m_objHeaderRec.m_szPurNo
            ' The auto-complete choice passed to the constructor travels with the order.
            objHeader.m_bAutoComplete = m_bAutoCompleteTransfers

            If m_objCuurentClerk IsNot Nothing Then
                objHeader.m_szClerkName = m_objCuurentClerk.Description
            Else
                objHeader.m_szClerkName = String.Empty
            End If

            Dim iLen As Integer
            Dim arrDetail() As SoapApis.EposDataImport.cOrderDetRec = Nothing
            For Each Item As CustomControl.RoundedListview.RoundedListViewItem In lstItems.Items
                Dim objDetail As cOrderDetRec = DirectCast(Item.ItemData, cOrderDetRec)

                If arrDetail Is Nothing Then
                    iLen = 0
                Else
                    iLen = arrDetail.Length
                End If
                ' Grows the detail array by one per listed line. At least one line exists here, so
                ' the array is never Nothing when sent.
                ReDim Preserve arrDetail(iLen)
                arrDetail(iLen) = New SoapApis.EposDataImport.cOrderDetRec
                arrDetail(iLen).m_bDayFlag = False
                arrDetail(iLen).m_bDiscountable = objDetail.m_bDiscountable
                arrDetail(iLen).m_dDelSize = objDetail.m_dDelSize
                arrDetail(iLen).m_dDiscount = objDetail.m_dDiscount
                arrDetail(iLen).m_dDiscountPercent = objDetail.m_dDiscountPercent
                arrDetail(iLen).m_dPrice = objDetail.m_dPrice
                arrDetail(iLen).m_dQty = objDetail.m_dQty
                arrDetail(iLen).m_dQtyConfirmed = objDetail.m_dQtyConfirmed
                arrDetail(iLen).m_dQtyOS = objDetail.m_dQtyOS
                arrDetail(iLen).m_dQtyRec = objDetail.m_dQtyRec
                arrDetail(iLen).m_dTemperature = objDetail.m_dTemperature
                arrDetail(iLen).m_dVat = objDetail.m_dVAT
                arrDetail(iLen).m_iExportDay = objDetail.m_dtExportDate.Day
                arrDetail(iLen).m_iExportMonth = objDetail.m_dtExportDate.Month
                arrDetail(iLen).m_iExportYear = objDetail.m_dtExportDate.Year
                arrDetail(iLen).m_iReasonCode = objDetail.m_iReasonCode
                arrDetail(iLen).m_iSellByDate_Day = objDetail.m_dtSellByDate.Day
                arrDetail(iLen).m_iSellByDate_Month = objDetail.m_dtSellByDate.Month
                arrDetail(iLen).m_iSellByDate_Year = objDetail.m_dtSellByDate.Year
                arrDetail(iLen).m_iSupLineNum = objDetail.m_iSupLineNum
                arrDetail(iLen).m_iTaxNo = objDetail.m_iTaxCode
                arrDetail(iLen).m_lAllocat = objDetail.m_lAllocat
                arrDetail(iLen).m_lCategory = objDetail.m_iCategory
                arrDetail(iLen).m_lLineNum = objDetail.m_iLineNum
                arrDetail(iLen).m_lProdNum = objDetail.m_lProductNo
                arrDetail(iLen).m_szComments = objDetail.m_szComments
                arrDetail(iLen).m_szDelUnit = objDetail.m_szDelUnit
                arrDetail(iLen).m_szEDIComment = objDetail.m_szEDIComment
                arrDetail(iLen).m_szManager = objDetail.m_szManager
            Next
            Dim frm As frmSendStockTakingUpdates
            Dim bError As Boolean
            frm = New frmSendStockTakingUpdates(m_szLocation)
            frm.AutoCloseTimeOut = 0
            frm.SendOrder(objHeader, arrDetail, frmSendStockTakingUpdates.enumSendMode.eOrder)
            ' The error flag is read before the send form is disposed.
            bError = frm.HasError
            frm.Dispose()
            ' Only a clean send removes the local note and closes the form.
            If bError = False Then
                DeleteOrder()
                CloseForm(DialogResult.OK)
                Me.Close()
            End If
        Else
            ShowError("Error", "No Items To Send")
        End If

    End Sub

    ''' <summary>
    ''' Treats track 1 of the packet as a barcode. It is compared case-insensitively by upper-casing
    ''' both sides. The first matching product opens an edit dialog on a new line built from that
    ''' product, and the line is added only if that dialog returns OK. Holding the lock makes a scan
    ''' during loading wait for InitArray to finish.
    ''' </summary>
    Private Sub m_objKeyboardInstance_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        Dim szBarcode As String = e.TrackData(1)
        Dim bFound As Boolean = False
        If szBarcode IsNot Nothing AndAlso szBarcode.Length > 0 Then
            szBarcode = szBarcode.ToUpper

            'First of all... Lookup something !
            SyncLock m_arrItems
            For Each objItem As cStockTakingProducts.cProductRec In m_arrItems
                If objItem.Barcode.ToUpper = szBarcode Then
                    bFound = True

                    Dim objOrderDetRec As cStockTakingOrderDetail.cOrderDetRec = New cStockTakingOrderDetail.cOrderDetRec
                    objOrderDetRec.InitFromProduct(objItem)
                    Dim frmEdit As frmEditOrderValue = New frmEditOrderValue(objOrderDetRec, objItem)
                    frmEdit.ShowDialog(Me)
                    If frmEdit.DialogResult = Windows.Forms.DialogResult.OK Then
                        AddProduct(objOrderDetRec, objItem)
                    End If
                    frmEdit.Dispose()
                    ' Only the first matching product is used, even if later ones share the
                    ' barcode.
                    Exit For
                End If
            Next
            End SyncLock
            If bFound = False Then
                ' The scanned barcode is passed as the argument of the translated not-found
                ' message.
                ShowError(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Barcode #1 Not Found", New String() {szBarcode}))
            End If
        End If
    End Sub



    ''' <summary>
    ''' Raised by the selection dialog while it is still open; each product it reports becomes a new
    ''' line with the next line number.
    ''' </summary>
    Private Sub m_frmProductSelection_OnProductAdd(ByVal sender As Object, ByVal e As frmAddProduct.AddProductEventArgs) Handles m_frmProductSelection.OnProductAdd
        AddProduct(e.Item, e.Product)
    End Sub


    Private Sub InputKeyboard1_AfterOnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs)
        m_bOSKPress = False
    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs)
        m_bOSKPress = True
    End Sub

    ''' <summary>
    ''' The product-cache lookup is done under the shared lock. The edit dialog then changes the
    ''' detail object in place, and the row's columns and VAT are refreshed from it whatever the
    ''' dialog result.
    ''' </summary>
    Private Sub lstItems_OnItemDoubleClicked1(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstItems.OnItemDoubleClicked
        If e.Item IsNot Nothing Then
            Dim objDetail As cOrderDetRec
            objDetail = DirectCast(e.Item.ItemData, cOrderDetRec)
            If objDetail IsNot Nothing Then
                Dim objProductRec As cStockTakingProducts.cProductRec
                SyncLock m_arrItems
                    objProductRec = Me.m_rstStockTakingProducts.FindCache(objDetail.m_szLocation, objDetail.m_iCategory, objDetail.m_lProductNo, objDetail.m_iSupLineNum)
                End SyncLock

                Dim frmEnter As New frmEditOrderValue(objDetail, objProductRec)
                frmEnter.ShowDialog(Me)

                frmEnter.Dispose()

                UpdateItem(e.Item, objDetail)
                lstItems.SafeInvalidate()
            End If
        End If
    End Sub
End Class
