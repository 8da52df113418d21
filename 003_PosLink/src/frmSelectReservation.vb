' Shows a popup that lists reservation and booking entries so the user can pick a guest, choose a
' walk-in, ask for more information, or allocate or unallocate a booking. The caller builds the
' form with a table number, a filter flag, a reservation reference and an optional transaction,
' then stages rows with AddItem. ShowDialog then runs ShowList, which copies into the list view
' only the staged rows that pass the current filter. Each way of closing the dialog sets
' m_eReturnMode before it closes, and the caller afterwards reads ReturnMode, SelectedItem or
' SelectedBooking. SetDisplayType can swap the list for one row of keypad buttons, and it counts
' whatever rows the list view holds at the moment it is called.
Imports EposDatabase

Public Class frmSelectReservation
    Inherits frmPopupBase

    ''' <summary>
    ''' Set by SetDisplayType when the keypad replaces the list. It decides whether SelectedItem
    ''' reads the keypad choice or the list view selection, and whether keypad presses are acted on
    ''' at all.
    ''' </summary>
    Private m_bUsingButtons As Boolean = False
    ''' <summary>
    ''' Filled from the pressed key's ItemData in KeyPadControl1_OnButton. SetDisplayType stores
    ''' each list item as the data of its key.
    ''' </summary>
    Private m_objButtonSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing

    ''' <summary>
    ''' Records which action closed the dialog. The cancel paths never set it, so it stays eUnknown
    ''' when the dialog is cancelled.
    ''' </summary>
    Enum eReturnMode
        eUnknown = 0
        eGuestSelected = 1
        eWalkin = 2
        eInfo = 3
        eUnallocateBooking = 4
        eAllocateBooking = 5
    End Enum

    Enum eViewMode
        eCheckIn = 0
        eViewBookings = 1
        eViewWalkins = 2
    End Enum

    Private m_eReturnMode As eReturnMode = eReturnMode.eUnknown
    Private m_eViewMode As eViewMode = eViewMode.eCheckIn

    Private m_bShowWalkinButton As Boolean = True
    ''' <summary>
    ''' Read in OnItemSelChanged: the Unallocate button is only shown for booking rows while this is
    ''' True.
    ''' </summary>
    Private m_bWantUnallocate As Boolean
    Private m_bWantShowAllBookings As Boolean

    Private m_bShowMoreInfo As Boolean = True

    ''' <summary>
    ''' The filter is only turned on in the constructor when a table number above zero is given.
    ''' btnShowAllBookings_Click flips it afterwards.
    ''' </summary>
    Private m_bFiltered As Boolean = False
    Private m_lTableNo As Long = 0
    ''' <summary>
    ''' Holds every staged row. ShowList rebuilds the visible list from this each time, so switching
    ''' the filter on and off never loses rows.
    ''' </summary>
    Private m_arrItems As New ArrayList

    ''' <summary>
    ''' The constructor narrows this to False unless the transaction meets the allocate conditions.
    ''' While it is True, selecting a row shows btnAllocate.
    ''' </summary>
    Private m_bWantAllocate As Boolean = False
    Private m_objTrans As cTransaction = Nothing

    Private m_eResSystem As cInterfaces.cTableResInterface.enumReservationInterface

    ''' <summary>
    ''' Compared against each booking's TableNo in ShowList. The constructor turns Nothing into an
    ''' empty string, so the Length checks below are always safe to call.
    ''' </summary>
    Private m_szTableReservationRef As String = String.Empty

    ''' <summary>
    ''' Only btnAllocate_Click assigns this, so it stays Nothing for every other return mode.
    ''' </summary>
    Private m_objSelectedBooking As cResTableInterface.cCheckStatusInfo

    Public ReadOnly Property SelectedBooking() As cResTableInterface.cCheckStatusInfo
        Get
            Return m_objSelectedBooking
        End Get
    End Property

    Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, StringAlignment.Near, szHeaderText)
    End Sub

    Public Sub SizeToCols(ByVal iResizeCol As Integer)
        RoundedListview1.SizeToCols(iResizeCol)
    End Sub

    Property ShowMoreinfo() As Boolean
        Get
            Return m_bShowMoreInfo
        End Get
        Set(ByVal Value As Boolean)
            If m_bShowMoreInfo <> Value Then
                m_bShowMoreInfo = Value
            End If
        End Set
    End Property

    ReadOnly Property ReturnMode() As eReturnMode
        Get
            Return m_eReturnMode
        End Get
    End Property

    ''' <summary>
    ''' The setter acts only when the value changes. Because the field starts at eCheckIn, setting
    ''' eCheckIn first leaves btnWalkIn as the designer set it. btnMoreInfo is hidden for
    ''' eViewWalkins and no case here shows it again.
    ''' </summary>
    Property ViewMode() As eViewMode
        Set(ByVal value As eViewMode)
            If m_eViewMode <> value Then
                m_eViewMode = value
                Select Case m_eViewMode
                    Case eViewMode.eCheckIn
                        btnWalkIn.Visible = True
                        btnWalkIn.Text = "Walk In"
                    Case eViewMode.eViewBookings
                        btnWalkIn.Visible = False
                    Case eViewMode.eViewWalkins
                        btnWalkIn.Visible = False
                        btnMoreInfo.Visible = False
                End Select
            End If
        End Set
        Get
            Return m_eViewMode
        End Get
    End Property

    ''' <summary>
    ''' Only stages the row. It does not appear until ShowList runs, which ShowDialog does.
    ''' </summary>
    Sub AddItem(ByVal exItem As CustomControl.RoundedListview.RoundedListViewItem)
        m_arrItems.Add(exItem)
    End Sub

    ''' <summary>
    ''' Both overloads rebuild the visible list before the modal loop starts, so rows added after
    ''' construction are shown.
    ''' </summary>
    Overloads Sub ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window)
        ShowList()
        MyBase.ShowDialog(owner)
    End Sub

    Overloads Sub ShowDialog()
        ShowList()
        MyBase.ShowDialog()
    End Sub


    ''' <summary>
    ''' Filtered with a table number: closed bookings are dropped, and a row is kept if its POS
    ''' table matches, its TableNo matches the reference, or it has no POS table while the reference
    ''' is empty. Unfiltered: every row except fully seated ones is kept. Rows whose ItemData is
    ''' Nothing or not a cCheckStatusInfo are always kept.
    ''' </summary>
    Sub ShowList()
        Dim objstat As cResTableInterface.cCheckStatusInfo
        Dim bWantAdd As Boolean = False
        RoundedListview1.Items.Clear()
        If m_arrItems.Count > 0 Then
            For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In m_arrItems

                bWantAdd = False
                If objItem.ItemData IsNot Nothing Then
                    If TypeOf (objItem.ItemData) Is cResTableInterface.cCheckStatusInfo Then
                        objstat = DirectCast(objItem.ItemData, cResTableInterface.cCheckStatusInfo)

                        If m_bFiltered Then
                            ' When filtering is on but no table number is set, every status row is
                            ' shown, closed ones included.
                            If m_lTableNo > 0 Then

                                If Not objstat.m_bBookingClosed Then


                                    If objstat.m_lPosTable > 0 Then
                                        If objstat.m_lPosTable = m_lTableNo Then
                                            bWantAdd = True
                                        End If
                                    End If
                                    If objstat.TableNo.Length > 0 Then

                                        ' Case-insensitive match. For example, a reference of "T5"
                                        ' keeps a booking whose TableNo is "t5" even when its POS
                                        ' table is 7.
                                        If objstat.TableNo.ToLower = m_szTableReservationRef.ToLower Then
                                            bWantAdd = True
                                        End If
                                    End If
                                    If Not bWantAdd Then
                                        If m_szTableReservationRef IsNot Nothing Then
                                            If m_szTableReservationRef.Length > 0 Then
                                                If objstat.TableNo = m_szTableReservationRef Then
                                                    bWantAdd = True
                                                End If

                                            End If
                                        End If
                                    End If


                                    ' A booking not yet placed on any POS table is kept only when
                                    ' no table reference was supplied.
                                    If objstat.m_lPosTable = 0 Then
                                        If m_szTableReservationRef.Length = 0 Then
                                            bWantAdd = True
                                        End If
                                    End If

                                    If Not bWantAdd Then
                                        If m_szTableReservationRef IsNot Nothing Then
                                            If m_szTableReservationRef.Length > 0 Then
                                                If objstat.TableNo = m_szTableReservationRef Then
                                                    bWantAdd = True
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                bWantAdd = True
                            End If
                        Else
                            ' The unfiltered view still includes closed bookings; only the arrival
                            ' status is checked.
                            If objstat.m_eArivalStatus <> cResTableInterface.eNumArivalStatus.eFullySeated Then
                                bWantAdd = True
                            End If
                        End If
                    Else
                        bWantAdd = True
                    End If

                Else
                    bWantAdd = True
                End If

                If bWantAdd Then
                    RoundedListview1.AddItem(objItem)
                End If
            Next
        End If

        ' Repaints the list once after all rows have been added.
        RoundedListview1.SafeInvalidate()

    End Sub

    Public Sub ClearItems()
        RoundedListview1.ClearItems()
    End Sub

    Public Sub ItemPadding(ByVal iPad As Integer)
        RoundedListview1.ItemPadding = iPad
    End Sub

    Public Property NoRecordsText() As String
        Get
            Return RoundedListview1.NoRecordsText
        End Get
        Set(ByVal value As String)
            RoundedListview1.NoRecordsText = value
        End Set
    End Property

    Public Property ShowOkCancelKeys() As Boolean
        Get
            Return RoundedListview1.ShowOkCancelKeys
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowOkCancelKeys = value
        End Set
    End Property

    Public Property ShowHeaders() As Boolean
        Get
            Return RoundedListview1.ShowHeaders
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowHeaders = value
        End Set
    End Property


    Public Sub AddFooter(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        RoundedListview1.AddFooterItem(objItem)
    End Sub

    Public Property ShowFooters() As Boolean
        Get
            Return RoundedListview1.ShowFooters
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowFooters = value
        End Set
    End Property

    ''' <summary>
    ''' If the list holds no more than iMinEntrysForButtons rows, the list is hidden and one row of
    ''' keys is built instead, with the caption taken from column iItemToShow. For example, with a
    ''' threshold of 4 and 3 rows, Cols becomes 3 and keys 1 to 3 each carry their row. Rows with an
    ''' empty caption get no key, but the column count still includes them.
    ''' </summary>
    Sub SetDisplayType(ByVal iMinEntrysForButtons As Integer, ByVal bWantCancel As Boolean, ByVal iItemToShow As Integer)
        If RoundedListview1.ItemsCount <= iMinEntrysForButtons Then
            RoundedListview1.Visible = False
            ' The theme comes from the terminal record when it asks for custom buttons; otherwise,
            ' or with no terminal record, the global default theme is used.
            If gblOptions.cThisECR IsNot Nothing Then
                If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eCustomButtons) Then
                    Me.KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                Else
                    Me.KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
                End If
                KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eKeypadBeepDisabled)
            Else
                Me.KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
            KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
            KeyPadControl1.FontSize = GetDefaultFontSize
            KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour

            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = RoundedListview1.ItemsCount

            KeyPadControl1.ResetButtons()
            Dim iCount As Integer = 1
            Dim szCaption As String
            For Each objItem As CustomControl.RoundedListview.RoundedListViewItem In RoundedListview1.GetItems
                szCaption = objItem.Item(iItemToShow, 1)
                If szCaption.Length > 0 Then
                    KeyPadControl1.InitKey(iCount, 1, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.eNormal, szCaption, Nothing, CustomControl.Theme.ImagePosition.Top, False, 1, String.Empty, objItem, 0)
                    iCount = iCount + 1
                End If
            Next


            If gblOptions.eDeviceMode <> enumDeviceMode.eSmallDevice Then
                ' A fixed size is used on larger devices. Small devices fill the screen, less a
                ' margin.
                Me.Size = New Size(487, 334)
            Else
                Me.Size = New Size(gblOptions.ScreenRect.Width - 10, gblOptions.ScreenRect.Height - 40)
            End If

            KeyPadControl1.Width = Me.Width - 40
            ' Centers the keypad. At width 487 the keypad is 447 wide, so Left = 243.5 - 223.5 =
            ' 20.
            KeyPadControl1.Left = (Me.Width / 2) - (KeyPadControl1.Width / 2)
            KeyPadControl1.Top = (Me.Height / 2) - (KeyPadControl1.Height / 2)
            KeyPadControl1.Visible = True
            m_bUsingButtons = True

            If bWantCancel Then
                ' Only ever turns the exit button on; a False argument leaves any earlier setting
                ' in place.
                Me.WantExitButton = True
            End If
        Else
            Me.m_bUsingButtons = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the ItemData of the chosen row, from the keypad or the list view depending on the
    ''' display type, or Nothing when nothing is chosen.
    ''' </summary>
    Function SelectedItem() As Object
        If m_bUsingButtons Then
            If m_objButtonSelectedItem IsNot Nothing Then
                Return m_objButtonSelectedItem.ItemData
            Else
                Return Nothing
            End If
        Else
            Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
            objItem = RoundedListview1.SelectedItem
            If objItem IsNot Nothing Then
                Return objItem.ItemData
            Else
                Return Nothing
            End If
        End If
    End Function

    Public Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem
        End Get
        Set(ByVal value As CustomControl.RoundedListview.RoundedListViewItem)
            RoundedListview1.SelectItemFromItem(value)
        End Set
    End Property

    Public Sub SortCol(ByVal iCol As Integer, ByVal eOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder)
        RoundedListview1.Sort(iCol, eOrder)
    End Sub

    ''' <summary>
    ''' Puts the list in multi-toggle mode and disables double-click, so a double-click no longer
    ''' closes the dialog. The choices are then read through SelectedItems.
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

    ''' <summary>
    ''' Every selection handler depends on the allocate and filter state set here.
    ''' </summary>
    Public Sub New(ByVal lTableNo As Long, ByVal bFiltered As Boolean, _
        ByVal eResSystem As cInterfaces.cTableResInterface.enumReservationInterface, _
        ByVal szTableReservationRef As String, _
        ByVal bWantAllocate As Boolean, ByVal objTrans As cTransaction)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        btnAllocate.Visible = False
        ' Two unlabelled columns, one narrow (60) and one wide (600).
        RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "")
        RoundedListview1.AddCol(2, 1, 600, StringAlignment.Near, "")

        m_eResSystem = eResSystem
        m_bWantAllocate = bWantAllocate
        m_objTrans = objTrans

        ' Allocation stays allowed only with a transaction that has no booking reference yet and a
        ' track type of eCheckInGuest. Any other case clears it.
        If m_bWantAllocate Then
            If m_objTrans IsNot Nothing Then
                If m_objTrans.ResBookingRef.Length = 0 Then
                    If m_objTrans.TrackType <> cTransaction.eTrackType.eCheckInGuest Then
                        m_bWantAllocate = False
                    End If
                Else
                    m_bWantAllocate = False
                End If
            Else
                m_bWantAllocate = False
            End If

        End If

        If szTableReservationRef IsNot Nothing Then
            m_szTableReservationRef = szTableReservationRef
        Else
            m_szTableReservationRef = String.Empty
        End If
        If lTableNo > 0 Then
            m_bFiltered = bFiltered
            m_lTableNo = lTableNo
            Me.WantShowAllBookings = m_bFiltered
        End If

        ' Net effect: the show-all button is wanted only when filtering is on for a real table
        ' number.
        If m_bFiltered Then
            If m_lTableNo > 0 Then
                WantShowAllBookings = True
            Else
                WantShowAllBookings = False
            End If
        Else
            WantShowAllBookings = False
        End If


        If gblOptions.cThisECR IsNot Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eKeypadBeepDisabled)
        End If

        RoundedListview1.ItemPadding = 10
        btnMoreInfo.Visible = False
        ' Set directly because the WantShowAllBookings setter only updates the button when the
        ' value changes, and False is already the starting value.
        btnShowAllBookings.Visible = WantShowAllBookings


    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub
  
    ''' <summary>
    ''' Double-clicking a row is treated the same as pressing OK. The caller then reads SelectedItem
    ''' for the row.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If e.Item IsNot Nothing Then
            m_eReturnMode = eReturnMode.eGuestSelected
            Me.CloseForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub

    Public Property WantUnallocate() As Boolean
        Get
            Return m_bWantUnallocate
        End Get
        Set(ByVal value As Boolean)
            m_bWantUnallocate = value
        End Set
    End Property

    Public Property WantShowAllBookings() As Boolean
        Get
            Return m_bWantShowAllBookings
        End Get
        Set(ByVal value As Boolean)
            ' The button's visibility follows this property only when the value actually changes.
            If m_bWantShowAllBookings <> value Then
                m_bWantShowAllBookings = value
                btnShowAllBookings.Visible = m_bWantShowAllBookings
            End If

        End Set
    End Property

    ''' <summary>
    ''' Expects ItemData to be a cCheckStatusInfo or Nothing; DirectCast throws for any other type.
    ''' Bookings are eReservation or eResConfirmed rows. Allocate and More Info, once shown, stay
    ''' visible when another row is selected, and all three buttons are hidden only when the
    ''' selection is cleared.
    ''' </summary>
    Private Sub RoundedListview1_OnItemSelChanged(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemSelChanged
        If e.Item IsNot Nothing Then
            Dim objRes As cResTableInterface.cCheckStatusInfo = DirectCast(e.Item.ItemData, cResTableInterface.cCheckStatusInfo)
            If objRes IsNot Nothing Then
                Dim bIsBooking As Boolean = False
                If objRes.m_eResType = cTransaction.eNumResType.eReservation Then
                    bIsBooking = True
                End If
                If objRes.m_eResType = cTransaction.eNumResType.eResConfirmed Then
                    bIsBooking = True
                End If

                If m_bWantAllocate Then
                    btnAllocate.Visible = True
                End If

                If ShowMoreinfo Then
                    btnMoreInfo.Visible = True
                End If
                If bIsBooking Then
                    If WantUnallocate Then
                        btnUnallocate.Visible = True
                    End If
                Else
                    btnUnallocate.Visible = False
                End If
            Else
                btnUnallocate.Visible = False
            End If
        Else
            btnUnallocate.Visible = False
            btnMoreInfo.Visible = False
            btnAllocate.Visible = False
        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        If e.Item IsNot Nothing Then
            m_eReturnMode = eReturnMode.eGuestSelected
            Me.CloseForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Ignored unless the keypad layout is active. A key with no item data cancels the dialog
    ''' instead of selecting.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        If m_bUsingButtons Then
            m_objButtonSelectedItem = DirectCast(e.ItemData, CustomControl.RoundedListview.RoundedListViewItem)

            If m_objButtonSelectedItem IsNot Nothing Then
                m_eReturnMode = eReturnMode.eGuestSelected
                Me.CloseForm(System.Windows.Forms.DialogResult.OK)
            Else
                Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)
            End If
        End If
    End Sub

    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Every view mode returns eWalkin. The dialog closes with OK even if the view mode matches
    ''' none of the cases, in which case ReturnMode keeps its earlier value.
    ''' </summary>
    Private Sub btnWalkIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWalkIn.Click
        Select Case Me.ViewMode
            Case eViewMode.eViewBookings
                m_eReturnMode = eReturnMode.eWalkin
            Case eViewMode.eViewWalkins
                m_eReturnMode = eReturnMode.eWalkin
            Case eViewMode.eCheckIn
                m_eReturnMode = eReturnMode.eWalkin
        End Select
        Me.CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' The caller reads the selected row through SelectedItem and shows its details.
    ''' </summary>
    Private Sub btnMoreInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoreInfo.Click
        If RoundedListview1.SelectedItem IsNot Nothing Then
            m_eReturnMode = eReturnMode.eInfo
            Me.CloseForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Only eReservation rows close the dialog. For any other type, including eResConfirmed rows
    ''' that show the button, the click does nothing.
    ''' </summary>
    Private Sub btnUnallocate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnallocate.Click
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem IsNot Nothing Then
            Dim objRes As cResTableInterface.cCheckStatusInfo = DirectCast(objItem.ItemData, cResTableInterface.cCheckStatusInfo)
            If objRes IsNot Nothing Then
                If objRes.m_eResType = cTransaction.eNumResType.eReservation Then
                    m_eReturnMode = eReturnMode.eUnallocateBooking
                    Me.CloseForm(DialogResult.OK)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Flips the filter and rebuilds the list from the staged rows. The caption names what the next
    ''' press will do: "Show All" while filtered, "Filter Table n" while unfiltered.
    ''' </summary>
    Private Sub btnShowAllBookings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowAllBookings.Click
        m_bFiltered = Not m_bFiltered
        If m_bFiltered Then
            btnShowAllBookings.Text = "Show All"
        Else
            btnShowAllBookings.Text = "Filter Table " & CStr(m_lTableNo)
        End If
        ShowList()

    End Sub

    ''' <summary>
    ''' The chosen booking is handed back through SelectedBooking together with the eAllocateBooking
    ''' return mode.
    ''' </summary>
    Private Sub btnAllocate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllocate.Click
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem
        If objItem IsNot Nothing Then
            Dim objRes As cResTableInterface.cCheckStatusInfo = DirectCast(objItem.ItemData, cResTableInterface.cCheckStatusInfo)
            If objRes IsNot Nothing Then
                m_eReturnMode = eReturnMode.eAllocateBooking
                m_objSelectedBooking = objRes
                Me.CloseForm(DialogResult.OK)
            End If
        End If

    End Sub
End Class
