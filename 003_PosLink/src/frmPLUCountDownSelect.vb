''' <summary>
''' Popup for choosing stock countdown records to reset, working as a two-level menu. It opens on a
''' main list of three categories; picking one assigns SelectMode, whose setter reloads the list
''' through cPluCountDownGroups for that countdown type. In a category the user toggles rows, and
''' OK, Enter, double-click or the list's OK all run OnSelect, which collects the toggled rows, asks
''' for a yes/no confirmation and closes with OK when the first button is chosen, leaving the rows
''' in CountDownGroupItems for the caller. Cancel or ESC inside a category returns to the main list;
''' only on the main list do they close the form with Cancel.
''' </summary>
Public Class frmPLUCountDownSelect
    Inherits frmPopupBase

    ''' <summary>
    ''' eMain is the category list; the other three values are stored in the main list's ItemData
    ''' and read back by OnSelect as the next mode.
    ''' </summary>
    Public Enum eSelectMode
        eMain = 0
        eCountGroup
        ePlu
        eAdjustment
    End Enum

    Private m_bSearchByPluNumber As Boolean = False
    Private m_iCurrentPriceLevel As Integer = 0
    Private m_bAdvanced As Boolean
    Private m_eSelectMode As eSelectMode = eSelectMode.eMain
    ''' <summary>
    ''' Set from the highlighted row's ItemData in a category and reset to 0 when OnCancel leaves
    ''' one.
    ''' </summary>
    Private m_lCountDownGroup As Long = 0
    ''' <summary>
    ''' Cleared to Nothing at the start of every OnSelect, so it is filled only by a category
    ''' selection; it stays filled if the user declines the confirmation.
    ''' </summary>
    Private m_arrCountDownGroupItems As ArrayList

    ''' <summary>
    ''' Whether the last Select All press turned every row on; the SelectMode setter resets it so
    ''' each list starts with nothing toggled and the key reading "Select All".
    ''' </summary>
    Private m_bToggleVal As Boolean

    Public Property SearchByPluNumber() As Boolean
        Get
            Return m_bSearchByPluNumber
        End Get
        Set(ByVal bValue As Boolean)
            m_bSearchByPluNumber = bValue
        End Set
    End Property

    ''' <summary>
    ''' Runs after the constructor has shown the main list, so the main list starts with both user
    ''' keys blank.
    ''' </summary>
    Private Sub frmPLUSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        InputKeyboard1.UserKey1 = ""
        InputKeyboard1.UserKey2 = ""
    End Sub

    Public Property SelectMode() As eSelectMode
        Get
            Return m_eSelectMode
        End Get
        Set(ByVal eValue As eSelectMode)
            ' Every assignment rebuilds the list, even when the mode is unchanged.
            m_eSelectMode = eValue
            m_bToggleVal = False
            Select Case m_eSelectMode
                Case eSelectMode.eMain

                    ' UserKey1 is not cleared here, so after returning from a category it still
                    ' reads "ESC", and ESC on the main list closes the form.
                    InputKeyboard1.UserKey2 = ""
                    RoundedListview1.ClearCols()
                    RoundedListview1.AddCol(1, 1, 400, StringAlignment.Near, "Type")

                    Dim itm As CustomControl.RoundedListview.RoundedListViewItem

                    RoundedListview1.ClearItems()

                    itm = New CustomControl.RoundedListview.RoundedListViewItem
                    itm.SetItem(1, 1, "Count Down Group")
                    ' OnSelect assigns this value directly as the next mode, so each item's
                    ' ItemData must be a category value of eSelectMode.
                    itm.ItemData = eSelectMode.eCountGroup
                    RoundedListview1.Items.Add(itm)


                    itm = New CustomControl.RoundedListview.RoundedListViewItem
                    itm.SetItem(1, 1, "PLU")
                    itm.ItemData = eSelectMode.ePlu
                    RoundedListview1.Items.Add(itm)

                    itm = New CustomControl.RoundedListview.RoundedListViewItem
                    itm.SetItem(1, 1, "Adjustment")
                    itm.ItemData = eSelectMode.eAdjustment
                    RoundedListview1.Items.Add(itm)


                Case eSelectMode.ePlu
                    ' Column 2 is searched with the filtered search enabled in the constructor.
                    RoundedListview1.SearchCol = 2
                    Dim iQueryCountDownGroup As New EposDatabase.cPluCountDownGroups
                    ' The three category cases differ only in the countdown type passed;
                    ' InitListViewForStockCountDown supplies the columns and rows.
                    iQueryCountDownGroup.InitListViewForStockCountDown(RoundedListview1, EposDatabase.cPluStockRec.eNumCountDownType.ePLUOnly, True)
                    InputKeyboard1.UserKey1 = "ESC"
                    InputKeyboard1.UserKey2 = "Select All"
                Case eSelectMode.eCountGroup
                    RoundedListview1.SearchCol = 2
                    Dim iQueryCountDownGroup As New EposDatabase.cPluCountDownGroups
                    iQueryCountDownGroup.InitListViewForStockCountDown(RoundedListview1, EposDatabase.cPluStockRec.eNumCountDownType.ePLUCountDownGroup, True)
                    InputKeyboard1.UserKey1 = "ESC"
                    InputKeyboard1.UserKey2 = "Select All"

                Case eSelectMode.eAdjustment
                    RoundedListview1.SearchCol = 2
                    Dim iQueryCountDownGroup As New EposDatabase.cPluCountDownGroups
                    iQueryCountDownGroup.InitListViewForStockCountDown(RoundedListview1, EposDatabase.cPluStockRec.eNumCountDownType.eAdjustment, True)
                    InputKeyboard1.UserKey1 = "ESC"
                    InputKeyboard1.UserKey2 = "Select All"

            End Select

        End Set
    End Property

    ''' <summary>
    ''' Shared by the form's and the list's cancel events: any category goes back to the main list
    ''' and clears the chosen group, while the main list closes the form.
    ''' </summary>
    Private Sub OnCancel()
        Select Case m_eSelectMode
            Case eSelectMode.eCountGroup
                m_lCountDownGroup = 0
                SelectMode = eSelectMode.eMain
            Case eSelectMode.ePlu
                m_lCountDownGroup = 0
                SelectMode = eSelectMode.eMain
            Case eSelectMode.eAdjustment
                m_lCountDownGroup = 0
                SelectMode = eSelectMode.eMain
            Case eSelectMode.eMain
                CloseForm(Windows.Forms.DialogResult.Cancel)
        End Select
    End Sub

    Private Sub frmPLUSearch_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        OnCancel()
    End Sub

    Private Sub frmPLUSearch_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        OnSelect()
    End Sub

    ''' <summary>
    ''' Holds the toggled rows after the form closes with OK.
    ''' </summary>
    Public ReadOnly Property CountDownGroupItems() As ArrayList
        Get
            Return m_arrCountDownGroupItems
        End Get
    End Property

    Private Sub OnSelect()

        Dim itm As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        ' Starts as the current mode, so the setter at the end runs only when a main-list pick
        ' changes the mode.
        Dim eNewSelectMode As eSelectMode = m_eSelectMode
        Dim eButtonSelected As eButtonSelected = eButtonSelected.eButton1

        ' Stops rows from an earlier, declined selection from being reported.
        m_arrCountDownGroupItems = Nothing

        ' With no highlighted row nothing happens, even if rows are toggled.
        If Not itm Is Nothing Then

            Select Case m_eSelectMode
                Case eSelectMode.eMain
                    eNewSelectMode = itm.ItemData

                Case eSelectMode.eCountGroup
                    ' The group comes from the highlighted row, while the reported list comes from
                    ' the toggled rows; the two need not match.
                    m_lCountDownGroup = itm.ItemData
                    m_arrCountDownGroupItems = RoundedListview1.GetSelectedToggledItems

                    ' When nothing is toggled no prompt appears and the form stays on the same
                    ' list.
                    If m_arrCountDownGroupItems.Count > 0 Then
                        With New frmMsgBox("Reset", "Reset The Selected Countdown Groups")
                            .initYesNo()
                            ' The confirmation closes by itself after the global dialog timeout.
                            .AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                            .ShowDialog(Me)
                            eButtonSelected = .ButtonSelected
                            .Dispose()
                        End With
                        ' eButton1 counts as yes; any other button leaves the form open on the
                        ' same list.
                        If eButtonSelected = eButtonSelected.eButton1 Then
                            CloseForm(Windows.Forms.DialogResult.OK)
                        End If
                    End If

                Case eSelectMode.eAdjustment
                    m_lCountDownGroup = itm.ItemData
                    m_arrCountDownGroupItems = RoundedListview1.GetSelectedToggledItems

                    If m_arrCountDownGroupItems.Count > 0 Then
                        With New frmMsgBox("Reset", "Reset The Selected Countdown Adjustment")
                            .initYesNo()
                            .AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                            .ShowDialog(Me)
                            eButtonSelected = .ButtonSelected
                            .Dispose()
                        End With
                        If eButtonSelected = eButtonSelected.eButton1 Then
                            CloseForm(Windows.Forms.DialogResult.OK)
                        End If
                    End If


                Case eSelectMode.ePlu
                    m_lCountDownGroup = itm.ItemData
                    m_arrCountDownGroupItems = RoundedListview1.GetSelectedToggledItems
                    If m_arrCountDownGroupItems.Count > 0 Then
                        With New frmMsgBox("Reset", "Reset The Selected PLU Countdowns")
                            .initYesNo()
                            .AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                            .ShowDialog(Me)
                            eButtonSelected = .ButtonSelected
                            .Dispose()
                        End With
                        If eButtonSelected = eButtonSelected.eButton1 Then
                            CloseForm(Windows.Forms.DialogResult.OK)
                        End If
                    End If

            End Select
        End If

        ' For example, on the main list picking "PLU" sets eNewSelectMode to ePlu, and this
        ' assignment loads the PLU countdown list.
        If eNewSelectMode <> m_eSelectMode Then
            SelectMode = eNewSelectMode
        End If

    End Sub

    Private Sub InputKeyboard1_OnButton(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        ' ESC goes back to the main list without clearing m_lCountDownGroup, unlike OnCancel.
        Select Case e.ButtonKey.m_eKeyType
            Case CustomControl.OnScreenKeyboard.eKeyTypes.eESC
                Select Case m_eSelectMode
                    Case eSelectMode.ePlu, eSelectMode.eAdjustment, eSelectMode.eCountGroup
                        SelectMode = eSelectMode.eMain
                    Case Else
                        CloseForm(Windows.Forms.DialogResult.Cancel)
                End Select

            ' Ignored on the main list, where no rows can be toggled.
            Case CustomControl.OnScreenKeyboard.eKeyTypes.eSelectAll
                If m_eSelectMode <> eSelectMode.eMain Then
                    ' The first press toggles every row on, sets the flag to True and relabels the
                    ' key "UnSelect All"; a second press turns them off and restores "Select All".
                    RoundedListview1.ToggleAll(Not m_bToggleVal)
                    m_bToggleVal = Not m_bToggleVal

                    If m_bToggleVal Then
                        InputKeyboard1.UserKey2 = "UnSelect All"
                    Else
                        InputKeyboard1.UserKey2 = "Select All"
                    End If
                End If

        End Select
    End Sub


    ''' <summary>
    ''' Enter on the keyboard acts like OK.
    ''' </summary>
    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButtonEnter
        OnSelect()
    End Sub



    ''' <summary>
    ''' The list's own cancel follows the same back-then-close path as the form's.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        OnCancel()
    End Sub

    ''' <summary>
    ''' Double-clicking confirms the highlighted row like OK.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        OnSelect()
    End Sub

    ''' <summary>
    ''' The price level and advanced flag are only stored here.
    ''' </summary>
    Public Sub New(ByVal iCurrentPriceLevel As Integer, ByVal bAdvanced As Boolean)
        InitializeComponent()
        Title = EposDatabase.cUsrTxt.Txt("Stock Countdown")
        m_iCurrentPriceLevel = iCurrentPriceLevel
        m_bAdvanced = bAdvanced


        ' Keys typed on the on-screen keyboard go to the list, which drives its filtered search.
        InputKeyboard1.FocusControl = RoundedListview1
        ' The beep setting is applied only when a current terminal record is loaded; otherwise the
        ' controls keep their defaults.
        If gblOptions.cThisECR IsNot Nothing Then
            InputKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eDisableBeeps)
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eDisableBeeps)
        End If

        RoundedListview1.ItemPadding = 10
        RoundedListview1.UseFilteredSearch = True
        ' Populates the main list through the setter, so the form always opens on the category
        ' choice.
        SelectMode = eSelectMode.eMain
    End Sub

    ''' <summary>
    ''' The list's OK button confirms the highlighted row like the form's OK.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        OnSelect()
    End Sub

End Class
