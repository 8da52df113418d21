''' <summary>
''' A popup dialog lets the user pick an entry from a rounded list view, or tick several entries in
''' toggle mode. When there are few entries, it can replace the list with a row or grid of keypad
''' buttons. Callers set up columns and items through the pass-through members and then call
''' SetDisplayType. That call sets the m_bUsingButtons flag, and SelectedItem uses the flag to
''' decide whether the choice comes from the list or from the pressed key. OK, a double-click on an
''' item or a keypad press closes the form with OK, while cancel closes it with Cancel. Per-row
''' buttons in the list are re-raised to the owner as OnRowButton.
''' </summary>
Public Class frmListSelection
    Inherits frmPopupBase

    ''' <summary>
    ''' The sender passed on is the list view, not this form, because the list's OnButton arguments
    ''' are forwarded unchanged.
    ''' </summary>
    Public Event OnRowButton(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs)

    ''' <summary>
    ''' Only SetDisplayType sets this. When True, keypad presses are acted on and SelectedItem reads
    ''' m_objButtonSelectedItem instead of the list selection.
    ''' </summary>
    Dim m_bUsingButtons As Boolean = False

    ''' <summary>
    ''' Filled from the pressed key's item data in KeyPadControl1_OnButton and read back by
    ''' SelectedItem.
    ''' </summary>
    Dim m_objButtonSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing

    ''' <summary>
    ''' Read in the Load handler, so it must be set before the form is shown to stop the list
    ''' keeping its first item selected.
    ''' </summary>
    Private m_bDontSelectFirstItem As Boolean
    ''' <summary>
    ''' These AddCol overloads always place the column on row 1, and all but the alignment overload
    ''' use Near alignment.
    ''' </summary>
    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, StringAlignment.Near, szHeaderText)
    End Sub


    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal colTYpe As CustomControl.RoundedListview.eColType)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, StringAlignment.Near, szHeaderText, colTYpe)
    End Sub


    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, eAlign, szHeaderText)
    End Sub

    ''' <summary>
    ''' Unlike AddCol, this lets the caller choose the row, for list items laid out over more than
    ''' one row.
    ''' </summary>
    Public Sub AddCol2(ByVal iColNo As Integer, ByVal iRowNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        RoundedListview1.AddCol(iColNo, iRowNo, szWidthChars, eAlign, szHeaderText)
    End Sub


    Public Sub AutoSetColWidths()
        RoundedListview1.AutoSetColWidths()
    End Sub

    Public Property DontSelectFirstItem As Boolean
        Set(value As Boolean)
            m_bDontSelectFirstItem = value
        End Set
        Get
            Return m_bDontSelectFirstItem
        End Get
    End Property

    Public Sub AddItem(ByVal exItem As CustomControl.RoundedListview.RoundedListViewItem)
        RoundedListview1.AddItem(exItem)
    End Sub


    Public Sub ItemPadding(ByVal iPad As Integer)
        RoundedListview1.ItemPadding = iPad
    End Sub


    Public Property NoRecordsText() As String
        Set(ByVal value As String)
            RoundedListview1.NoRecordsText = value
        End Set

        Get
            Return RoundedListview1.NoRecordsText
        End Get

    End Property
    Public Property ShowOkCancelKeys() As Boolean
        Set(ByVal value As Boolean)
            RoundedListview1.ShowOkCancelKeys = value
        End Set

        Get
            Return RoundedListview1.ShowOkCancelKeys
        End Get

    End Property

    Public Property DisableDoubleClick() As Boolean
        Set(ByVal value As Boolean)
            RoundedListview1.DisableDoubleClick = value
        End Set

        Get
            Return RoundedListview1.DisableDoubleClick
        End Get

    End Property

    Public Property ShowHeaders() As Boolean
        Set(ByVal value As Boolean)
            RoundedListview1.ShowHeaders = value
        End Set

        Get
            Return RoundedListview1.ShowHeaders
        End Get

    End Property
    Public Sub AddFooter(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        RoundedListview1.AddFooterItem(objItem)
    End Sub


    Public Property ShowFooters() As Boolean
        Set(ByVal value As Boolean)
            RoundedListview1.ShowFooters = value
        End Set
        Get
            Return RoundedListview1.ShowFooters
        End Get

    End Property
    ''' <summary>
    ''' Call this after all items are added, because it compares ItemsCount with
    ''' iMinEntrysForButtons. For example, a threshold of 5 with 4 items gives buttons, but 6 items
    ''' keep the list. With no items, a threshold of zero still takes the button path.
    ''' </summary>
    Public Sub SetDisplayType(ByVal iMinEntrysForButtons As Integer, ByVal bWantCancel As Boolean, ByVal iItemToShow As Integer, Optional ByVal iMaxButtonCols As Integer = 0)
        If RoundedListview1.ItemsCount <= iMinEntrysForButtons Then
            RoundedListview1.Visible = False

            ' The ECR flag decides between the terminal's own button theme and the global default.
            ' With no ECR record, the beep setting is left as it was.
            If gblOptions.cThisECR IsNot Nothing Then
                If gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.eECR_USE_DEFAULT_THEMES) Then
                    KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                Else
                    KeyPadControl1.ButtonTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
                End If
                KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eDISABLE_BEEP)
            Else
                KeyPadControl1.ButtonTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
            End If
            KeyPadControl1.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
            KeyPadControl1.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
            KeyPadControl1.FontSize = GetDefaultFontSize()
            KeyPadControl1.ForeColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
            ' In the single-row branch this column count stays unchanged, so items with empty
            ' display text leave spare columns with no key at the end.
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = RoundedListview1.ItemsCount
            KeyPadControl1.ResetButtons()
            Dim iBtn As Integer = 1
            ' Grid layout: a first pass counts how many rows the non-empty items need, and a
            ' second pass places the keys using the same stepping.
            If iMaxButtonCols > 0 Then

                Dim iRow As Integer = 1
                Dim iCol As Integer = 0
                Dim iBtns As New ArrayList
                Dim iObj As CustomControl.RoundedListview.RoundedListViewItem
                For Each iObj In RoundedListview1.GetItems
                    ' The text comes from column iItemToShow on row 1 of the item. Empty text
                    ' means the item gets no key and cannot be chosen in button mode.
                    Dim sText As String = iObj.Item(iItemToShow, 1)
                    If sText.Length > 0 Then
                        ' iCol starts at 0, so the first item lands in column 1. For example, 7
                        ' items with at most 3 columns step through rows 1 and 2 fully and end at
                        ' row 3, column 1, giving iRow = 3.
                        If iCol >= iMaxButtonCols Then
                            iRow = iRow + 1
                            iCol = 1
                        Else
                            iCol = iCol + 1
                        End If
                        iBtns.Add(iObj)
                    End If
                Next

                ' If everything fits in one row, the column count shrinks to the key count so the
                ' keys share the full width.
                If iBtns.Count <= iMaxButtonCols Then
                    KeyPadControl1.Cols = iBtns.Count
                    KeyPadControl1.Rows = 1
                Else
                    KeyPadControl1.Cols = iMaxButtonCols
                    KeyPadControl1.Rows = iRow
                End If
                ' The keypad's current height is taken as the height of one row and multiplied by
                ' the row count.
                Dim iTheight As Integer = KeyPadControl1.Height
                KeyPadControl1.Height = iTheight * KeyPadControl1.Rows

                ' The stepping restarts here and wraps at KeyPadControl1.Cols, which now equals
                ' either iMaxButtonCols or the key count.
                iRow = 1
                iCol = 0
                Dim i1 As Integer
                For i1 = 0 To iBtns.Count - 1
                    Dim sText As String
                    iObj = iBtns(i1)
                    sText = iObj.Item(iItemToShow, 1)
                    If iCol >= KeyPadControl1.Cols Then
                        iRow = iRow + 1
                        iCol = 1
                    Else
                        iCol = iCol + 1
                    End If
                    Dim w As Integer = 1
                    Dim iOff As Integer
                    ' The last key is widened to fill the rest of its row. In the 7-item, 3-column
                    ' example it sits at column 1, so iOff = 2 and w = 3, and it spans the whole
                    ' bottom row.
                    If i1 = iBtns.Count - 1 Then
                        iOff = KeyPadControl1.Cols - iCol
                        If iOff > 0 Then
                            w = iOff + 1
                        End If
                    End If

                    ' The list item is passed to the key as its data, which the OnButton handler
                    ' reads back from e.ItemData to make the selection.
                    KeyPadControl1.InitKey(iCol, iRow, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.eNone, sText, Nothing, CustomControl.Theme.ImagePosition.ImageAbove, False, w, String.Empty, iObj, 0)

                Next
            Else
                ' Single-row layout: keys are numbered in order from 1, and items with empty text
                ' are skipped without leaving a gap in the numbering.
                Dim iObj As CustomControl.RoundedListview.RoundedListViewItem
                For Each iObj In RoundedListview1.GetItems
                    Dim sText As String = iObj.Item(iItemToShow, 1)
                    If sText.Length > 0 Then
                        KeyPadControl1.InitKey(iBtn, 1, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.eNone, sText, Nothing, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, iObj, 0)
                        iBtn = iBtn + 1
                    End If
                Next
            End If
            ' Small devices fill the screen less fixed margins, while all other device modes use a
            ' fixed dialog size. The keypad is then centred with a 20-pixel margin on each side.
            If gblOptions.eDeviceMode <> enumDeviceMode.eSmallDevice Then
                Me.Size = New Size(487, 334)
            Else
                Me.Size = New Size(gblOptions.ScreenRect.Width - 10, gblOptions.ScreenRect.Height - 40)
            End If
            KeyPadControl1.Width = Me.Width - 40
            KeyPadControl1.Left = (Me.Width / 2) - (KeyPadControl1.Width / 2)
            KeyPadControl1.Top = (Me.Height / 2) - (KeyPadControl1.Height / 2)
            KeyPadControl1.Visible = True
            m_bUsingButtons = True

            ' This only turns the exit button on. Passing False leaves the current WantExitButton
            ' value unchanged.
            If bWantCancel Then
                WantExitButton = True
            End If
        Else
            m_bUsingButtons = False
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 both when nothing is selected and when the item data cannot convert to Integer,
    ''' because the conversion error is swallowed. For example, data "12" gives 12 and "abc" gives
    ''' 0, so a real 0 cannot be told apart from no selection.
    ''' </summary>
    Public Function SelectedItemAsInt() As Integer
        Dim iRtn As Integer = 0
        If Not SelectedItem() Is Nothing Then
            Try
                iRtn = SelectedItem()
            Catch ex As Exception

            End Try
        End If
        Return iRtn
    End Function

    ''' <summary>
    ''' Returns the item's ItemData, not the item itself, from whichever source the current display
    ''' mode uses.
    ''' </summary>
    Public Function SelectedItem() As Object
        If m_bUsingButtons Then
            If m_objButtonSelectedItem IsNot Nothing Then
                Return m_objButtonSelectedItem.ItemData
            Else
                Return Nothing
            End If
        Else
            Dim objI As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem()
            If objI IsNot Nothing Then
                Return objI.ItemData
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' This always reads and sets the list directly, so in button mode it does not reflect the key
    ''' that was pressed.
    ''' </summary>
    Public Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem()
        End Get

        Set(value As CustomControl.RoundedListview.RoundedListViewItem)
            RoundedListview1.SelectItemFromItem(value)
        End Set
    End Property

    Public Sub SortCol(ByVal iCol As Integer, ByVal eOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder)
        RoundedListview1.Sort(iCol, eOrder)
    End Sub

    ''' <summary>
    ''' Turning on multi-toggle also disables double-click, so a double-click cannot close the form
    ''' with OK. The toggled rows are then read through SelectedItems.
    ''' </summary>
    Public Sub SetToggleCol(ByVal iCol As Integer, ByVal szToggleOn As String, ByVal szToggleOff As String)
        RoundedListview1.SetToggleCol(iCol, szToggleOn, szToggleOff)
        RoundedListview1.MultiToggleMode = True
        RoundedListview1.DisableDoubleClick = True
    End Sub

    Public ReadOnly Property SelectedItems() As ArrayList
        Get
            Return RoundedListview1.GetSelectedToggledItems
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        ' The dialog closes itself after the global dialog timeout.
        AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

        ' These two default columns use numeric widths of 60 and 600 with empty headers, unlike
        ' the public AddCol wrappers, which take width as a string.
        RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "")
        RoundedListview1.AddCol(2, 1, 600, StringAlignment.Near, "")

        If gblOptions.cThisECR IsNot Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eDISABLE_BEEP)
        End If

        RoundedListview1.ItemPadding = 10

    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        ' A double-click that hits no item is ignored, so OK is only returned with a row under the
        ' pointer.
        If Not e.Item Is Nothing Then
            CloseForm(DialogResult.OK)
        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        CloseForm(DialogResult.OK)

    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' Key presses are ignored in list mode. In button mode, a key with no attached item closes
        ' the form with Cancel rather than OK.
        If m_bUsingButtons Then
            m_objButtonSelectedItem = e.ItemData
            If m_objButtonSelectedItem IsNot Nothing Then
                CloseForm(DialogResult.OK)
                Exit Sub
            End If
            CloseForm(DialogResult.Cancel)
        End If
    End Sub

    ''' <summary>
    ''' Clearing the selection at Load runs after the caller has added items, so it undoes any
    ''' default selection the list made while items were being added.
    ''' </summary>
    Private Sub frmListSelection_Load(sender As Object, e As EventArgs) Handles Me.Load
        If DontSelectFirstItem Then
            RoundedListview1.unselectAll()
        End If
    End Sub
    Public Sub SizeToCols(iColNo As Integer)
        RoundedListview1.SizeToCols(iColNo)
    End Sub

    Private Sub frmListSelection_OnCancelPressed(sender As Object, e As EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnButton(sender As Object, e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnButton
        RaiseEvent OnRowButton(sender, e)
    End Sub
End Class
