' A popup that lets the user pick a sales group, then a PLU within it, and print labels for the
' chosen PLU. The list is filled only when SelectMode is assigned, and the constructor does not
' assign it, so the caller sets SalesGroup, SearchByPluNumber and then SelectMode. Choosing a
' group switches to PLU mode, and cancel or the ESC user key steps back to groups. The print
' button asks for a quantity and calls PrintPlu, which builds one print document and sends it to
' the printer.
Imports EposDatabase

Public Class frmPrintLabels
    Inherits frmPopupBase

    Private m_iSalesGroup As Integer = 0
    Private m_bSalesGroupOnly As Boolean = False
    Private m_bSearchByPluNumber As Boolean = False
    ''' <summary>
    ''' Supplied by the constructor and read for the price level, the printer number, the header
    ''' text and the per-label flags, so it must not be Nothing before PLU mode is entered or a
    ''' label is printed.
    ''' </summary>
    Private m_objFlags As FunctionFlags.cPrintLabels
    Public Property SearchByPluNumber() As Boolean
        Get
            Return m_bSearchByPluNumber
        End Get
        Set(ByVal Value As Boolean)
            m_bSearchByPluNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by OnSelect or the print button in PLU mode, and reset to 0 whenever the form steps back
    ''' to the sales group list.
    ''' </summary>
    Private m_lPluSelected As Long = 0
    Public ReadOnly Property SelectedPlu() As Long
        Get
            Return (m_lPluSelected)
        End Get
    End Property

    ''' <summary>
    ''' When True, cancelling from the PLU list closes the form instead of only returning to the
    ''' group list.
    ''' </summary>
    Public Property SalesGroupOnly() As Boolean
        Get
            Return m_bSalesGroupOnly
        End Get
        Set(ByVal value As Boolean)
            m_bSalesGroupOnly = value
        End Set
    End Property

    Private Sub frmPLUSearch_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The user key starts blank, because it only has a job in PLU mode.
        InputKeyboard1.UserKey1 = ""
    End Sub

    'Read by parent form to find out what's being selected
    Public Enum eSelectMode
        eSalesGroup
        ePlu
    End Enum

    Private m_eSelectMode As eSelectMode = eSelectMode.eSalesGroup
    ''' <summary>
    ''' Assigning this property reloads the list, even when the mode is unchanged, so it is also how
    ''' the list gets refreshed.
    ''' </summary>
    Public Property SelectMode() As eSelectMode
        Get
            Return m_eSelectMode
        End Get
        Set(ByVal Value As eSelectMode)
            m_eSelectMode = Value

            Select Case m_eSelectMode
                Case eSelectMode.eSalesGroup
                    WantPrintButton = False
                    ' The group list is searched on column 2.
                    RoundedListview1.SearchCol = 2
                    Dim cSalesGroups As New EposDatabase.cSalesGroups()
                    ' The third argument decides whether the list also offers an "<ALL GROUPS>"
                    ' entry.
                    cSalesGroups.InitListView(RoundedListview1, cUsrTxt.Txt("<ALL GROUPS>"), False)
                    InputKeyboard1.UserKey1 = ""

                Case eSelectMode.ePlu
                    WantPrintButton = True
                    Dim cPlus As New cPlu()
                    ' Reads m_iSalesGroup and m_bSearchByPluNumber at this moment, so SalesGroup
                    ' and SearchByPluNumber must be set before the mode is switched to ePlu.
                    cPlus.InitListView(RoundedListview1, m_iSalesGroup, m_bSearchByPluNumber, True, m_objFlags.m_lPriceLevel)
                    ' Labels user key 1 as ESC. InputKeyboard1_OnButton turns that key into a step
                    ' back to the group list.
                    InputKeyboard1.UserKey1 = "ESC"

                    ' Searching by PLU number uses column 1; otherwise the list searches on column
                    ' 2, the same column as in group mode.
                    If m_bSearchByPluNumber = True Then
                        RoundedListview1.SearchCol = 1
                    Else
                        RoundedListview1.SearchCol = 2
                    End If

            End Select
        End Set
    End Property

    'Show sales group to filter it by 
    Public Property SalesGroup() As Integer
        Get
            Return m_iSalesGroup
        End Get
        Set(ByVal Value As Integer)
            m_iSalesGroup = Value
        End Set
    End Property


    ''' <summary>
    ''' In PLU mode, cancel first clears the selection and reloads the group list. The form also
    ''' closes when SalesGroupOnly is set. In group mode, cancel always closes with
    ''' DialogResult.Cancel.
    ''' </summary>
    Private Sub OnCancel()
        If SelectMode = eSelectMode.ePlu Then
            m_lPluSelected = 0
            SelectMode = eSelectMode.eSalesGroup
            If m_bSalesGroupOnly Then
                CloseForm(DialogResult.Cancel)
            End If
        Else
            CloseForm(DialogResult.Cancel)
        End If
    End Sub

    Private Sub frmPLUSearch_OnCancelPressed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmPLUSearch_OnOKPressed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Shared by the OK button, the Enter key, double-click and the list's own OK. With nothing
    ''' selected it does nothing.
    ''' </summary>
    Private Sub OnSelect()
        Dim rItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem()
        If rItem IsNot Nothing Then

            Select Case SelectMode
                Case eSelectMode.eSalesGroup
                    ' The group must be stored before the mode changes, because the SelectMode
                    ' setter reads m_iSalesGroup to fill the PLU list.
                    SalesGroup = CInt(rItem.ItemData)
                    SelectMode = eSelectMode.ePlu

                Case eSelectMode.ePlu
                    ' Only records the PLU. This method does not close the form, and the caller
                    ' reads the choice through SelectedPlu.
                    m_lPluSelected = CLng(rItem.ItemData)

            End Select

        End If
    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        ' Only user key 1 is handled here. It steps back from PLU to group mode without closing
        ' the form, even when SalesGroupOnly is set, which is where it differs from OnCancel.
        If e.ButtonKey.m_eKeyType = CustomControl.OnScreenKeyboard.eKeyTypes.eUserDefined1 _
             Then
            Select Case m_eSelectMode
                Case frmPrintLabels.eSelectMode.ePlu
                    m_lPluSelected = 0
                    SelectMode = eSelectMode.eSalesGroup

            End Select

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
    ''' <summary>
    ''' iCurrentPriceLevel is not stored. The price level comes from objFlags.m_lPriceLevel instead.
    ''' </summary>
    Public Sub New(ByVal iCurrentPriceLevel As Integer, ByVal objFlags As FunctionFlags.cPrintLabels)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Title = cUsrTxt.Txt("Print Labels")
        m_objFlags = objFlags
        InputKeyboard1.FocusControl = RoundedListview1
        ' Beep settings follow the current terminal's DisableBeep flag, and are left at their
        ' defaults when no terminal record is loaded.
        If gblOptions.cThisECR IsNot Nothing Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableBeep)
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableBeep)
        End If

        RoundedListview1.ItemPadding = 10
        RoundedListview1.UseFilteredSearch = True

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Maps a barcode string to a print symbology: 13 characters with a valid GTIN check gives
    ''' EAN13, 8 characters with a valid check gives EAN8, and anything else gives NONE. For
    ''' example, a 12-digit code or a plain PLU number like "123" prints as type NONE.
    ''' </summary>
    Private Function GetBarCodeType(ByVal szBarcode As String) As cPrintDocument.eBarcodePrintType2
        Dim eType As cPrintDocument.eBarcodePrintType2 = cPrintDocument.eBarcodePrintType2.NONE

        If szBarcode.Length = 13 AndAlso cUtilities.IsValidGtin(szBarcode) Then
            eType = cPrintDocument.eBarcodePrintType2.EAN13
        End If

        If szBarcode.Length = 8 AndAlso cUtilities.IsValidGtin(szBarcode) Then
            eType = cPrintDocument.eBarcodePrintType2.EAN8
        End If

        Return (eType)

    End Function

    ''' <summary>
    ''' Builds a single document holding iQty copies of a label for every distinct barcode of the
    ''' PLU, then prints it once. An unknown PLU number prints nothing and shows no error.
    ''' </summary>
    Private Sub PrintPlu(ByVal lPluNo As Long, ByVal iQty As Integer)
        ' A quantity below 1, such as 0 from the entry dialog, still prints one copy.
        If iQty < 1 Then
            iQty = 1
        End If
        Dim cDoc As cPrintDocument
        Dim cLine As cPrintDocLine
        Dim cPlu As New cPlu()
        Dim pRec As cPluRec
        Dim pPriceRec As cPluPricesRec
        Dim cPluPrices As New cPluPrices()
        Dim moneyValue As Double = 0
        Dim cSettings As cGlobalSettings = New cGlobalSettings()
        Dim settings As cGlobalSettings.cCurrencySettings

        pRec = cPlu.FindCache(lPluNo)
        If pRec IsNot Nothing Then

            pPriceRec = cPluPrices.FindCache(pRec.m_lPluNo, m_objFlags.m_lPriceLevel, False)
            If pPriceRec IsNot Nothing Then
                ' With no price record at this price level, the label shows a price of 0.
                moneyValue = pPriceRec.Price(1)
            End If

            cDoc = New cPrintDocument()
            cDoc.DocDesc = "PluLabel"
            cDoc.SendLogo = False
            cDoc.IsLabelPrinter = False
            cDoc.PrinterNo = m_objFlags.m_lPrinterNo
            cDoc.InitPrinter = True

            'Get barcodes
            Dim cBarcodes As New EposDatabase.cBarcodes()
            ' The SortedList drops duplicate and empty barcodes and orders the rest by their
            ' string value.
            Dim cList As SortedList = New SortedList()
            If cBarcodes.Open("Select * From Barcodes Where PluNo=" & pRec.m_lPluNo, True) Then

                Do While cBarcodes.EOF = False
                    If cBarcodes.StringValue("BarCode").Length > 0 AndAlso cList.ContainsKey(cBarcodes.StringValue("BarCode")) = False Then
                        cList.Add(cBarcodes.StringValue("BarCode"), cBarcodes.StringValue("BarCode"))
                    End If
                    cBarcodes.MoveNext()
                Loop
            End If
            cBarcodes.Close()

            If cList.Count = 0 Then
                ' The fallback key is a Long PLU number rather than a string. CStr later turns it
                ' into the text that gets printed.
                cList.Add(pRec.m_lPluNo, pRec.m_lPluNo)      'If it's got no barcodes use the internal code
            End If


            Dim szBarcode As String
            ' Captured once, so every label in the batch carries the same "Made@" time.
            Dim dtNow As DateTime = DateTime.Now()
            ' Copies form the outer loop and barcodes the inner one. With iQty 3 and barcodes A
            ' and B, the labels come out A, B, A, B, A, B.
            For i As Integer = 1 To iQty
                For Each pEntry As DictionaryEntry In cList
                    szBarcode = CStr(pEntry.Value)
                    Dim eType As cPrintDocument.eBarcodePrintType2 = Me.GetBarCodeType(szBarcode)

                    ' The header line is only added when header text is configured.
                    ' HeaderInReverse controls whether it prints in reverse.
                    If m_objFlags.m_szLabelHeaderText.Length > 0 Then
                        cLine = New cPrintDocLine
                        cLine.AddPLULabelText(m_objFlags.m_szLabelHeaderText, m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.Flag2), False, cPrintDocLine.enumJustify.eCentre, m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.HeaderInReverse))
                        cDoc.AddLine = cLine
                    End If

                    settings = cSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.EGST_CURRENCY)
                    Dim descriptionText As String = String.Empty
                    Dim displaySettingsEnabled As Boolean = True
                    ' When both Description and Price are off, the description/price line is left
                    ' out entirely. With only Price on, it is printed with an empty description.
                    If (m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.Description) = False AndAlso m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.Price) = False) Then
                        displaySettingsEnabled = False
                    End If

                    If displaySettingsEnabled Then
                        If m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.Description) Then
                            descriptionText = pRec.Description
                        End If

                        cLine = New cPrintDocLine
                        cLine.AddPLULabel(descriptionText, moneyValue, settings.CurrencySymbolFormatted, m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.Price), m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.BarcodeNumber), m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.InReverse))
                        cDoc.AddLine = cLine
                    End If

                    Dim bc_height As Integer = 30
                    Dim print_modulewidth As Integer = 2
                    ' Codes of 7 or more characters print with module width 1, and shorter ones
                    ' with width 2. For example, PLU "123" gets width 2 and an EAN-13 gets width
                    ' 1.
                    If szBarcode.Length >= 7 Then
                        print_modulewidth = 1
                    End If
                    cLine = New cPrintDocLine
                    cLine.AddPLULabelBarcode(szBarcode, eType, bc_height, print_modulewidth)
                    cDoc.AddLine = cLine

                    'Timestamp
                    If m_objFlags.GetFlag(FunctionFlags.cPrintLabels.Flags.EatWithin) Then
                        Dim szTimeStamp As String = cUsrTxt.Txt("Made@") & " " & cUtilities.FormatTime(dtNow, False)
                        cLine = New cPrintDocLine()
                        cLine.AddPLULabelText(szTimeStamp, False, False, cPrintDocLine.enumJustify.eLeft, False)
                        cDoc.AddLine = cLine
                    End If

                    ' Ends each label here, so every barcode in every copy starts on a fresh
                    ' label.
                    cDoc.RollToNextLabel()

                Next
            Next

            ' Printing happens only after all labels are added. A failure shows the document's
            ' LastError to the user.
            If cDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR) = False Then
                ShowError("Print Error", cDoc.LastError)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The print button only acts in PLU mode with a row selected. The selection is recorded even
    ''' if the quantity dialog is cancelled.
    ''' </summary>
    Private Sub frmPrintLabels_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnPrintButtonPressed
        Dim rItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem()
        If rItem IsNot Nothing Then
            Select Case SelectMode
                Case eSelectMode.ePlu
                    m_lPluSelected = CLng(rItem.ItemData)
                    Dim m_cEntry As New frmEntry("Enter Qty", cMagCardConfig.eNumCardTypes.eNone, 3, False, False, String.Empty)
                    m_cEntry.ShowDialog(Me)
                    ' Only an OK result prints, and the value passed is whatever integer the entry
                    ' form returns.
                    If m_cEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                        PrintPlu(m_lPluSelected, m_cEntry.ReturnInt)
                    End If
                    m_cEntry.Dispose()
                    m_cEntry = Nothing
            End Select
        End If
    End Sub

End Class
