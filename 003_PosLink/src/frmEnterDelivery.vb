' A modal pop-up for entering one supplier delivery note at one location. On load, a worker thread
' reads that supplier's products into memory, and the form thread then loads any saved header and
' lines for the note. Lines can be added from a product picker or by scanning a barcode, and a
' line is edited by double-clicking it. OK writes the header and lines back to the stock-taking
' tables. Send saves first, uploads the order, and deletes the local copy once the upload reports
' no error.
Imports EposDatabase
Imports SoapApis.EposDataImport

Public Class frmEnterDelivery
    Inherits frmPopupBase

    ''' <summary>
    ''' The location, supplier and note number are fixed at construction and together with the
    ''' delivery order type form the key of every header and detail query below.
    ''' </summary>
    Private m_szLocation As String
    Private m_eEntryMode As FunctionFlags.cStockTaking.eEntryMethod
    Private m_szSupplier As String
    Private m_szNoteNumber As String
    Private m_lSubCatFilter As Long
    ''' <summary>
    ''' Product records for this location and supplier, loaded by InitArray in SubCat then ProductNo
    ''' order; barcode scans search this list and it is handed to the product picker.
    ''' </summary>
    Private m_arrItems As New ArrayList
    Private m_arrKeys As New Hashtable
    Private m_rstStockTakingProducts As New cStockTakingProducts
    Private m_rstStockTakingOrderDetail As New cStockTakingOrderDetail
    Private m_rstStockTakingOrderHeader As New cStockTakingOrderHeader
    Private m_rstStockTakingTaxRates As New cStockTakingTaxRates
    Private Delegate Sub DelegateInitHeader()
    ''' <summary>
    ''' When True, KeyPress events are not swallowed and fed to the keyboard instance; the on-screen
    ''' keyboard button handlers set it for the length of one button press.
    ''' </summary>
    Private m_bOSKPress As Boolean = False
    ''' <summary>
    ''' The header being edited: loaded or keyed in InitHeader, its totals and dates rewritten by
    ''' Save, and read by the send button to build the upload header, so Save must run before that
    ''' read.
    ''' </summary>
    Private m_objHeaderRec As New cStockTakingOrderHeader.cOrderHeaderRec

    ''' <summary>
    ''' Stores the note's key values and clears the list; the hardware keyboard instance is opened
    ''' only when some device comms exist, and CloseForm closes it again.
    ''' </summary>
    Public Sub New(ByVal szLocation As String, ByVal szSupplier As String, ByVal szNoteNumber As String, ByVal eEntryMode As FunctionFlags.cStockTaking.eEntryMethod)
        Me.InitializeComponent()

        Me.AllowMoveDialog = False

        m_eEntryMode = eEntryMode
        m_szLocation = szLocation
        m_szSupplier = szSupplier
        m_szNoteNumber = szNoteNumber
        Me.lstItems.ClearItems()
        Me.lstItems.ItemPadding = 12

        If cKeyboardInput.HasAnyDeviceComms() Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, Me.m_objKeyboardInstance, False)
        End If
    End Sub

    ''' <summary>
    ''' The keyboard instance gets each window message first; the base form only processes a message
    ''' the instance did not report as handled, and any exception from the base processing is caught
    ''' and dropped.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim bHandledKeyboard As Boolean = False

        If Me.m_objKeyboardInstance IsNot Nothing AndAlso Me.m_objKeyboardInstance.InstanceOpened Then
            bHandledKeyboard = Me.m_objKeyboardInstance.WndProc(m)
        End If

        If bHandledKeyboard = False Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Doubles every single quote so a value such as O'Brien stays inside its quoted SQL literal;
    ''' every string key in this form's queries passes through it.
    ''' </summary>
    Private Shared Function SqlText(ByVal szValue As String) As String
        Return Replace(szValue, "'", "''")
    End Function

    ''' <summary>
    ''' Runs on the worker thread started at load; products with an empty description are skipped,
    ''' and each loaded record starts with ProductChanged False so only later edits count in
    ''' SaveProducts.
    ''' </summary>
    Private Sub InitArray()
        m_arrItems.Clear()
        m_arrKeys.Clear()

        Dim Sql As String = ""

        Sql = "SELECT * FROM " & m_rstStockTakingProducts.TableName & " " & _
              "Where Location = '" & SqlText(m_szLocation) & "' AND Supplier = '" & SqlText(m_szSupplier) & "' " & _
              "ORDER BY SubCat,ProductNo"

        If m_rstStockTakingProducts.Open(Sql, True) = True Then
            Do While m_rstStockTakingProducts.EOF = False
                If m_rstStockTakingProducts.StringValue("Description").Length > 0 Then
                    Dim item As New cStockTakingProducts.cProductRec()

                    item.InitFromDatabase(m_rstStockTakingProducts)
                    item.ProductChanged = False

                    m_arrItems.Add(item)
                End If

                m_rstStockTakingProducts.MoveNext()
            Loop

            m_rstStockTakingProducts.Close()
        End If
    End Sub

    ''' <summary>
    ''' Touches form controls, so DoWork runs it on the form's thread; it must come after InitArray
    ''' only in the sense that DoWork orders them that way.
    ''' </summary>
    Private Sub InitHeader()
        If m_rstStockTakingOrderHeader.Open("Select * From StockTakingOrderHeader Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & cStockTakingOrderHeader.eNumOrderType.eDelivery & " And Supplier='" & SqlText(m_szSupplier) & "' AND OrderNo='" & SqlText(m_szNoteNumber) & "'", False) = True Then
            ' A matching header fills the three date pickers from the saved record.
            If m_rstStockTakingOrderHeader.EOF = False Then
                m_objHeaderRec.InitFromDatabase(m_rstStockTakingOrderHeader)
                Me.txtOrderDate.DateTimeValue = m_objHeaderRec.m_dtOrderDate
                Me.txtChargeDate.DateTimeValue = m_objHeaderRec.m_dtChargeDate
                Me.txtExpectedDate.DateTimeValue = m_objHeaderRec.m_dtExpectedDate
            Else
                ' No saved header: the order date defaults to today at midnight and the key fields
                ' are set on the record, so a later Save inserts a header carrying this key.
                Me.txtOrderDate.DateTimeValue = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
                m_objHeaderRec.m_szOrderNo = m_szNoteNumber
                m_objHeaderRec.m_szLocation = m_szLocation
                m_objHeaderRec.m_eOrderType = cStockTakingOrderHeader.eNumOrderType.eDelivery
                m_objHeaderRec.m_szSupplier = m_szSupplier
            End If
        End If

        ' The header table is closed whether or not Open succeeded, and the detail lines are then
        ' loaded into the list for the same key.
        m_rstStockTakingOrderHeader.Close()

        m_rstStockTakingOrderDetail.InitRoundedListView(cStockTakingOrderHeader.eNumOrderType.eDelivery, m_szLocation, m_szSupplier, m_szNoteNumber, Me.lstItems)
    End Sub


    ''' <summary>
    ''' Product loading stays on the worker thread; the header and list load is marshalled to the
    ''' form thread with Invoke when needed, and an exception from that call is caught and dropped.
    ''' </summary>
    Private Sub DoWork()
        InitArray()

        If Me.InvokeRequired Then
            Dim osd As New DelegateInitHeader(AddressOf InitHeader)

            Try
                Me.Invoke(osd)
            Catch ex As Exception
            End Try
        Else
            Me.InitHeader()
        End If
    End Sub

    ''' <summary>
    ''' Unless an on-screen keyboard button is in progress, every typed character is marked handled
    ''' and passed to the keyboard instance instead of the focused control.
    ''' </summary>
    Private Sub frmEnterDelivery_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If m_bOSKPress = False Then
            e.Handled = True

            If Me.m_objKeyboardInstance IsNot Nothing Then
                Me.m_objKeyboardInstance.AddData(e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the hardware keyboard instance before the base form closes, pairing with the
    ''' OpenInstance call in the constructor.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        cKeyboardInput.CloseInstance(Me.m_objKeyboardInstance)
        MyBase.CloseForm(objResult)
    End Sub


    ''' <summary>
    ''' Loading runs on a new thread so the form can show before the product query finishes.
    ''' </summary>
    Private Sub frmEnterStockCount_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim t As New System.Threading.Thread(AddressOf Me.DoWork)

        t.Start()
    End Sub


    ''' <summary>
    ''' The picker receives the in-memory product list; while it is open, each product it raises
    ''' through OnProductAdd is added as a line by the handler further down.
    ''' </summary>
    Private Sub frmEnterDelivery_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        Dim szNewSize As Size
        Dim szSize As Size

        m_frmProductSelection = New frmAddProduct(Me.m_arrItems)

        ' The target size is the client area less 10 pixels in each dimension, and ScaleDimensions
        ' fits the picker's design size to it.
        szNewSize.Width = Me.ClientRectangle.Width - 10
        szNewSize.Height = Me.ClientRectangle.Height - 10

        szSize = cUtilities.ScaleDimensions(m_frmProductSelection.Size, szNewSize, 150)

        m_frmProductSelection.Size = szSize

        ' After the modal picker closes it is disposed and the field is cleared, which also drops
        ' its event hookup until the next press.
        m_frmProductSelection.ShowDialog(Me)
        m_frmProductSelection.Dispose()
        m_frmProductSelection = Nothing
    End Sub

    Private Sub frmWebBrowse_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The header delete runs only when the detail delete's Execute returns True, so a failed line
    ''' delete leaves the header in place.
    ''' </summary>
    Private Sub DeleteOrder()
        If m_rstStockTakingOrderDetail.Execute("DELETE From StockTakingOrderDetail Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & cStockTakingOrderHeader.eNumOrderType.eDelivery & " And Supplier='" & SqlText(m_szSupplier) & "' AND OrderNo='" & SqlText(m_szNoteNumber) & "'", True) = True Then
            m_rstStockTakingOrderHeader.Execute("DELETE From StockTakingOrderHeader Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & cStockTakingOrderHeader.eNumOrderType.eDelivery & " And Supplier='" & SqlText(m_szSupplier) & "' AND OrderNo='" & SqlText(m_szNoteNumber) & "'", True)
        End If
    End Sub

    ''' <summary>
    ''' Lines and header are deleted only when the user confirms; the form then closes with OK
    ''' whichever answer was given.
    ''' </summary>
    Private Sub frmEnterStockCount_OnDeleteButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeleteButtonPressed
        Dim frmMsg As New frmMsgBox("Delete", "Delete This Delivery ?")

        frmMsg.initYesNo()
        frmMsg.ShowDialog(Me)
        If frmMsg.DialogResult = Windows.Forms.DialogResult.OK Then
            Me.DeleteOrder()
        End If
        frmMsg.Dispose()

        Me.CloseForm(Windows.Forms.DialogResult.OK)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Upserts every list line by its key plus LineNum, then upserts the header with totals rebuilt
    ''' from those lines, so header totals always match the lines just written.
    ''' </summary>
    Private Sub Save()
        Dim objDetRec As cStockTakingOrderDetail.cOrderDetRec

        ' Totals are reset before summing so repeated saves do not double them.
        m_objHeaderRec.m_dNet = 0.0#
        m_objHeaderRec.m_dVat = 0.0#
        m_objHeaderRec.m_dDiscount = 0.0#

        For Each item As CustomControl.RoundedListview.RoundedListViewItem In Me.lstItems.Items
            ' ItemData holds the detail record attached by AddProduct or by the initial list load.
            objDetRec = item.ItemData

            If m_rstStockTakingOrderDetail.Open("Select * From StockTakingOrderDetail Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & cStockTakingOrderHeader.eNumOrderType.eDelivery & " And Supplier='" & SqlText(m_szSupplier) & "' AND OrderNo='" & SqlText(m_szNoteNumber) & "' And LineNum=" & objDetRec.m_iLineNum, False) = True Then
                ' No row for this line number yet: a new row is added with its full key; an
                ' existing row is edited in place.
                If m_rstStockTakingOrderDetail.EOF = True Then
                    m_rstStockTakingOrderDetail.AddNew()
                    m_rstStockTakingOrderDetail.SetFields("Location", m_szLocation)
                    m_rstStockTakingOrderDetail.SetFields("OrderType", cStockTakingOrderHeader.eNumOrderType.eDelivery)
                    m_rstStockTakingOrderDetail.SetFields("Supplier", m_szSupplier)
                    m_rstStockTakingOrderDetail.SetFields("OrderNo", m_szNoteNumber)
                    m_rstStockTakingOrderDetail.SetFields("LineNum", objDetRec.m_iLineNum)
                Else
                    m_rstStockTakingOrderDetail.Edit()
                End If

                m_rstStockTakingOrderDetail.SetFields("ProdNum", objDetRec.m_lProductNo)
                m_rstStockTakingOrderDetail.SetFields("Category", objDetRec.m_iCategory)
                m_rstStockTakingOrderDetail.SetFields("Price", objDetRec.m_dPrice)
                m_rstStockTakingOrderDetail.SetFields("Qty", objDetRec.m_dQty)
                m_rstStockTakingOrderDetail.SetFields("DelUnit", objDetRec.m_szDelUnit)
                m_rstStockTakingOrderDetail.SetFields("DelSize", objDetRec.m_dDelSize)
                m_rstStockTakingOrderDetail.SetFields("Discount", objDetRec.m_dDiscount)
                m_rstStockTakingOrderDetail.SetFields("VAT", objDetRec.m_dVAT)
                m_rstStockTakingOrderDetail.SetFields("SupLineNum", objDetRec.m_iSupLineNum)
                m_rstStockTakingOrderDetail.SetFields("TaxNo", objDetRec.m_iTaxCode)
                m_rstStockTakingOrderDetail.SetFields("Temperature", objDetRec.m_dTemperature)

                ' Totals add up over all lines, whether or not the row changed; for example, lines
                ' with Net 10.00 and 5.50 give a header Net of 15.50.
                m_objHeaderRec.m_dNet += objDetRec.Net
                m_objHeaderRec.m_dVat += objDetRec.m_dVAT
                m_objHeaderRec.m_dDiscount += objDetRec.m_dDiscount

                ' The row is written only when a field value differs from what was read, which
                ' skips a database write for untouched lines.
                If m_rstStockTakingOrderDetail.DataHasChanged = True Then
                    m_rstStockTakingOrderDetail.Update()
                End If
            End If

            m_rstStockTakingOrderDetail.Close()
        Next


        ' Dates are taken from the pickers at save time, so edits to them are kept even if no line
        ' changed.
        m_objHeaderRec.m_dtOrderDate = Me.txtOrderDate.DateTimeValue
        m_objHeaderRec.m_dtChargeDate = Me.txtChargeDate.DateTimeValue
        m_objHeaderRec.m_dtExpectedDate = Me.txtExpectedDate.DateTimeValue

        If m_rstStockTakingOrderHeader.Open("Select * From StockTakingOrderHeader Where Location='" & SqlText(m_szLocation) & "' And OrderType=" & cStockTakingOrderHeader.eNumOrderType.eDelivery & " And Supplier='" & SqlText(m_szSupplier) & "' AND OrderNo='" & SqlText(m_szNoteNumber) & "'", False) = True Then
            ' As for the lines, a missing header is inserted with its key and an existing one is
            ' edited; the comments, purchase number, delivery number and flags come from the
            ' record loaded or keyed in InitHeader.
            If m_rstStockTakingOrderHeader.EOF = True Then
                m_rstStockTakingOrderHeader.AddNew()
                m_rstStockTakingOrderHeader.SetFields("Location", m_szLocation)
                m_rstStockTakingOrderHeader.SetFields("OrderType", cStockTakingOrderHeader.eNumOrderType.eDelivery)
                m_rstStockTakingOrderHeader.SetFields("Supplier", m_szSupplier)
                m_rstStockTakingOrderHeader.SetFields("OrderNo", m_szNoteNumber)
            Else
                m_rstStockTakingOrderHeader.Edit()
            End If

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
            m_rstStockTakingOrderHeader.Update()
        End If

        m_rstStockTakingOrderHeader.Close()
    End Sub

    ''' <summary>
    ''' OK always saves before closing with an OK result.
    ''' </summary>
    Private Sub frmEnterStockCount_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Me.Save()

        Me.CloseForm(Windows.Forms.DialogResult.OK)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the line editor on the line's own detail record plus the matching cached product, then
    ''' refreshes the row from that record whatever the editor returned.
    ''' </summary>
    Private Sub lstItems_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstItems.OnItemDoubleClicked
        If e.Item Is Nothing = False Then
            Dim objDetRec As cStockTakingOrderDetail.cOrderDetRec

            objDetRec = e.Item.ItemData

            If objDetRec Is Nothing = False Then
                Dim rec As cStockTakingProducts.cProductRec = m_rstStockTakingProducts.FindCache(objDetRec.m_szLocation, objDetRec.m_iCategory, objDetRec.m_lProductNo, objDetRec.m_iSupLineNum)
                Dim frmSel As New frmEditOrderValue(objDetRec, rec)

                frmSel.ShowDialog(Me)
                frmSel.Dispose()

                UpdateItem(e.Item, objDetRec)

                Me.lstItems.SafeInvalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recalculates VAT from the line subtotal and its tax code; when CalcTax reports an error the
    ''' previous VAT is kept. It then writes the displayed columns in the order given by the
    ''' trailing notes.
    ''' </summary>
    Private Sub UpdateItem(ByRef exItem As CustomControl.RoundedListview.RoundedListViewItem, ByVal objDetRec As cStockTakingOrderDetail.cOrderDetRec)
        Dim objResult As cStockTakingTaxRates.cTaxResult = m_rstStockTakingTaxRates.CalcTax(objDetRec.SubTotal, objDetRec.m_iTaxCode)

        If objResult.m_bError = False Then
            objDetRec.m_dVAT = objResult.m_dTax
        End If

        exItem.SetItem(1, 1, objDetRec.m_lProductNo)      ' Prod No
        exItem.SetItem(2, 1, objDetRec.m_szDescription)     ' Description
        exItem.SetItem(3, 1, objDetRec.FormattedUnit)   ' Unit
        exItem.SetItem(4, 1, objDetRec.m_dPrice)        ' Price
        exItem.SetItem(5, 1, objDetRec.m_dQty)          ' Qty
        exItem.SetItem(6, 1, objDetRec.SubTotal)        ' SubTotal
        exItem.SetItem(7, 1, objDetRec.Net)             ' Net
        exItem.SetItem(8, 1, objDetRec.m_dVAT)          ' Vat
        exItem.SetItem(9, 1, objDetRec.Gross)           ' Gross
        exItem.SetItem(10, 1, objDetRec.m_dTemperature) ' Temperature

    End Sub

    Private Sub AddProduct(ByVal objItem As cStockTakingOrderDetail.cOrderDetRec, ByVal objProd As cStockTakingProducts.cProductRec)
        Dim exLstItem As New CustomControl.RoundedListview.RoundedListViewItem
        Dim lHighLineNum As Long = 0

        ' The row cells are filled before the line number is assigned, since none of the displayed
        ' columns shows it.
        Me.UpdateItem(exLstItem, objItem)

        For Each item As CustomControl.RoundedListview.RoundedListViewItem In Me.lstItems.Items
            Dim objDet As cStockTakingOrderDetail.cOrderDetRec = item.ItemData

            If objDet.m_iLineNum > lHighLineNum Then
                lHighLineNum = objDet.m_iLineNum
            End If
        Next

        objItem.m_iLineNum = lHighLineNum + 1

        exLstItem.ItemData = objItem

        Me.lstItems.AddItem(exLstItem)
        Me.lstItems.SafeInvalidate()
    End Sub

    ''' <summary>
    ''' For every product marked ProductChanged, it queues an update record for upload and writes
    ''' the barcode back to its StockTakingProducts row; the upload runs once, and only if at least
    ''' one product changed.
    ''' </summary>
    Private Sub SaveProducts()
        Dim arrUpdates() As cProductUpdateRec = Nothing
        Dim p As Integer

        For Each objProd As cStockTakingProducts.cProductRec In m_arrItems
            If objProd.ProductChanged = True Then
                ' The update array grows by one slot per changed product; p is the index of the
                ' new slot, 0 for the first.
                If arrUpdates Is Nothing = True Then
                    p = 0
                Else
                    p = arrUpdates.Length
                End If

                ReDim Preserve arrUpdates(p)

                arrUpdates(p) = New cProductUpdateRec
                arrUpdates(p).m_szLocation = objProd.m_szLocation
                arrUpdates(p).m_iProdCat = CInt(objProd.m_lCategory)
                arrUpdates(p).m_lProdNo = objProd.m_lProductNo
                arrUpdates(p).m_iLineNo = CInt(objProd.m_lSuppProdLineNo)
                arrUpdates(p).m_szBarCode = objProd.Barcode
                arrUpdates(p).m_eItemType = eStockLineType.eItem


                ' The product row is found by location, category, product number and supplier line
                ' number; if no row matches, only the upload carries the barcode.
                If m_rstStockTakingProducts.Open("Select * From StockTakingProducts Where Location='" & SqlText(objProd.m_szLocation) & "' AND Category=" & objProd.m_lCategory & " AND ProductNo=" & objProd.m_lProductNo & " AND LineNum=" & objProd.m_lSuppProdLineNo, False) = True Then
                    If m_rstStockTakingProducts.EOF = False Then
                        m_rstStockTakingProducts.Edit()
                        m_rstStockTakingProducts.SetFields("BarCode", objProd.Barcode)
                        m_rstStockTakingProducts.Update()
                    End If
                End If


                m_rstStockTakingProducts.Close()
            End If
        Next

        If arrUpdates Is Nothing = False Then
            Dim frmSend As New frmSendStockTakingUpdates(m_szLocation)

            ' Zero is given as the auto-close timeout before sending.
            frmSend.AutoCloseTimeOut = 0

            frmSend.SendProductUpdates(arrUpdates)
            frmSend.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Sends the delivery only when the list has lines. Save runs first so the database and the
    ''' header record's totals reflect every line before they are copied into the upload header.
    ''' </summary>
    Private Sub btnSendCount_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendCount.Click
        If Me.lstItems.Items.Count > 0 Then
            Me.Save()

            Dim objOrderHead As New cOrderHeaderRec
            Dim iLineDetailNum As Integer
            Dim arrOrderLines() As cOrderDetRec = Nothing

            objOrderHead.m_szLocation = m_szLocation
            objOrderHead.m_szOrderNo = Me.m_szNoteNumber
            ' "D" is the order type code sent for a delivery; locally the same order is keyed by
            ' the delivery enum value.
            objOrderHead.m_szOrderType = "D"

            objOrderHead.m_szSupplier = Me.m_objHeaderRec.m_szSupplier

            objOrderHead.m_bAutoDelivery = Me.m_objHeaderRec.m_bAutoDelivery
            objOrderHead.m_bDontSendEDI = False
            objOrderHead.m_bLocked = Me.m_objHeaderRec.m_bLocked
            objOrderHead.m_bPosted = Me.m_objHeaderRec.m_bPosted
            objOrderHead.m_dDiscount = Me.m_objHeaderRec.m_dDiscount
            objOrderHead.m_dNett = Me.m_objHeaderRec.m_dNet
            objOrderHead.m_dVat = Me.m_objHeaderRec.m_dVat

            ' The upload takes each date as separate day, month and year integers; for example, a
            ' charge date of 3 March 2021 becomes 3, 3 and 2021.
            objOrderHead.m_iChargeDateDay = Me.m_objHeaderRec.m_dtChargeDate.Day
            objOrderHead.m_iChargeDateMonth = Me.m_objHeaderRec.m_dtChargeDate.Month
            objOrderHead.m_iChargeDateYear = Me.m_objHeaderRec.m_dtChargeDate.Year

            objOrderHead.m_iExpectedDateDay = Me.m_objHeaderRec.m_dtExpectedDate.Day
            objOrderHead.m_iExpectedDateMonth = Me.m_objHeaderRec.m_dtExpectedDate.Month
            objOrderHead.m_iExpectedDateYear = Me.m_objHeaderRec.m_dtExpectedDate.Year

            objOrderHead.m_iHttpStatusCode = 0
            objOrderHead.m_iOrderDateDay = Me.m_objHeaderRec.m_dtOrderDate.Day
            objOrderHead.m_iOrderDateMonth = Me.m_objHeaderRec.m_dtOrderDate.Month
            objOrderHead.m_iOrderDateYear = Me.m_objHeaderRec.m_dtOrderDate.Year

            ' Delivery number, confirm code, status code and the free fields are sent as zero or
            ' empty, not copied from the header record.
            objOrderHead.m_lDeliveryNum = 0
            objOrderHead.m_lEDIConfirmCode = 0


            objOrderHead.m_szComments = Me.m_objHeaderRec.m_szComments
            objOrderHead.m_szEDIComment = String.Empty
            objOrderHead.m_szField1 = String.Empty
            objOrderHead.m_szField2 = String.Empty
            objOrderHead.m_szField3 = String.Empty
            objOrderHead.m_szField4 = String.Empty
            objOrderHead.m_szPurNo = Me.m_objHeaderRec.m_szPurNo

            ' One upload line is built per list row, in list order, growing the array by one slot
            ' each time as in SaveProducts.
            For Each itm As CustomControl.RoundedListview.RoundedListViewItem In Me.lstItems.Items
                Dim objOrderDetail As cStockTakingOrderDetail.cOrderDetRec
                Dim objNewDet As cOrderDetRec

                objOrderDetail = itm.ItemData

                If arrOrderLines Is Nothing = True Then
                    iLineDetailNum = 0
                Else
                    iLineDetailNum = arrOrderLines.Length
                End If

                ReDim Preserve arrOrderLines(iLineDetailNum)
                objNewDet = New cOrderDetRec
                arrOrderLines(iLineDetailNum) = objNewDet

                arrOrderLines(iLineDetailNum).m_bDayFlag = False
                arrOrderLines(iLineDetailNum).m_bDiscountable = objOrderDetail.m_bDiscountable
                arrOrderLines(iLineDetailNum).m_dDelSize = objOrderDetail.m_dDelSize
                arrOrderLines(iLineDetailNum).m_dDiscount = objOrderDetail.m_dDiscount
                arrOrderLines(iLineDetailNum).m_dDiscountPercent = objOrderDetail.m_dDiscountPercent
                arrOrderLines(iLineDetailNum).m_dPrice = objOrderDetail.m_dPrice
                arrOrderLines(iLineDetailNum).m_dQty = objOrderDetail.m_dQty
                arrOrderLines(iLineDetailNum).m_dQtyConfirmed = objOrderDetail.m_dQtyConfirmed
                arrOrderLines(iLineDetailNum).m_dQtyOS = objOrderDetail.m_dQtyOS
                arrOrderLines(iLineDetailNum).m_dQtyRec = objOrderDetail.m_dQtyRec
                arrOrderLines(iLineDetailNum).m_dTemperature = objOrderDetail.m_dTemperature
                arrOrderLines(iLineDetailNum).m_dVat = objOrderDetail.m_dVAT
                arrOrderLines(iLineDetailNum).m_iExportDay = objOrderDetail.m_dtExportDate.Day
                arrOrderLines(iLineDetailNum).m_iExportMonth = objOrderDetail.m_dtExportDate.Month
                arrOrderLines(iLineDetailNum).m_iExportYear = objOrderDetail.m_dtExportDate.Year
                arrOrderLines(iLineDetailNum).m_iReasonCode = objOrderDetail.m_iReasonCode
                arrOrderLines(iLineDetailNum).m_iSellByDate_Day = objOrderDetail.m_dtSellByDate.Day
                arrOrderLines(iLineDetailNum).m_iSellByDate_Month = objOrderDetail.m_dtSellByDate.Month
                arrOrderLines(iLineDetailNum).m_iSellByDate_Year = objOrderDetail.m_dtSellByDate.Year
                arrOrderLines(iLineDetailNum).m_iSupLineNum = objOrderDetail.m_iSupLineNum
                arrOrderLines(iLineDetailNum).m_iTaxNo = objOrderDetail.m_iTaxCode
                arrOrderLines(iLineDetailNum).m_lAllocat = objOrderDetail.m_lAllocat
                arrOrderLines(iLineDetailNum).m_lCategory = objOrderDetail.m_iCategory
                ' The local line number travels with the line, so numbering from AddProduct is
                ' kept on the uploaded order.
                arrOrderLines(iLineDetailNum).m_lLineNum = objOrderDetail.m_iLineNum
                arrOrderLines(iLineDetailNum).m_lProdNum = objOrderDetail.m_lProductNo
                arrOrderLines(iLineDetailNum).m_szComments = objOrderDetail.m_szComments
                arrOrderLines(iLineDetailNum).m_szDelUnit = objOrderDetail.m_szDelUnit
                arrOrderLines(iLineDetailNum).m_szEDIComment = objOrderDetail.m_szEDIComment
                arrOrderLines(iLineDetailNum).m_szManager = objOrderDetail.m_szManager
            Next

            Dim frmOrder As New frmSendStockTakingUpdates(m_szLocation)

            frmOrder.AutoCloseTimeOut = 0

            frmOrder.SendOrder(objOrderHead, arrOrderLines, frmSendStockTakingUpdates.enumSendMode.eOrder)

            ' The error flag is read before Dispose, because the send form is not used after that
            ' call.
            Dim bError As Boolean = frmOrder.HasError

            frmOrder.Dispose()

            ' The local order is deleted and the form closed only on a send without error; after a
            ' failure the form stays open with the saved data kept.
            If bError = False Then
                Me.DeleteOrder()

                Me.CloseForm(Windows.Forms.DialogResult.OK)
                Me.Close()
            End If
        Else
            Me.ShowError("Error", "No Items To Send")
        End If
    End Sub

    ''' <summary>
    ''' Handles a scanned packet: track 1 is compared against product barcodes without regard to
    ''' case, and only the first match is used.
    ''' </summary>
    Private Sub m_objKeyboardInstance_OnPacketRecieved(ByVal sender As Object, ByVal e As EposDatabase.cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        Dim szTrackData As String = e.TrackData(1)
        Dim bFound As Boolean = False

        ' A missing or empty track is ignored without any message.
        If szTrackData Is Nothing = False AndAlso szTrackData.Length > 0 Then
            szTrackData = szTrackData.ToUpper

            For Each objItem As cStockTakingProducts.cProductRec In m_arrItems
                If objItem.Barcode.ToUpper = szTrackData Then
                    bFound = True

                    ' A new detail line starts from the scanned product's values, and it is added
                    ' only if the editor closes with OK.
                    Dim objDetRec As New cStockTakingOrderDetail.cOrderDetRec
                    objDetRec.InitFromProduct(objItem)
                    Dim frmSel As New frmEditOrderValue(objDetRec, objItem)

                    frmSel.ShowDialog(Me)

                    If frmSel.DialogResult = Windows.Forms.DialogResult.OK Then
                        Me.AddProduct(objDetRec, objItem)
                    End If
                    frmSel.Dispose()
                    Exit For
                End If
            Next

            ' A scan that matches no product shows an error with the scanned text filled into the
            ' message.
            If bFound = False Then
                Me.ShowError(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Barcode #1 Not Found", szTrackData))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Raised by the product picker while it is open modally, so each product picked there is added
    ''' as a line straight away.
    ''' </summary>
    Private Sub m_frmProductSelection_OnProductAdd(ByVal sender As Object, ByVal e As frmAddProduct.AddProductEventArgs) Handles m_frmProductSelection.OnProductAdd
        Me.AddProduct(e.Item, e.Product)
    End Sub

    ''' <summary>
    ''' Clears the on-screen keyboard flag once a button press has finished, so typed keys go back
    ''' to the keyboard instance.
    ''' </summary>
    Private Sub InputKeyboard1_AfterOnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs)
        m_bOSKPress = False
    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs)
        m_bOSKPress = True
    End Sub

    ''' <summary>
    ''' Declared WithEvents so its packet event reaches the scan handler above; the constructor only
    ''' opens it when device comms exist, and WndProc checks InstanceOpened before passing messages
    ''' to it.
    ''' </summary>
    Private WithEvents m_objKeyboardInstance As cKeyboardInput.cKeyboardInstance = New cKeyboardInput.cKeyboardInstance
    Private WithEvents m_frmProductSelection As frmAddProduct = Nothing
End Class
