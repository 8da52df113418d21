' A popup selection list that shows either pre-sales bookings for a business date or play-area
' check-ins for a calendar day, both fetched from web-service requests. The constructor picks the
' mode and lays out the controls: a date combo for bookings, or a calendar and an optional print
' button for check-ins. In booking mode the Load handler starts a worker thread running
' GetBookings, and each later combo change starts another; these runs share the date field and
' queue on one lock. In check-in mode each calendar day change fills the list on the calling
' thread, and the print handler turns the listed rows into a receipt.
Imports CustomControl
Imports EposDatabase

Public Class frmSelectPreSalesBooking
    Inherits frmPopupBase

    ''' <summary>
    ''' Date whose bookings are fetched. It is set by the constructor, replaced by each combo
    ''' change, and read by GetBookings on a worker thread.
    ''' </summary>
    Private m_dtBusDate As DateTime
    ''' <summary>
    ''' Makes GetBookings runs take turns, so a run started by a date change waits until an earlier
    ''' run has finished clearing and filling the list.
    ''' </summary>
    Private m_objLock As New Object
    ''' <summary>
    ''' Becomes True at the end of the Load handler. Until then, combo changes start no fetch, and
    ''' GetBookings pauses a second if it finds the flag still False.
    ''' </summary>
    Private m_bLoaded As Boolean
    ''' <summary>
    ''' Passed unchanged to every pre-sales booking query to narrow its results.
    ''' </summary>
    Private m_szFilterRef As String

    ''' <summary>
    ''' Each handler below checks this mode and exits when the event belongs to the other mode.
    ''' </summary>
    Public Enum enumDisplayMode
        ePreSalesBookings
        ePlayLinkCheckIns
    End Enum

    Private m_eDisplayMode As enumDisplayMode

    ''' <summary>
    ''' The width is given as sample text, such as "Booking RefXXXX", rather than a number, and
    ''' every column is left-aligned.
    ''' </summary>
    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String)
        RoundedListview1.AddCol(iColNo, 1, szWidthChars, StringAlignment.Near, szHeaderText)
    End Sub

    Public Sub AddItem(ByVal exItem As RoundedListview.RoundedListViewItem)
        RoundedListview1.AddItem(exItem)
    End Sub

    Public Property ShowHeaders() As Boolean
        Get
            Return RoundedListview1.ShowHeaders
        End Get
        Set(ByVal value As Boolean)
            RoundedListview1.ShowHeaders = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the highlighted row's ItemData, which is a cPreSalesHeader in booking mode or a
    ''' cCheckInDataRec in check-in mode, or Nothing when no row is highlighted.
    ''' </summary>
    Public Function SelectedItem() As Object
        Dim exItem As CustomControl.RoundedListview.RoundedListViewItem
        exItem = RoundedListview1.SelectedItem
        If exItem IsNot Nothing Then
            Return exItem.ItemData
        Else
            Return Nothing
        End If
    End Function

    Public Function SelectedListItem() As RoundedListview.RoundedListViewItem
        Return RoundedListview1.SelectedItem
    End Function

    Public Sub SortCol(ByVal iCol As Integer, ByVal eOrder As RoundedListview.RoundedListViewItem.eSortOrder)
        RoundedListview1.Sort(iCol, eOrder)
    End Sub

    ''' <summary>
    ''' Besides defining the toggle texts, this switches the list to multi-toggle mode and sets
    ''' DisableDoubleClick, so picks are then made by toggling rows and read through SelectedItems.
    ''' </summary>
    Public Sub SetToggleCol(ByVal iCol As Integer, ByVal szToggleOn As String, ByVal szToggleOff As String)
        RoundedListview1.SetToggleCol(iCol, szToggleOn, szToggleOff)
        RoundedListview1.MultiToggleMode = True
        RoundedListview1.DisableDoubleClick = True
    End Sub

    ''' <summary>
    ''' Builds a new list on every read, holding the row objects themselves rather than their
    ''' ItemData, for each row whose ToggleState is True; the list is empty when nothing is toggled.
    ''' </summary>
    Public ReadOnly Property SelectedItems() As ArrayList
        Get
            Dim exItem As CustomControl.RoundedListview.RoundedListViewItem
            Dim aryReturn As New ArrayList

            For Each exItem In RoundedListview1.GetItems
                If exItem.ToggleState = True Then
                    aryReturn.Add(exItem)
                End If
            Next
            Return aryReturn
        End Get
    End Property

    Public Sub New(ByVal iDaysEitherSide As Integer, ByVal dtBusDate As DateTime, ByVal szFilterRef As String, ByVal eMode As enumDisplayMode)
        MyBase.New()
        InitializeComponent()
        SetControlFonts()
        m_dtBusDate = dtBusDate
        m_szFilterRef = szFilterRef
        m_eDisplayMode = eMode

        'Hide some controls
        CalendarControl1.Visible = False
        lblSelectDate.Visible = False
        comDate.Visible = False

        ' Caps the range at 60 days each side, so the combo holds at most 121 dates.
        If iDaysEitherSide > 60 Then
            iDaysEitherSide = 60
        End If

        Select Case m_eDisplayMode

            Case enumDisplayMode.ePreSalesBookings
                'DATE DROP DOWN
                If iDaysEitherSide > 0 Then
                    Dim iDays As Integer = iDaysEitherSide * -1
                    Dim iMaxDays As Integer = iDaysEitherSide
                    Dim dtDate As DateTime
                    Dim exItem As ComboBoxExItem
                    Dim iCnt As Integer = 0

                    ' If stepping back goes past DateTime.MinValue, AddDays throws and the range
                    ' starts from today instead.
                    Try
                        dtDate = m_dtBusDate.AddDays(iDays)
                    Catch ex As Exception
                        dtDate = DateTime.Now
                    End Try

                    ' The loop runs from -n to n inclusive, so n = 3 adds 7 entries, from the
                    ' business date minus 3 days to plus 3 days. Each entry keeps its DateTime in
                    ' ItemData for the change handler.
                    For iDate As Integer = iDays To iMaxDays
                        exItem = New ComboBoxExItem
                        exItem.SetItem(1, cUtilities.FormatDateString(dtDate, False, "/"))
                        exItem.ItemData = dtDate
                        comDate.Items.Add(exItem)
                        ' Setting SelectedIndex here raises SelectedIndexChanged, but m_bLoaded is
                        ' still False during construction, so no fetch starts.
                        If m_dtBusDate = dtDate Then
                            comDate.SelectedIndex = iCnt
                        End If
                        iCnt += 1
                        ' Stops adding dates once the next day would pass DateTime.MaxValue.
                        Try
                            dtDate = dtDate.AddDays(1)
                        Catch ex As Exception
                            Exit For
                        End Try

                    Next
                    lblSelectDate.Visible = True
                    comDate.Visible = True
                    ' Stacks the combo and label under the title and lets the list fill the
                    ' remaining height with a 10-pixel margin.
                    comDate.Top = TitleHeight + 10
                    lblSelectDate.Top = TitleHeight + 10
                    RoundedListview1.Top = comDate.Top + comDate.Height + 10
                    RoundedListview1.Height = Me.Height - RoundedListview1.Top - 10
                Else
                    RoundedListview1.Top = TitleHeight + 10
                    RoundedListview1.Height = Me.Height - RoundedListview1.Top - 10
                    lblSelectDate.Visible = False
                    comDate.Visible = False
                End If

            Case enumDisplayMode.ePlayLinkCheckIns
                ' Check-in mode makes the form the screen height less 60 pixels, placed 30 pixels
                ' down, with a full-width calendar above the list.
                Me.Height = gblOptions.ScreenRect.Height - 60
                Me.Top = 30
                CalendarControl1.Visible = True
                CalendarControl1.Top = TitleHeight + 10
                CalendarControl1.Left = 5
                CalendarControl1.Width = Me.Width - 10
                RoundedListview1.Top = CalendarControl1.Top + CalendarControl1.Height + 10
                RoundedListview1.Height = Me.Height - RoundedListview1.Top - 50
                ' The calendar starts on today, not on the business date passed in.
                CalendarControl1.SelectedDate = DateTime.Now

                ' A print button is offered only when this till has a receipt printer number above
                ' zero; the print handler checks the same condition.
                If gblOptions.cThisECR.ReceiptPrinter > 0 Then
                    WantPrintButton = True
                End If
        End Select

        If gblOptions.cThisECR IsNot Nothing Then
            ' The list's key beep follows this till's disable-beeps flag.
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.efDisableKeyBeeps)
        End If
        RoundedListview1.ItemPadding = 15
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' A double-click that hits no row gives a Nothing item and leaves the form open.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If e.Item IsNot Nothing Then
            CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub frmSelectPreSalesBooking_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim thrd As New Threading.Thread(AddressOf GetBookings)

        'Populates the bookings on a background thread to allow the caller to get on with thier looking at the screen otherwise some caries can look blank while the bookings populate
        thrd.Start()
        ' This is set after the thread starts, so a GetBookings run that reads it first pauses one
        ' second. From here on, combo changes trigger fetches.
        m_bLoaded = True
    End Sub

    Private Sub GetBookings()
        ' In check-in mode the Load thread returns at once, because the calendar drives that list.
        If m_eDisplayMode <> enumDisplayMode.ePreSalesBookings Then Exit Sub
        SyncLock m_objLock

            'Bit of a hack to ensure we don't drag in the thread until the form is loaded
            If m_bLoaded = False Then Threading.Thread.Sleep(1000)

            Dim aryBookings() As SoapApis.EposDataImport.cPreSalesHeader
            Dim exHeader As SoapApis.EposDataImport.cPreSalesHeader
            ' Each run builds its own request object from the global options and disposes of it
            ' before leaving the lock.
            Dim exApi As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
            Dim exResult As SoapApis.EposDataImport.cPreSalesBookingResult = Nothing
            Dim lCnt As Long = 0

            ' The title and list are reset before the call, so rows for the previous date are gone
            ' while the fetch runs.
            Title = cUsrTxt.Txt("Bookings For") & " " & cUtilities.FormatDateString(m_dtBusDate, False, "/")
            RoundedListview1.ClearItems()

            'Get the bookings for the specificed date
            aryBookings = exApi.GetPreSalesBookings(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, m_dtBusDate, exResult, m_szFilterRef)

            ' If exResult is still Nothing after the call, or its code is not OK, the list is left
            ' empty with no message.
            If exResult IsNot Nothing Then
                If exResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.OK Then

                    ' A Nothing array shows the no-bookings text. An array holding only Nothing
                    ' entries leaves lCnt at 0, so no columns, rows or message are added.
                    If aryBookings Is Nothing Then
                        RoundedListview1.NoRecordsText = cUsrTxt.Txt("No Bookings For") & " " & cUtilities.FormatDateString(m_dtBusDate, False, "/")
                    Else
                        Dim bHasParty As Boolean

                        'Check for bookings with columns
                        bHasParty = False
                        ' A single pass counts the non-Nothing headers and decides the layout. If
                        ' any booking has a party size above zero, four columns including "No In
                        ' Party" are used; otherwise three columns are used, with a wider name
                        ' column.
                        For Each exHeader In aryBookings
                            If exHeader IsNot Nothing Then
                                If exHeader.m_iNoInParty > 0 Then
                                    bHasParty = True
                                End If
                                lCnt += 1
                            End If
                        Next

                        If lCnt > 0 Then
                            If bHasParty = True Then
                                AddCol(1, "Booking RefXXXX", cUsrTxt.Txt("Booking Ref"))
                                AddCol(2, "Customer NameXXXX", cUsrTxt.Txt("Customer Name"))
                                AddCol(3, "No In PartyXXXX", cUsrTxt.Txt("No In Party"))
                                AddCol(4, "Party TimeXXXX", cUsrTxt.Txt("Time"))
                            Else
                                AddCol(1, "Booking RefXXXX", cUsrTxt.Txt("Booking Ref"))
                                AddCol(2, "Customer NameXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Customer Name"))
                                AddCol(3, "Party TimeXXXX", cUsrTxt.Txt("Time"))
                            End If

                            ShowHeaders = True

                            Dim exItem As CustomControl.RoundedListview.RoundedListViewItem
                            Dim szName As String

                            For Each exHeader In aryBookings
                                If exHeader IsNot Nothing Then
                                    ' The first and last names are joined with a space only when
                                    ' both are non-empty; for example, "" and "Smith" give
                                    ' "Smith".
                                    szName = exHeader.m_szFirstName
                                    If exHeader.m_szLastName.Length > 0 Then
                                        If szName.Length > 0 Then szName &= " "
                                        szName &= exHeader.m_szLastName
                                    End If
                                    exItem = New CustomControl.RoundedListview.RoundedListViewItem
                                    If bHasParty = True Then
                                        exItem.SetItem(1, 1, exHeader.m_szBookingRef)
                                        exItem.SetItem(2, 1, szName)
                                        exItem.SetItem(3, 1, exHeader.m_iNoInParty)
                                        ' The time is HH:mm taken from the party date-time and
                                        ' zero-padded, so 9:05 shows as "09:05".
                                        exItem.SetItem(4, 1, exHeader.m_dtPartyDateTime.Hour.ToString.PadLeft(2, "0"c) & ":" & exHeader.m_dtPartyDateTime.Minute.ToString.PadLeft(2, "0"c))
                                    Else
                                        exItem.SetItem(1, 1, exHeader.m_szBookingRef)
                                        exItem.SetItem(2, 1, szName)
                                        exItem.SetItem(3, 1, exHeader.m_dtPartyDateTime.Hour.ToString.PadLeft(2, "0"c) & ":" & exHeader.m_dtPartyDateTime.Minute.ToString.PadLeft(2, "0"c))
                                    End If

                                    ' The header itself is stored as ItemData, and that is what
                                    ' SelectedItem returns.
                                    exItem.ItemData = exHeader

                                    AddItem(exItem)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            exApi.Dispose()
            exApi = Nothing

            ' Repaints once after the rows are added; this call runs on the worker thread.
            RoundedListview1.SafeInvalidate()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only the combo fills the date in booking mode.
    ''' </summary>
    Private Sub comDate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comDate.SelectedIndexChanged
        If m_eDisplayMode <> enumDisplayMode.ePreSalesBookings Then Exit Sub
        'Get the bookings for the date ignore changes that are from when the form is loading
        Dim exItem As CustomControl.ComboBoxExItem

        If m_bLoaded = True Then
            exItem = comDate.SelectedItem
            If exItem IsNot Nothing Then
                ' Each change replaces the shared date and starts a new thread. A queued run reads
                ' m_dtBusDate only when it gets the lock, so it fetches whatever date is current
                ' at that moment.
                m_dtBusDate = CDate(exItem.ItemData)

                Dim thrd As New Threading.Thread(AddressOf GetBookings)
                thrd.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the thread raising the calendar event. The request object is disposed straight after
    ''' the call, and only the returned result is used afterwards.
    ''' </summary>
    Private Sub PopulatePlayLinkBookings(ByVal dtDate As DateTime)
        If m_eDisplayMode <> enumDisplayMode.ePlayLinkCheckIns Then Exit Sub
        Dim exExp As New cPosLinkPlayLinkRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        Dim objResult As SoapApis.PlayLinkReference.cGetCheckInDataResult = exExp.GetCheckInData(dtDate.Day, dtDate.Month, dtDate.Year)
        exExp.Dispose()
        Title = cUsrTxt.Txt("Bookings For") & " " & cUtilities.FormatDateString(dtDate, False, "/")

        ' The list is cleared and its three columns are added again on every day change, with
        ' ResizeColNo set to column 1, the name column.
        RoundedListview1.ClearItems()
        RoundedListview1.ResizeColNo = 1
        AddCol(1, "XXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Name"))
        AddCol(2, "XXXX:XXX", cUsrTxt.Txt("Time In"))
        AddCol(3, "XXXX:XXX", cUsrTxt.Txt("Time Out"))

        ShowHeaders = True

        ' When the result is Nothing or an error code, the list stays cleared with headers only,
        ' gets no message, and is not repainted here.
        If objResult IsNot Nothing Then
            If objResult.m_eErrorCode = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError Then
                If objResult.m_arrRecs Is Nothing Then
                    ' A Nothing record array shows the no-check-ins text for the chosen day.
                    RoundedListview1.NoRecordsText = cUsrTxt.Txt("No Checkins For") & " " & cUtilities.FormatDateString(dtDate, False, "/")
                Else
                    Dim objRec As SoapApis.PlayLinkReference.cCheckInDataRec
                    Dim objItem As RoundedListview.RoundedListViewItem

                    For Each objRec In objResult.m_arrRecs
                        objItem = New RoundedListview.RoundedListViewItem
                        objItem.SetItem(1, 1, objRec.m_szCustomerName)
                        ' Times in and out come as numbers and are formatted by
                        ' cUtilities.FormatTime for display; the print handler uses the same
                        ' formatting.
                        objItem.SetItem(2, 1, cUtilities.FormatTime(objRec.m_iTimeIn))
                        objItem.SetItem(3, 1, cUtilities.FormatTime(objRec.m_iTimeOut))
                        ' The record is kept as ItemData so the print handler can cast it back.
                        objItem.ItemData = objRec
                        AddItem(objItem)
                    Next
                End If
                RoundedListview1.SafeInvalidate()
            End If
        End If
    End Sub

    Private Sub CalendarControl1_OnChangeDay(ByVal sender As Object, ByVal e As CustomControl.CalendarControl.CalanderControlEventArgs) Handles CalendarControl1.OnChangeDay
        If m_eDisplayMode <> enumDisplayMode.ePlayLinkCheckIns Then Exit Sub
        ' The calendar's new day is passed straight through, so each day change triggers a fresh
        ' fetch.
        PopulatePlayLinkBookings(e.DateSelected)
    End Sub

    ''' <summary>
    ''' The receipt is built from the rows currently in the list, not from a new query. It prints a
    ''' title, the calendar's selected date, dashes, one line per guest, dashes, a count total and
    ''' final dashes.
    ''' </summary>
    Private Sub frmSelectPreSalesBooking_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        Dim qryPrinters As New EposDatabase.cPrinters
        Dim exPrinterConfig As EposDatabase.cPrintersRec
        Dim exPrintDoc As cPrintDocument
        Dim exLine As cPrintDocLine
        Dim exCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings

        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            ' The printer is looked up by this till's receipt printer number; if no record is
            ' found, nothing is printed and no message is shown.
            exPrinterConfig = qryPrinters.FindCache(gblOptions.cThisECR.ReceiptPrinter)
            If exPrinterConfig IsNot Nothing Then
                exCurrencySettings = CType(New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.gsCurrenciesSetting), EposDatabase.cGlobalSettings.cCurrencySettings)

                exPrintDoc = New cPrintDocument
                exPrintDoc.PrinterNo = exPrinterConfig.m_lPrinterNo
                exPrintDoc.CurrencyChar = exCurrencySettings.CurrencySymbolFormatted

                exLine = New cPrintDocLine
                exLine.AddHeader("Customer Report", True, True, True, cPrintDocLine.enumJustify.eCentre)
                exPrintDoc.AddLine = exLine
                exLine = New cPrintDocLine
                exLine.AddHeader(cUtilities.FormatDateString(CalendarControl1.SelectedDate, False, "/"), True, True, True, cPrintDocLine.enumJustify.eCentre)
                exPrintDoc.AddLine = exLine
                exLine = New cPrintDocLine
                exLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                exPrintDoc.AddLine = exLine

                Dim iTotal As Integer = 0

                Dim exItem As RoundedListview.RoundedListViewItem
                Dim exRec As SoapApis.PlayLinkReference.cCheckInDataRec

                For Each exItem In RoundedListview1.GetItems
                    If exItem IsNot Nothing Then
                        ' Rows without a record are skipped and are not counted in the total.
                        exRec = CType(exItem.ItemData, SoapApis.PlayLinkReference.cCheckInDataRec)
                        If exRec IsNot Nothing Then
                            exLine = New cPrintDocLine
                            exLine.AddPlayLinkGuestLine(exRec.m_szCustomerName, cUtilities.FormatTime(exRec.m_iTimeIn), cUtilities.FormatTime(exRec.m_iTimeOut))
                            exPrintDoc.AddLine = exLine
                            iTotal += 1
                        End If
                    End If
                Next

                exLine = New cPrintDocLine
                exLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                exPrintDoc.AddLine = exLine

                exLine = New cPrintDocLine
                ' The total is the number of guest lines printed; for example, 12 listed check-ins
                ' print "Total: 12".
                exLine.AddPlayLinkGuestLine("Total:", CLng(iTotal))
                exPrintDoc.AddLine = exLine

                exLine = New cPrintDocLine
                exLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                exPrintDoc.AddLine = exLine

                exPrintDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR)
            End If
        End If
        ' The printers query is closed whether or not anything was printed.
        qryPrinters.Close()
    End Sub
End Class
