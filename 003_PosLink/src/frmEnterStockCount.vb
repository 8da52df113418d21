' Lets a user enter stock counts for one location and category, either by touch, by the on-screen
' keyboard or by scanning barcodes. On load a worker thread posts DoWork back to the form's
' thread. DoWork calls InitArray, which builds m_arrItems from products and key recipes, indexes
' them in m_arrKeys and overlays saved counts, then has the list filled through the filters held
' in m_lSubCatFilter and m_lCurrentItemType. Every edit path ends in EditRec, which picks an entry
' dialog by m_eEntryMode, and UpdateList, which redraws the row. Save writes changed counts and
' barcodes back; OK and Send Count both call it first.
Imports CustomControl
Public Class frmEnterStockCount

#Region "Variables"

    ''' <summary>
    ''' True from the on-screen keyboard's OnButton until its AfterOnButton, so the form's KeyPress
    ''' handler lets those keystrokes through untouched.
    ''' </summary>
    Private m_bOSKPress As Boolean = False


    Private m_szLocation As String

    ''' <summary>
    ''' Both m_lCategory and m_szLocation are fixed by the constructor, and every query below
    ''' filters on them.
    ''' </summary>
    Private m_lCategory As Long
    ''' <summary>
    ''' Sub-category shown in the list. It starts at 0, the same value InitArray selects in the
    ''' sub-category combo, so that selection does not trigger a rebuild.
    ''' </summary>
    Private m_lSubCatFilter As Long
    ''' <summary>
    ''' Item type shown in the list. It starts at -1, the &lt;&lt;ALL&gt;&gt; entry of comType.
    ''' </summary>
    Private m_lCurrentItemType As Integer = -1

    Private m_arrItems As New ArrayList
    ''' <summary>
    ''' Distinct product sub-categories, stored with the same number as key and value, and handed to
    ''' InitCombo to fill the sub-category combo.
    ''' </summary>
    Private m_arrSubCats As New SortedList

    ''' <summary>
    ''' Maps "ProductNo:LineNum:ItemType" to an index in m_arrItems. Only the first record with a
    ''' given key is indexed.
    ''' </summary>
    Private m_arrKeys As New Hashtable

    ''' <summary>
    ''' These recordsets are shared by several methods; each method opens one, walks it and closes
    ''' it before returning.
    ''' </summary>
    Private m_rstStockTakingProducts As New EposDatabase.cStockTakingProducts
    Private m_rstStockTakingRecipies As New EposDatabase.cStockTakingRecipies
    Private m_rstStockTakingCountValues As New EposDatabase.cStockTakingCountValues
    Private m_rstStockTakingUnits As New EposDatabase.cStockTakingUnits

    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance

    ''' <summary>
    ''' Decides which quantity EditRec asks for and which columns UpdateList rewrites.
    ''' </summary>
    Private m_eEntryMode As EposDatabase.FunctionFlags.cStockTaking.eEntryMethod
#End Region

#Region "Subs & Functions"

    ''' <summary>
    ''' The location and category passed in here fix the scope of every query on this form; the
    ''' entry mode fixes how counts are typed.
    ''' </summary>
    Public Sub New(ByVal szLocation As String, ByVal lCategory As Long, ByVal eEntryMode As EposDatabase.FunctionFlags.cStockTaking.eEntryMethod)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        AllowMoveDialog = False

        m_eEntryMode = eEntryMode
        m_szLocation = szLocation
        m_lCategory = lCategory

        ' The on-screen keyboard's keys are aimed at the item list, whose filtered search runs on
        ' column 2.
        InputKeyboard1.FocusHandle = lstItems.Handle
        InputKeyboard1.FocusControl = lstItems
        lstItems.SearchCol = 2
        lstItems.UseFilteredSearch = True
        lstItems.ClearBufferDelay = 5
        lstItems.ClearItems()
        lstItems.ItemPadding = 12
        ' The keyboard instance is opened only when some device link exists. Otherwise it stays
        ' unopened, and WndProc skips it through the InstanceOpened check.
        If cKeyboardInput.HasAnyDeviceComms() Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, False)
        End If
    End Sub

    ''' <summary>
    ''' Window messages go to the opened keyboard instance first. If it returns True the message is
    ''' treated as consumed and never reaches the base form. Exceptions from the base handler are
    ''' swallowed.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim objReturn As Boolean = False

        If Not m_objKeyboardInstance Is Nothing AndAlso m_objKeyboardInstance.InstanceOpened Then
            objReturn = m_objKeyboardInstance.WndProc(m)
        End If

        If Not objReturn Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the three collections from the database in three passes: products, key recipes,
    ''' then saved counts. Any counts held only in memory are discarded. It finishes by resetting
    ''' the type and sub-category combos.
    ''' </summary>
    Private Sub InitArray()
        Dim szKey As String
        Dim objRec As EposDatabase.cStockTakingItemRec
        Dim lRecNo As Integer

        m_arrItems.Clear()
        m_arrKeys.Clear()
        m_arrSubCats.Clear()

        If m_rstStockTakingProducts.Open("SELECT * FROM " & m_rstStockTakingProducts.TableName & " Where Location = '" & Replace(m_szLocation, "'", "''") & "' AND Category = " & m_lCategory & " AND DontShowInCountSheet=0 AND InUse=1 ORDER BY SubCat,ProductNo,LineNum", True) Then
            Do While Not m_rstStockTakingProducts.EOF
                If m_rstStockTakingProducts.StringValue("Description").Length > 0 Then
                    If Not m_rstStockTakingProducts.BoolValue("DontShowInCountSheet") Then
                        szKey = m_rstStockTakingProducts.LongValue("ProductNo") & ":" & m_rstStockTakingProducts.LongValue("LineNum") & ":" & 0

                        If m_rstStockTakingProducts.LongValue("LineNum") = 1 Then
                            objRec = New EposDatabase.cStockTakingItemRec
                            objRec.m_eItemType = EposDatabase.cStockTakingProducts.eNumItemType.eProduct
                            objRec.m_szLocation = m_rstStockTakingProducts.StringValue("Location")
                            objRec.m_lID = m_rstStockTakingProducts.LongValue("ID")
                            objRec.m_lProductNo = m_rstStockTakingProducts.LongValue("ProductNo")
                            objRec.m_szDescription = m_rstStockTakingProducts.StringValue("Description")
                            objRec.SKUnitName = m_rstStockTakingProducts.StringValue("SKUnit")
                            objRec.SKSize = m_rstStockTakingProducts.DoubleValue("SKSize")
                            objRec.RUUnitName = m_rstStockTakingProducts.StringValue("RUUnit")
                            objRec.RUSize = m_rstStockTakingProducts.DoubleValue("RUSize")
                            objRec.m_lCat = m_rstStockTakingProducts.LongValue("Category")
                            objRec.m_lLineNo = m_rstStockTakingProducts.LongValue("LineNum")
                            objRec.m_lSubCat = m_rstStockTakingProducts.LongValue("SubCat")
                            objRec.m_szSupplier = m_rstStockTakingProducts.StringValue("Supplier")
                            objRec.m_dProdCost = m_rstStockTakingProducts.DoubleValue("ProdCost")
                            objRec.BarCode = m_rstStockTakingProducts.StringValue("BarCode")
                            ' The primary barcode also goes into the record's barcode set, which
                            ' HasBarCode searches when a scan arrives.
                            objRec.AddBarCode(m_rstStockTakingProducts.StringValue("BarCode"))

                            If Not m_arrSubCats.ContainsKey(objRec.m_lSubCat) Then
                                m_arrSubCats.Add(objRec.m_lSubCat, objRec.m_lSubCat)
                            End If

                            ' The change flags are cleared after all fields are filled, so a
                            ' freshly loaded record starts unchanged. Save acts only on records
                            ' with a flag set.
                            objRec.ProductChanged = False
                            objRec.ItemChanged = False

                            ' ArrayList.Add returns the new index, which is what m_arrKeys stores.
                            lRecNo = m_arrItems.Add(objRec)

                            If Not m_arrKeys.ContainsKey(szKey) Then
                                m_arrKeys.Add(szKey, lRecNo)
                            End If

                        Else
                            If m_rstStockTakingProducts.StringValue("BarCode").Length > 0 Then
                                szKey = m_rstStockTakingProducts.LongValue("ProductNo") & ":" & 1 & ":" & 0

                                If m_arrKeys.ContainsKey(szKey) Then
                                    lRecNo = m_arrKeys(szKey)
                                    Try
                                        objRec = m_arrItems(lRecNo)
                                    Catch ex As Exception
                                        objRec = Nothing
                                    End Try

                                    If Not objRec Is Nothing Then
                                        objRec.AddBarCode(m_rstStockTakingProducts.StringValue("BarCode"))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                m_rstStockTakingProducts.MoveNext()
            Loop
            m_rstStockTakingProducts.Close()
        End If

        If m_rstStockTakingRecipies.Open("SELECT * FROM " & m_rstStockTakingRecipies.TableName & " Where Location = '" & Replace(m_szLocation, "'", "''") & "' AND Category = " & m_lCategory & " AND InUse=1 AND KeyRecipe=1 ORDER BY RecipieNo", True) Then
            Do While Not m_rstStockTakingRecipies.EOF
                If m_rstStockTakingRecipies.StringValue("Description").Length > 0 Then
                    ' A recipe with no portion unit gets EACH set on the current row before its
                    ' fields are copied into the record.
                    If m_rstStockTakingRecipies.StringValue("PortionUnit").Length = 0 Then
                        m_rstStockTakingRecipies.SetFields("PortionUnit", "EACH")
                    End If

                    szKey = m_rstStockTakingRecipies.LongValue("RecipieNo") & ":" & 1 & ":" & 1

                    objRec = New EposDatabase.cStockTakingItemRec
                    objRec.m_eItemType = EposDatabase.cStockTakingProducts.eNumItemType.eRecipies_Mods_SubMods
                    objRec.m_szLocation = m_rstStockTakingRecipies.StringValue("Location")
                    objRec.m_lID = m_rstStockTakingRecipies.LongValue("ID")
                    objRec.m_lProductNo = m_rstStockTakingRecipies.LongValue("RecipieNo")
                    objRec.m_szDescription = m_rstStockTakingRecipies.StringValue("Description")
                    objRec.SKUnitName = m_rstStockTakingRecipies.StringValue("PortionUnit")
                    objRec.SKSize = m_rstStockTakingRecipies.DoubleValue("PortionQty")
                    objRec.RUUnitName = m_rstStockTakingRecipies.StringValue("PortionUnit")
                    ' A recipe has no separate retail unit: both unit names are the portion unit,
                    ' and the retail size is fixed at 1.
                    objRec.RUSize = 1
                    objRec.m_lCat = m_rstStockTakingRecipies.LongValue("Category")
                    objRec.m_lLineNo = 1
                    ' Recipes use sub-category 0 and never add to m_arrSubCats.
                    objRec.m_lSubCat = 0
                    objRec.m_szSupplier = ""
                    objRec.m_dProdCost = m_rstStockTakingRecipies.DoubleValue("PortionPrice")
                    objRec.BarCode = m_rstStockTakingRecipies.StringValue("BarCode")
                    objRec.AddBarCode(m_rstStockTakingRecipies.StringValue("BarCode"))

                    objRec.ProductChanged = False
                    objRec.ItemChanged = False

                    lRecNo = m_arrItems.Add(objRec)

                    If Not m_arrKeys.ContainsKey(szKey) Then
                        m_arrKeys.Add(szKey, lRecNo)
                    End If
                End If
                m_rstStockTakingRecipies.MoveNext()
            Loop
            m_rstStockTakingRecipies.Close()
        End If

        ' Saved counts are read only when something was loaded to attach them to.
        If m_arrItems.Count > 0 Then
            If m_rstStockTakingCountValues.Open("Select * From StockTakingCountValues Where Location = '" & Replace(m_szLocation, "'", "''") & "' AND Category = " & m_lCategory, False) Then
                Do While Not m_rstStockTakingCountValues.EOF
                    ' The key uses the stored ItemType number. A saved row therefore matches only
                    ' when that number equals the literal 0 or 1 built into the product and recipe
                    ' keys above.
                    szKey = m_rstStockTakingCountValues.LongValue("ProductNo") & ":" & m_rstStockTakingCountValues.LongValue("LineNum") & ":" & m_rstStockTakingCountValues.IntValue("ItemType")

                    If m_arrKeys.ContainsKey(szKey) Then
                        lRecNo = m_arrKeys(szKey)
                        objRec = m_arrItems(lRecNo)

                        ' A saved row overrides the unit sizes and names taken from the product or
                        ' recipe table, not only the counts. Rows with no matching key are
                        ' ignored.
                        objRec.SKSize = m_rstStockTakingCountValues.DoubleValue("SKSize")
                        objRec.SKUnitName = m_rstStockTakingCountValues.StringValue("SKUnit")
                        objRec.SKCountQty = m_rstStockTakingCountValues.DoubleValue("SKCount")

                        objRec.RUSize = m_rstStockTakingCountValues.DoubleValue("RUSize")
                        objRec.RUUnitName = m_rstStockTakingCountValues.StringValue("RUUnit")
                        objRec.RUCountQty = m_rstStockTakingCountValues.DoubleValue("RUCount")

                    End If
                    m_rstStockTakingCountValues.MoveNext()
                Loop

            End If
            m_rstStockTakingCountValues.Close()
        End If

        Dim objSubCats As New EposDatabase.cStockTakingSubCategories
        objSubCats.InitCombo(m_lCategory, m_arrSubCats, comSubCategory, "<<ALL>>")

        ' Selecting 0 matches m_lSubCatFilter after a fresh load or reset. The change handler then
        ' sees no difference and does not rebuild the list, so DoWork does that itself.
        comSubCategory.SelectedItemData = 0

        comType.Items.Clear()
        ' The ItemData values here are the values that m_lCurrentItemType holds and that
        ' InitRoundedListView receives.
        comType.Items.Add(New ComboBoxExItem("<<ALL>>", -1))
        comType.Items.Add(New ComboBoxExItem("Product", 0))
        comType.Items.Add(New ComboBoxExItem("Recipe", 1))
        comType.SelectedItemData = -1

    End Sub

    Private Sub DoWork()
        ' When this runs off the UI thread, the call is re-posted asynchronously and this
        ' invocation returns at once. The posted call passes this check and does its work on the
        ' form's thread, where the controls may be touched.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf DoWork))
            Exit Sub
        End If

        InitArray()

        m_rstStockTakingProducts.InitRoundedListView(lstItems, m_arrItems, m_lSubCatFilter, m_eEntryMode, m_lCurrentItemType)
    End Sub

    ''' <summary>
    ''' Keystrokes not sent by the on-screen keyboard are marked handled and fed to the keyboard
    ''' instance, so they do not reach the list as typed text.
    ''' </summary>
    Private Sub frmEnterStockCount_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If m_bOSKPress Then Exit Sub

        e.Handled = True

        If Not m_objKeyboardInstance Is Nothing Then
            m_objKeyboardInstance.AddData(e)
        End If

    End Sub

    ''' <summary>
    ''' The keyboard instance is closed before the base form closes.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)
        cKeyboardInput.CloseInstance(m_objKeyboardInstance)

        MyBase.CloseForm(objResult)
    End Sub

#End Region

    Private Sub frmEnterStockCount_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' DoWork is started from its own thread and runs on the form's thread, so the form shows
        ' and takes focus before m_arrItems is filled.
        Dim objThread As New Threading.Thread(AddressOf DoWork)

        objThread.Start()

        Me.Focus()
        lstItems.Focus()
    End Sub

    ''' <summary>
    ''' Leaves without calling Save, so edits not yet saved are lost.
    ''' </summary>
    Private Sub frmWebBrowse_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
        Me.Close()
    End Sub

    ''' <summary>
    ''' After a Yes, both counts are zeroed in every saved row for this location and category; sizes
    ''' and units are kept. Everything is then reloaded from the database, which also drops unsaved
    ''' edits.
    ''' </summary>
    Private Sub frmEnterStockCount_OnDeleteButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeleteButtonPressed
        Dim objMsgBox As New frmMsgBox("Reset", "Clear This Stock Count ?")

        objMsgBox.initYesNo()
        objMsgBox.ShowDialog(Me)

        If objMsgBox.ButtonSelected = eButtonSelected.eButton1 Then

            If m_rstStockTakingCountValues.Open("Select * From StockTakingCountValues Where Location = '" & Replace(m_szLocation, "'", "''") & "' AND Category = " & m_lCategory, False) Then
                Do While Not m_rstStockTakingCountValues.EOF

                    m_rstStockTakingCountValues.Edit()
                    m_rstStockTakingCountValues.SetFields("RUCount", 0)
                    m_rstStockTakingCountValues.SetFields("SKCount", 0)
                    m_rstStockTakingCountValues.Update()

                    m_rstStockTakingCountValues.MoveNext()
                Loop
            End If
            m_rstStockTakingCountValues.Close()

            ' The filter is reset before InitArray selects sub-category 0 in the combo, so the
            ' combo and the filter agree and the rebuild below shows all sub-categories.
            m_lSubCatFilter = 0

            InitArray()

            m_rstStockTakingProducts.InitRoundedListView(lstItems, m_arrItems, m_lSubCatFilter, m_eEntryMode, m_lCurrentItemType)
        End If

        objMsgBox.Dispose()
        objMsgBox = Nothing

    End Sub

    ''' <summary>
    ''' For each record flagged ItemChanged, inserts or updates its StockTakingCountValues row,
    ''' keyed by location, category, product, line and item type. For each record flagged
    ''' ProductChanged, writes its barcode to its source table and queues an update. All queued
    ''' updates are sent together in one call at the end.
    ''' </summary>
    Private Sub Save()
        Dim objItem As EposDatabase.cStockTakingItemRec
        Dim arrData() As SoapApis.EposDataImport.cProductUpdateRec = Nothing
        Dim lNoItems As Integer

        If m_arrItems.Count > 0 Then

            For Each objItem In m_arrItems
                If objItem.ItemChanged Then
                    If m_rstStockTakingCountValues.Open("Select * From StockTakingCountValues Where Location='" & Replace(m_szLocation, "'", "''") & "' And Category=" & m_lCategory & " And ProductNo=" & objItem.m_lProductNo & " And LineNum=" & objItem.m_lLineNo & " And ItemType=" & objItem.m_eItemType, False) Then
                        ' No row yet: a new one is created and its key fields are set. An existing
                        ' row is edited in place.
                        If m_rstStockTakingCountValues.EOF Then
                            m_rstStockTakingCountValues.AddNew()
                            m_rstStockTakingCountValues.SetFields("Location", m_szLocation)
                            m_rstStockTakingCountValues.SetFields("Category", m_lCategory)
                            m_rstStockTakingCountValues.SetFields("ProductNo", objItem.m_lProductNo)
                            m_rstStockTakingCountValues.SetFields("LineNum", objItem.m_lLineNo)
                            m_rstStockTakingCountValues.SetFields("ItemType", objItem.m_eItemType)
                        Else
                            m_rstStockTakingCountValues.Edit()
                        End If

                        m_rstStockTakingCountValues.SetFields("SKSize", objItem.SKSize)
                        m_rstStockTakingCountValues.SetFields("SKUnit", objItem.SKUnitName)
                        m_rstStockTakingCountValues.SetFields("SKCount", objItem.SKCountQty)
                        m_rstStockTakingCountValues.SetFields("RUSize", objItem.RUSize)
                        m_rstStockTakingCountValues.SetFields("RUUnit", objItem.RUUnitName)
                        m_rstStockTakingCountValues.SetFields("RUCount", objItem.RUCountQty)
                        m_rstStockTakingCountValues.Update()
                    End If

                    m_rstStockTakingCountValues.Close()

                End If

                If objItem.ProductChanged Then
                    If arrData Is Nothing Then
                        lNoItems = 0
                    Else
                        lNoItems = arrData.Length
                    End If

                    ' The array grows by one on each pass. With two changed products, the first
                    ' pass makes upper bound 0 (length 1) and the second pass makes upper bound 1
                    ' (length 2).
                    ReDim Preserve arrData(lNoItems)

                    arrData(lNoItems) = New SoapApis.EposDataImport.cProductUpdateRec
                    arrData(lNoItems).m_szLocation = objItem.m_szLocation
                    arrData(lNoItems).m_iProdCat = objItem.m_lCat
                    arrData(lNoItems).m_lProdNo = objItem.m_lProductNo
                    arrData(lNoItems).m_iLineNo = objItem.m_lLineNo
                    arrData(lNoItems).m_szBarCode = objItem.BarCode
                    arrData(lNoItems).m_eItemType = objItem.m_eItemType

                    Select Case objItem.m_eItemType
                        Case EposDatabase.cStockTakingProducts.eNumItemType.eProduct
                            ' A product barcode is written only to the row with the matching
                            ' category and line number.
                            If m_rstStockTakingProducts.Open("Select * From StockTakingProducts Where Location='" & Replace(objItem.m_szLocation, "'", "''") & "' AND Category=" & objItem.m_lCat & " AND ProductNo=" & objItem.m_lProductNo & " AND LineNum=" & objItem.m_lLineNo, False) Then
                                If Not m_rstStockTakingProducts.EOF Then
                                    m_rstStockTakingProducts.Edit()
                                    m_rstStockTakingProducts.SetFields("BarCode", objItem.BarCode)
                                    m_rstStockTakingProducts.Update()
                                End If
                            End If
                            m_rstStockTakingProducts.Close()

                        Case EposDatabase.cStockTakingProducts.eNumItemType.eRecipies_Mods_SubMods
                            ' A recipe row is matched by location and recipe number only.
                            If m_rstStockTakingRecipies.Open("Select * From StockTakingRecipies Where Location='" & Replace(objItem.m_szLocation, "'", "''") & "' AND RecipieNo=" & objItem.m_lProductNo, False) Then
                                If Not m_rstStockTakingRecipies.EOF Then
                                    m_rstStockTakingRecipies.Edit()
                                    m_rstStockTakingRecipies.SetFields("BarCode", objItem.BarCode)
                                    m_rstStockTakingRecipies.Update()
                                End If
                            End If
                            m_rstStockTakingRecipies.Close()
                    End Select
                End If
            Next

            If Not arrData Is Nothing Then
                Dim objSendUpdates As New frmSendStockTakingUpdates(m_szLocation)

                objSendUpdates.AutoCloseTimeOut = 0
                objSendUpdates.SendProductUpdates(arrData)
                objSendUpdates.Dispose()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Save runs before the form closes, so changes are written even though the result is OK.
    ''' </summary>
    Private Sub frmEnterStockCount_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Save()

        CloseForm(Windows.Forms.DialogResult.OK)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The list is rebuilt only when the chosen sub-category differs from the current filter. The
    ''' list's search text is then cleared so an old filter does not carry over.
    ''' </summary>
    Private Sub comSubCategory_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comSubCategory.SelectedValueChanged
        Dim objItem As ComboBoxExItem
        Dim lSubCat As Long

        objItem = comSubCategory.SelectedItem

        If Not objItem Is Nothing Then
            lSubCat = CLng(objItem.ItemData)

            If lSubCat <> m_lSubCatFilter Then
                m_lSubCatFilter = lSubCat

                m_rstStockTakingProducts.InitRoundedListView(lstItems, m_arrItems, m_lSubCatFilter, m_eEntryMode, m_lCurrentItemType)

                lstItems.ClearSearchChars()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the sub-category combo: rebuild and clear the search only on a real change.
    ''' A value of -1 shows all types.
    ''' </summary>
    Private Sub comType_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comType.SelectedValueChanged
        Dim objItem As ComboBoxExItem
        Dim lType As Integer

        objItem = comType.SelectedItem

        If Not objItem Is Nothing Then
            lType = CInt(objItem.ItemData)

            If lType <> m_lCurrentItemType Then
                m_lCurrentItemType = lType

                m_rstStockTakingProducts.InitRoundedListView(lstItems, m_arrItems, m_lSubCatFilter, m_eEntryMode, m_lCurrentItemType)

                lstItems.ClearSearchChars()
            End If
        End If

    End Sub

    Private Sub lstItems_OnItemDoubleClicked(ByVal sender As Object, ByVal e As RoundedListview.RoundedListviewEventArgs) Handles lstItems.OnItemDoubleClicked
        Dim objRec As EposDatabase.cStockTakingItemRec

        If Not e.Item Is Nothing Then
            ' Each list row's ItemData is the cStockTakingItemRec it was built from, so edits
            ' change the record in m_arrItems directly.
            objRec = e.Item.ItemData
            If Not objRec Is Nothing Then
                EditRec(objRec, e.Item)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every edit path (double-click, Enter Count button, on-screen Enter and barcode scan) comes
    ''' here. The row is redrawn only when the dialog returns OK.
    ''' </summary>
    Private Sub EditRec(ByRef objRec As EposDatabase.cStockTakingItemRec, ByRef objItem As RoundedListview.RoundedListViewItem)

        Select Case m_eEntryMode
            Case EposDatabase.FunctionFlags.cStockTaking.eEntryMethod.eRetail_Stock_Unit
                ' In the combined mode, this dialog is given the record itself; this method only
                ' redraws the row afterwards.
                Dim objValueEntry As New frmEditStockValue(objRec)

                objValueEntry.AutoCloseTimeOut = 0
                objValueEntry.ShowDialog(Me)


                If objValueEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                    UpdateList(objItem, objRec)
                End If

                objValueEntry.Dispose()
            Case EposDatabase.FunctionFlags.cStockTaking.eEntryMethod.eRetailUnit
                ' The prompt shows the formatted retail unit. The value is prefilled only when it
                ' is non-zero, so an uncounted item opens with an empty entry.
                Dim frm As New frmEntry("Enter Qty For " & m_rstStockTakingUnits.FormatUnit(objRec.RUSize, objRec.RUUnitName, ""), 0, 10, False, False, "")

                If objRec.RUCountQty <> 0 Then
                    frm.SetValue(objRec.RUCountQty)
                End If

                frm.AutoCloseTimeOut = 0
                frm.DecimalPlaces = 2
                frm.InitWithFreeDecimal()
                frm.ShowDialog(Me)
                If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The entered value replaces the retail count; the stock count is left as it
                    ' was.
                    objRec.RUCountQty = frm.ReturnValue

                    UpdateList(objItem, objRec)
                End If
                frm.Dispose()
                frm = Nothing
            Case EposDatabase.FunctionFlags.cStockTaking.eEntryMethod.eStockUnit
                ' Same flow as the retail case, but it reads and writes the stock-unit count.
                Dim frm As New frmEntry("Enter Qty For " & m_rstStockTakingUnits.FormatUnit(objRec.SKSize, objRec.SKUnitName, ""), 0, 10, False, False, "")

                If objRec.SKCountQty <> 0 Then
                    frm.SetValue(objRec.SKCountQty)
                End If

                frm.AutoCloseTimeOut = 0
                frm.DecimalPlaces = 2
                frm.InitWithFreeDecimal()
                frm.ShowDialog(Me)
                If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                    objRec.SKCountQty = frm.ReturnValue

                    UpdateList(objItem, objRec)
                End If
                frm.Dispose()
                frm = Nothing

        End Select
    End Sub

    ''' <summary>
    ''' Rewrites row 1 of the list item's cells 3 onward to match the entry mode. Only the combined
    ''' mode also shows the retail columns and the total in cell 7. SafeInvalidate then repaints the
    ''' list.
    ''' </summary>
    Private Sub UpdateList(ByRef objItem As RoundedListview.RoundedListViewItem, ByRef objRec As EposDatabase.cStockTakingItemRec)

        Select Case m_eEntryMode
            Case EposDatabase.FunctionFlags.cStockTaking.eEntryMethod.eRetail_Stock_Unit
                objItem.SetItem(3, 1, m_rstStockTakingUnits.FormatUnit(objRec.SKSize, objRec.SKUnitName, ""))
                objItem.SetItem(4, 1, objRec.SKCountQty)
                objItem.SetItem(5, 1, m_rstStockTakingUnits.FormatUnit(objRec.RUSize, objRec.RUUnitName, ""))
                objItem.SetItem(6, 1, objRec.RUCountQty)
                objItem.SetItem(7, 1, objRec.SKUTotal)
            Case EposDatabase.FunctionFlags.cStockTaking.eEntryMethod.eRetailUnit
                objItem.SetItem(3, 1, m_rstStockTakingUnits.FormatUnit(objRec.RUSize, objRec.RUUnitName, ""))
                objItem.SetItem(4, 1, objRec.RUCountQty)
            Case EposDatabase.FunctionFlags.cStockTaking.eEntryMethod.eStockUnit
                objItem.SetItem(3, 1, m_rstStockTakingUnits.FormatUnit(objRec.SKSize, objRec.SKUnitName, ""))
                objItem.SetItem(4, 1, objRec.SKCountQty)
        End Select

        lstItems.SafeInvalidate()

    End Sub

    ''' <summary>
    ''' Saves first so the database matches what is sent. Then it builds one cStockCountRec holding
    ''' only the items whose SKUTotal is non-zero, growing the lines array by one per included item.
    ''' If every total is zero, the record is still sent with no lines array set.
    ''' </summary>
    Private Sub btnSendCount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendCount.Click
        Dim objData As New SoapApis.EposDataImport.cStockCountRec
        Dim objItem As EposDatabase.cStockTakingItemRec
        Dim lNoItems As Integer

        Save()

        objData.m_szLocation = m_szLocation
        objData.m_lCategory = m_lCategory

        If m_arrItems.Count > 0 Then
            lNoItems = 0

            For Each objItem In m_arrItems
                If objItem.SKUTotal <> 0 Then
                    ReDim Preserve objData.m_arrItems(lNoItems)

                    objData.m_arrItems(lNoItems) = New SoapApis.EposDataImport.cStockLineRec
                    objData.m_arrItems(lNoItems).m_lProdNum = objItem.m_lProductNo
                    objData.m_arrItems(lNoItems).m_dRUCount = objItem.RUCountQty
                    objData.m_arrItems(lNoItems).m_dRUSize = objItem.RUSize
                    objData.m_arrItems(lNoItems).m_dSKCount = objItem.SKCountQty
                    objData.m_arrItems(lNoItems).m_dSKSize = objItem.SKSize
                    objData.m_arrItems(lNoItems).m_iCat = objItem.m_lCat
                    objData.m_arrItems(lNoItems).m_iLineNo = objItem.m_lLineNo
                    objData.m_arrItems(lNoItems).m_iSubCat = objItem.m_lSubCat
                    objData.m_arrItems(lNoItems).m_szRUUnit = objItem.RUUnitName
                    objData.m_arrItems(lNoItems).m_szSKUnit = objItem.SKUnitName
                    objData.m_arrItems(lNoItems).m_eLineType = objItem.m_eItemType

                    lNoItems = lNoItems + 1
                End If
            Next

            Dim objSend As New frmSendStockTakingUpdates(m_szLocation)

            objSend.AutoCloseTimeOut = 0
            objSend.SendStockCount(objData)
            objSend.Dispose()

        End If

    End Sub

    Private Sub m_objKeyboardInstance_OnPacketRecieved(ByVal sender As Object, ByVal e As EposDatabase.cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        Dim objItem As RoundedListview.RoundedListViewItem
        Dim objData As EposDatabase.cStockTakingItemRec
        ' Element 1 of TrackData holds the scanned code. It is upper-cased before matching.
        Dim szBarCode As String = e.TrackData(1)
        Dim bOK As Boolean = False

        If Not szBarCode Is Nothing AndAlso szBarCode.Length > 0 Then
            szBarCode = szBarCode.ToUpper

            ' Only the rows InitRoundedListView last put in the list are searched, not all of
            ' m_arrItems. The first record whose barcode set matches is opened for editing.
            For Each objItem In lstItems.Items
                objData = objItem.ItemData
                If objData.HasBarCode(szBarCode) Then
                    bOK = True
                    EditRec(objData, objItem)
                    Exit For
                End If
            Next

            If Not bOK Then
                ShowError(EposDatabase.cUsrTxt.Txt("Error"), EposDatabase.cUsrTxt.Txt("Barcode #1 Not Found", szBarCode))
            End If

        End If


    End Sub

    Private Sub btnEnterCount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnterCount.Click
        Dim objItem As RoundedListview.RoundedListViewItem
        Dim objData As EposDatabase.cStockTakingItemRec

        objItem = lstItems.SelectedItem
        If Not objItem Is Nothing Then
            objData = objItem.ItemData
            If Not objData Is Nothing Then
                EditRec(objData, objItem)
            End If
        End If
    End Sub
    ''' <summary>
    ''' AfterOnButton and OnButton bracket each on-screen key press, and m_bOSKPress records whether
    ''' one is in progress.
    ''' </summary>
    Private Sub InputKeyboard1_AfterOnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.AfterOnButton
        m_bOSKPress = False
    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        m_bOSKPress = True
    End Sub

    ''' <summary>
    ''' The on-screen Enter key acts like the Enter Count button and edits the selected row.
    ''' </summary>
    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        Dim objItem As RoundedListview.RoundedListViewItem
        Dim objData As EposDatabase.cStockTakingItemRec

        objItem = lstItems.SelectedItem
        If Not objItem Is Nothing Then
            objData = objItem.ItemData
            If Not objData Is Nothing Then
                EditRec(objData, objItem)
            End If
        End If
    End Sub

    Private Sub frmEnterStockCount_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

    End Sub


    ''' <summary>
    ''' The client height, minus a 74-pixel button band and a 50-pixel delete band, is shared
    ''' between the list and the on-screen keyboard. For example, a height of 600 leaves 476 and a
    ''' half of 238; since that is at least 200, the keyboard gets 200 and the list 276. A height of
    ''' 401 leaves 277, and 277 / 2 is rounded to the even integer 138, so both get 138.
    ''' </summary>
    Private Sub frmEnterStockCount_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Const BUTTON_AREA_HEIGHT As Integer = 74
        Const DELETE_BUTTON_AREA_HEIGHT As Integer = 50
        Const MIN_OSK_HEIGHT As Integer = 200

        Dim iAvailHeight As Integer
        Dim iHalfHeight As Integer

        iAvailHeight = Me.ClientRectangle.Height - BUTTON_AREA_HEIGHT - DELETE_BUTTON_AREA_HEIGHT

        If iAvailHeight > 0 Then
            iHalfHeight = iAvailHeight / 2

            If iHalfHeight < MIN_OSK_HEIGHT Then
                lstItems.Height = iHalfHeight
                InputKeyboard1.Height = iHalfHeight
            Else
                lstItems.Height = iAvailHeight - MIN_OSK_HEIGHT
                InputKeyboard1.Height = MIN_OSK_HEIGHT
            End If

            ' The keyboard sits 2 pixels below the list's new bottom edge.
            InputKeyboard1.Top = lstItems.Top + lstItems.Height + 2
        End If
    End Sub

    ''' <summary>
    ''' The current search text is mirrored on the search button's label.
    ''' </summary>
    Private Sub lstItems_SearchCharsChanged(ByVal sender As System.Object, ByVal szSearchText As String) Handles lstItems.SearchCharsChanged
        btnsearchText.Text = szSearchText
    End Sub


End Class
