' A popup lets the operator move from a list of sales groups to a list of PLUs, and then to stock
' levels for one PLU that a web service returns. The SelectMode setter rebuilds the list for the
' group or PLU level. DisplayStockQty sets the mode field directly and fills the list with one row
' per stock breakdown. OK, Enter, double click and the list's OK all go through OnSelect. Cancel
' and backspace step back one level. A keyboard wedge instance gets window messages and key
' presses first, and a barcode scan jumps straight to the stock view for a matching PLU.
Imports EposDatabase
Imports CustomControl
Imports SoapApis
Imports SoapApis.EposDataImport

Public Class frmCheckStockBalance
    Inherits frmPopupBase
    ''' <summary>
    ''' m_iSalesGroup filters the PLU list. m_bSalesGroupOnly makes cancel skip the PLU level, and
    ''' m_bSearchByPluNumber picks which list column the search uses.
    ''' </summary>
    Private m_iSalesGroup As Integer = 0, m_bSalesGroupOnly As Boolean = False, m_bSearchByPluNumber As Boolean = False
    Private m_iCurrentPriceLevel As Integer = 0
    ''' <summary>
    ''' Declared WithEvents so that scanned packets reach m_objKeyboardInstance_OnPacketRecieved. It
    ''' is only opened when the constructor finds device comms.
    ''' </summary>
    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance

    Private Sub frmPLUSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' At the sales group level the keyboard's first user key is blank. The PLU level sets it
        ' to "ESC".
        InputKeyboard1.UserKey1 = ""
    End Sub

    Public Enum eSelectMode
        eSalesGroup = 0
        ePlu = 1
        eStockQty = 2
    End Enum

    Public Property SearchByPluNumber() As Boolean
        Get
            Return m_bSearchByPluNumber
        End Get
        Set(ByVal value As Boolean)
            m_bSearchByPluNumber = value
        End Set
    End Property

    Public ReadOnly Property SelectedPlu() As Long
        Get
            ' This is zero after a cancel or backspace clears the choice. After a successful pick
            ' or scan it holds the PLU number.
            Return m_lPluSelected
        End Get
    End Property

    Public Property SalesGroupOnly() As Boolean
        Get
            Return m_bSalesGroupOnly
        End Get
        Set(ByVal value As Boolean)
            m_bSalesGroupOnly = value
        End Set
    End Property

    Private m_eSelectMode As eSelectMode = eSelectMode.eSalesGroup
    Private m_lPluSelected As Long = 0

    Public Property SelectMode() As eSelectMode
        Get
            Return m_eSelectMode
        End Get
        Set(ByVal value As eSelectMode)
            ' Setting the mode always rebuilds the list, even if the mode is unchanged. Only
            ' eSalesGroup and ePlu load anything. Assigning eStockQty here would only record the
            ' mode, which is why DisplayStockQty writes the field instead.
            m_eSelectMode = value
            Select Case m_eSelectMode
                Case eSelectMode.eSalesGroup
                    RoundedListview1.SearchCol = 2
                    With New cSalesGroups
                        RoundedListview1.ShowHeaders = True
                        .InitListView(RoundedListview1, cUsrTxt.Txt("<ALL GROUPS>"), False)
                        InputKeyboard1.UserKey1 = ""
                    End With
                Case eSelectMode.ePlu
                    With New cPlu
                        RoundedListview1.ShowHeaders = True
                        ' The PLU list is filtered by m_iSalesGroup and uses the price level given
                        ' to the constructor, so SalesGroup must be set before this mode is
                        ' chosen. OnSelect does that in order.
                        .InitListView(RoundedListview1, m_iSalesGroup, m_bSearchByPluNumber, True, m_iCurrentPriceLevel)
                        InputKeyboard1.UserKey1 = "ESC"
                        ' When searching by PLU number the search uses column 1, otherwise column
                        ' 2, the same column the group list uses.
                        If m_bSearchByPluNumber = True Then
                            RoundedListview1.SearchCol = 1
                        Else
                            RoundedListview1.SearchCol = 2
                        End If
                    End With
            End Select
        End Set
    End Property

    Public Property SalesGroup() As Integer
        Get
            Return m_iSalesGroup
        End Get
        Set(ByVal value As Integer)
            m_iSalesGroup = value
        End Set
    End Property


    ''' <summary>
    ''' Cancel steps back one level. From the stock view with SalesGroupOnly False it returns to the
    ''' same group's PLU list; with it True it returns to the group list. From the PLU level with
    ''' SalesGroupOnly True, the group list is rebuilt and then the form closes.
    ''' </summary>
    Private Sub OnCancel()
        Select Case m_eSelectMode
            Case eSelectMode.eSalesGroup
                CloseTheForm(Windows.Forms.DialogResult.Cancel)
            Case eSelectMode.ePlu
                ' Clearing the PLU here means SelectedPlu reports no choice once the form closes
                ' from this level.
                m_lPluSelected = 0
                SelectMode = eSelectMode.eSalesGroup
                If m_bSalesGroupOnly = True Then
                    CloseTheForm(Windows.Forms.DialogResult.Cancel)
                End If
            Case eSelectMode.eStockQty
                m_lPluSelected = 0
                If m_bSalesGroupOnly = True Then
                    SelectMode = eSelectMode.eSalesGroup
                Else
                    SelectMode = eSelectMode.ePlu
                End If
        End Select
    End Sub

    Private Sub CloseTheForm(ByVal objResult As System.Windows.Forms.DialogResult)
        ' The wedge instance opened in the constructor is closed before the form, and both
        ' cancel-close paths come through here.
        cKeyboardInput.CloseInstance(m_objKeyboardInstance)
        Me.CloseForm(objResult)
    End Sub

    Private Sub frmPLUSearch_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmPLUSearch_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' OnSelect does nothing when no row is selected or when the stock view is showing. A group
    ''' row's ItemData becomes the sales group, while a PLU row with ItemData of zero or less is
    ''' ignored.
    ''' </summary>
    Private Sub OnSelect()
        Dim rlvItem As RoundedListview.RoundedListViewItem
        rlvItem = RoundedListview1.SelectedItem
        If rlvItem Is Nothing = False Then
            Select Case m_eSelectMode
                Case eSelectMode.eSalesGroup
                    SalesGroup = rlvItem.ItemData
                    SelectMode = eSelectMode.ePlu
                Case eSelectMode.ePlu
                    m_lPluSelected = rlvItem.ItemData
                    If m_lPluSelected > 0 Then
                        DisplayStockQty()
                    End If
            End Select
        End If
    End Sub

    Private Sub DisplayStockQty()
        ' The field is set rather than SelectMode, so the setter does not reload the PLU list over
        ' the stock rows.
        m_eSelectMode = eSelectMode.eStockQty
        RoundedListview1.ClearItems()
        RoundedListview1.NoRecordsText = String.Empty
        Dim ws As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, _
                                        gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objErr As cGetPluStockLevelsResult = ws.GetPluStockLevels(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, m_lPluSelected)
        ws.Dispose()
        ' On an error the service's message becomes the empty-list text, and no columns or rows
        ' are added.
        If objErr.m_eErrorCode = eNumErrorStatus.Error Then
            RoundedListview1.NoRecordsText = objErr.m_szError
        Else
            ' This text shows when the call succeeds but no breakdown rows come back.
            RoundedListview1.NoRecordsText = cUsrTxt.Txt("No Stock For This Item")
            RoundedListview1.ClearCols()
            ' Six columns are added to match the six SetItem indexes filled per row below.
            RoundedListview1.AddCol(1, 1, 200, StringAlignment.Near, cUsrTxt.Txt("Location"))
            RoundedListview1.AddCol(2, 1, 200, StringAlignment.Near, cUsrTxt.Txt("Plu"))
            RoundedListview1.AddCol(3, 1, 200, StringAlignment.Near, cUsrTxt.Txt("Product"))
            RoundedListview1.AddCol(4, 1, 70, StringAlignment.Far, cUsrTxt.Txt("Size"))
            RoundedListview1.AddCol(5, 1, 120, StringAlignment.Near, cUsrTxt.Txt("Unit"))
            RoundedListview1.AddCol(6, 1, 70, StringAlignment.Near, cUsrTxt.Txt("Quantity"))
            RoundedListview1.ShowHeaders = True

            RoundedListview1.ClearItems()
            ' A missing record array or a missing breakdown array adds no rows, so the "No Stock
            ' For This Item" text is shown.
            If objErr.m_arrRecs Is Nothing = False Then
                Dim objRec As cPluStockResult
                For Each objRec In objErr.m_arrRecs
                    Dim iCount As Integer = 0
                    If objRec.m_arrStockBreakDown Is Nothing = False Then
                        Dim objBreakDown As cPluStockLevelBreakDown
                        For Each objBreakDown In objRec.m_arrStockBreakDown
                            Dim objItem As New RoundedListview.RoundedListViewItem
                            ' Location and PLU text appear only on a record's first breakdown row.
                            ' For example, a record with three breakdowns gives three rows, where
                            ' rows two and three leave columns 1 and 2 blank.
                            If iCount = 0 Then
                                objItem.SetItem(1, 1, objRec.m_szLocationDesc)
                                objItem.SetItem(2, 1, objRec.m_szPluDesc)
                            Else
                                objItem.SetItem(1, 1, String.Empty)
                                objItem.SetItem(2, 1, String.Empty)
                            End If
                            objItem.SetItem(3, 1, objBreakDown.m_szProdDesc)
                            objItem.SetItem(4, 1, objBreakDown.m_dSKSize)
                            objItem.SetItem(5, 1, objBreakDown.m_szSKUnit)
                            objItem.SetItem(6, 1, objBreakDown.m_dQty)
                            RoundedListview1.AddItem(objItem)
                            iCount += 1
                        Next
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        ' Backspace at the PLU level returns to the group list. At the other levels it does
        ' nothing, and other keys are not acted on here.
        If e.ButtonKey.m_eKeyType = CustomControl.OnScreenKeyboard.eKeyTypes.ETBackSpace Then
            Select Case m_eSelectMode
                Case eSelectMode.ePlu
                    m_lPluSelected = 0
                    SelectMode = eSelectMode.eSalesGroup
            End Select
            Exit Sub
        End If
    End Sub

    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        OnSelect()
    End Sub


    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        OnSelect()
    End Sub

    Public Sub New(ByVal iCurrentPriceLevel As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()
        ' The popup is 40 pixels narrower than the screen. m_iCurrentPriceLevel is stored for
        ' later PLU list loads.
        Me.Width = gblOptions.ScreenRect.Width - 40
        Title = cUsrTxt.Txt("Check Stock Balance")
        m_iCurrentPriceLevel = iCurrentPriceLevel
        InputKeyboard1.FocusControl = (RoundedListview1)
        ' Beep settings come from the terminal's flags only when a terminal record exists;
        ' otherwise the controls keep their defaults.
        If gblOptions.cThisECR Is Nothing = False Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepsDisabled)
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepsDisabled)
        End If
        RoundedListview1.ItemPadding = 10
        RoundedListview1.UseFilteredSearch = True
        If cKeyboardInput.HasAnyDeviceComms() = True Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, False)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim bDone As Boolean = False
        ' An opened wedge instance sees each message first. If it reports the message handled, the
        ' base form never gets it.
        If m_objKeyboardInstance Is Nothing = False AndAlso m_objKeyboardInstance.InstanceOpened = True Then
            bDone = m_objKeyboardInstance.WndProc(m)
        End If
        If bDone = True Then
        Else
            Try
                MyBase.WndProc(m)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub m_objKeyboardInstance_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Typed characters are marked handled so the form does not act on them, and they go to the
        ' wedge's buffer instead.
        e.Handled = True
        If m_objKeyboardInstance Is Nothing = False Then
            m_objKeyboardInstance.AddData(e)
        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

    Private Sub m_objKeyboardInstance_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        ' The first non-empty track, tried in the order 1, 2, 3, becomes the scanned text. Only
        ' barcode reader scans are acted on.
        Me.ResetActivity()
        Dim sCardNumber As String = String.Empty
        If sCardNumber.Length = 0 Then If e.TrackData(cKeyboardWedge.eTrackType.Track1).Length > 0 Then sCardNumber = e.TrackData(cKeyboardWedge.eTrackType.Track1)
        If sCardNumber.Length = 0 Then If e.TrackData(cKeyboardWedge.eTrackType.Track2).Length > 0 Then sCardNumber = e.TrackData(cKeyboardWedge.eTrackType.Track2)
        If sCardNumber.Length = 0 Then If e.TrackData(cKeyboardWedge.eTrackType.Track3).Length > 0 Then sCardNumber = e.TrackData(cKeyboardWedge.eTrackType.Track3)
        If e.SwipeType = cKeyboardWedge.ReaderTypes.BarCodeReader Then
            'find a plu that matches the barcode
            Dim cBarcodes As New cBarcodes
            Dim cPlus As New cPlu
            Dim lPluNo As Long = 0
            ' The barcode cache is tried first. If no barcode matches, the scanned text itself is
            ' read as a PLU number.
            Dim cBarcodeRec As cBarcodeRec = cBarcodes.FindCache(sCardNumber)
            If cBarcodeRec Is Nothing = False Then lPluNo = cBarcodeRec.m_lPluNo
            If lPluNo = 0 Then
                ' Text that is not a number leaves lPluNo at zero, so nothing is looked up.
                Try
                    lPluNo = CLng(sCardNumber)
                Catch
                End Try
            End If
            Dim cPluRec As cPluRec = Nothing
            If lPluNo > 0 Then cPluRec = cPlus.FindCache(lPluNo)
            ' An unknown PLU is ignored and the current view stays. A match switches to the stock
            ' view from any level, for example a scan of "1234" with no barcode entry shows stock
            ' for PLU 1234 if it is cached.
            If cPluRec Is Nothing = False Then
                'ok found it - use this
                Me.m_lPluSelected = cPluRec.m_lPluNo
                DisplayStockQty()
            End If
        End If
    End Sub
End Class
