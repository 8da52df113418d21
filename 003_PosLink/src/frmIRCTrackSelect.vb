' Presents a dialog that lists open tracks of the clerk, table and tab types, fetched through
' cTracking, so the user can pick one or print the list. The constructor stores the filters and
' view type and sets the title. Load sizes the form to its owner and starts LoadProc on a new
' thread. LoadProc queries each wanted track type, filters the records and fills RoundedListview1
' with one of three column layouts. OK or double-click stores the chosen record and closes with
' OK, after which the caller reads SelectedTrack. The print button turns the listed rows into an
' Open Tracks report for the receipt printer.
Imports EposDatabase
Imports EposDatabase.cTransaction
Imports CustomControl.RoundedListview
Imports EposDatabase.cReportTotals

Public Class frmIRCTrackSelect
    '==================================================================================
    ' Name: frmIRCTrackSelect
    ' 
    ' Description: Select an IRC track from a list
    '==================================================================================
    Private m_Type As cTransaction.eTrackType
    ''' <summary>
    ''' A listed track whose m_szFileName equals this transaction's TransactionGUID is left out of
    ''' the list. Nothing means no track is excluded this way.
    ''' </summary>
    Private m_objDontShowTransaction As cTransaction = Nothing
    ''' <summary>
    ''' Chooses between "Select ..." and plain list titles in the constructor. It also gates whether
    ''' double-clicking a row selects it and closes the form.
    ''' </summary>
    Private m_bAllowOpen As Boolean = False
    ''' <summary>
    ''' Record of the row chosen by OK or double-click. It stays Nothing until one of them succeeds.
    ''' </summary>
    Private m_objSelectedItem As EposDatabase.cTrackMasterRec = Nothing
    ''' <summary>
    ''' When True and m_objCurrentClerk is set, tracks first sold on by another clerk are hidden.
    ''' </summary>
    Private m_bOnlyShowMyOwnedTracks As Boolean = False
    ''' <summary>
    ''' Clerk whose ClerkID is compared with each track's m_lFirstClerkSoldItem by the ownership
    ''' filter.
    ''' </summary>
    Private m_objCurrentClerk As EposDatabase.cClerkRec = Nothing
    ''' <summary>
    ''' Layout and extra filtering used by LoadProc. The two non-standard views show photo, customer
    ''' and passphrase columns. The pin-code view also drops tracks without a passcode or
    ''' passphrase.
    ''' </summary>
    Public Enum eViewType
        eStandard
        eTracksWithCheckedinUsers
        eTracksWithPinCode
    End Enum
    ''' <summary>
    ''' Any value other than the two named cases falls through to the standard eight-column layout.
    ''' </summary>
    Private m_eViewType As eViewType = eViewType.eStandard
    Private m_collTracks As ArrayList
    ''' <summary>
    ''' Passed unchanged to every GetTracksList call.
    ''' </summary>
    Private m_objTrans As cTransaction

    Private Sub frmIRCTrackSelect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The list stays hidden, with a loading prompt, until LoadProc has filled it.
        SafeSetControlVisible(RoundedListview1, False)
        Prompt = "Loading Tracks"

        Dim iWidth As Integer = 0

        ' The width is taken from the owner's owner when there is one, otherwise from the owner.
        ' Without an owner the form keeps its designed width.
        If Me.Owner IsNot Nothing Then
            If Me.Owner.Owner IsNot Nothing Then
                '   Keep the screen the same width as the parent
                iWidth = Me.Owner.Owner.Width
            Else
                iWidth = Me.Owner.Width
            End If

            ' Worked example: owner width 1280 is capped to 1000. A form 800 wide then becomes 980
            ' and is recentred. A form already 1000 or wider is left alone, so the form only ever
            ' grows here.
            If iWidth > 0 Then
                If iWidth > 1000 Then iWidth = 1000

                If iWidth > Me.Width Then
                    Me.Width = iWidth - 20
                    Me.CenterToScreen()
                End If
            End If
        End If

        ' Fetching runs on a separate thread so Load returns and the form can show its prompt
        ' while tracks are read.
        Dim objThread As New Threading.Thread(AddressOf LoadProc)
        objThread.Start()

    End Sub

    ''' <summary>
    ''' Builds the list for the current view type. In every view it collects the track types to
    ''' query and disconnects the tracker. It then fetches each type in turn, applies the row
    ''' filters and adds one row per surviving record, with the cTrackMasterRec kept as ItemData.
    ''' Finally it shows the list, or an error if the master could not be reached.
    ''' </summary>
    Private Sub LoadProc()
        Dim objClerkDB As New EposDatabase.cClerk
        Dim objDetailsRec As cTrackMasterRec
        Dim bLoop As Integer
        Dim objClerkRec As cClerkRec
        Dim objLineItem As RoundedListViewItem
        Dim szName As String
        Dim bConnectError As Boolean = False

        SafeSetControlVisible(RoundedListview1, False)

        ' Shown by the list when no rows survive filtering, so an empty result displays this text
        ' rather than an error.
        RoundedListview1.NoRecordsText = "No Tracks"
        RoundedListview1.ClearItems()
        RoundedListview1.ShowHeaders = True

        Dim objResults As cTracking.GetTracksListResult

        ' The three branches share the same fetch and filter steps. They differ in their columns,
        ' padding and the extra passcode filter. A change to filtering must be made in each
        ' branch.
        Select Case m_eViewType
            Case eViewType.eTracksWithCheckedinUsers
                Dim objTracking As New cTracking
                Dim szCurrency As String

                ' Column indices declared here match the SetItem indices used for each row below.
                RoundedListview1.AddCol(1, 1, "Table 99999", StringAlignment.Near, "Track")
                RoundedListview1.AddCol(2, 1, "XXXXXX", StringAlignment.Near, "Photo")
                RoundedListview1.AddCol(3, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Customer")
                RoundedListview1.AddCol(4, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Passphrase")
                RoundedListview1.AddCol(5, 1, "XXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Track Name")
                RoundedListview1.AddCol(6, 1, "999.99.", StringAlignment.Far, "Total")
                RoundedListview1.FixedColWidth(2)

                RoundedListview1.SizeToCols(3)
                Dim objCurrency As cGlobalSettings.cCurrencySettings
                Dim objGlobals As New EposDatabase.cGlobalSettings

                Dim bOpen As Boolean

                RoundedListview1.ItemPadding = 40

                '   Make a list of the tranasaction types we need to dump
                Dim collTypes As New ArrayList

                ' Collects the types to fetch. A specific m_Type gives a single query, and Unknown
                ' gives three. Rows are appended per type in list order, so with Unknown all clerk
                ' tracks come before tables, then tabs.
                objCurrency = CType(objGlobals.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrency), EposDatabase.cGlobalSettings.cCurrencySettings)
                If m_Type <> cTransaction.eTrackType.Unknown Then
                    collTypes.Add(m_Type)
                Else
                    collTypes.Add(cTransaction.eTrackType.Clerk)
                    collTypes.Add(cTransaction.eTrackType.Table)
                    collTypes.Add(cTransaction.eTrackType.Tab)
                End If

                ' The tracker is disconnected before the first query and again after the loop.
                objTracking.Disconnect()

                Dim objDetRec As cTrackMasterRec

                For Each bType As cTransaction.eTrackType In collTypes

                    ' One query per track type, using the global clerk, terminal and application
                    ' path together with m_objTrans.
                    objResults = objTracking.GetTracksList(bType, False, True, True, cLog.eLogType.eSys, gblOptions.objCurrentClerk, gblOptions.cThisECR, m_objTrans, False, gblOptions.szAppPath, -1L)

                    If objResults.m_arrTracks IsNot Nothing Then

                        ' A connection error is only examined when the returned list is empty. It
                        ' ends the loop at once, so later types are not queried and the error
                        ' screen replaces the list.
                        If objResults.m_arrTracks.Count > 0 Then

                            Dim objLocData As cTracking.cTrackLocAndData

                            ' Reads each entry by position from 1 to Count inclusive.
                            For bLoop = 1 To objResults.m_arrTracks.Count
                                objDetailsRec = objResults.m_arrTracks(bLoop)
                                ' A row is shown unless one of the following checks clears this
                                ' flag.
                                bOpen = True


                                If m_objDontShowTransaction IsNot Nothing Then
                                    If m_objDontShowTransaction.TransactionGUID = objDetailsRec.m_szFileName Then
                                        bOpen = False
                                    End If
                                End If

                                ' Records that do not report a valid open track are never listed,
                                ' whatever the other settings.
                                If objDetailsRec.ValidOpenTrack = False Then
                                    bOpen = False
                                End If

                                ' Ownership check: with current clerk 5, a track first sold by
                                ' clerk 7 is hidden. A track with m_lFirstClerkSoldItem 0, meaning
                                ' nothing sold yet, stays visible to everyone.
                                If bOpen AndAlso m_bOnlyShowMyOwnedTracks AndAlso m_objCurrentClerk IsNot Nothing Then
                                    If objDetailsRec.m_lFirstClerkSoldItem > 0 AndAlso m_objCurrentClerk.ClerkID <> objDetailsRec.m_lFirstClerkSoldItem Then
                                        bOpen = False
                                    End If
                                End If

                                If bOpen Then
                                    Dim szItem As String
                                    If objDetailsRec.m_iOnEcr > 0 Then
                                        szItem = cUsrTxt.Txt("Open On Terminal") & ": " & objDetailsRec.m_iOnEcr
                                    Else
                                        szItem = cUsrTxt.Txt("Available")
                                    End If

                                    objLineItem = New RoundedListViewItem

                                    ' Clerk tracks are named from the cached clerk record found by
                                    ' m_Offset. If none is found the name falls back to the word
                                    ' Clerk and the offset, for example "Clerk 12". Other types
                                    ' get their text from TrackTypeDescription.
                                    Select Case objDetailsRec.m_Type
                                        Case cTransaction.eTrackType.Clerk
                                            objClerkRec = objClerkDB.FindCache(objDetailsRec.m_Offset)
                                            If objClerkRec IsNot Nothing Then
                                                szName = objClerkRec.Description
                                            Else
                                                szName = cUsrTxt.Txt("Clerk") & " " & objDetailsRec.m_Offset
                                            End If

                                        Case Else
                                            szName = cTransaction.TrackTypeDescription(objDetailsRec.m_Type, objDetailsRec.m_Offset)

                                    End Select

                                    ' The photo is decoded from the record's base64 text into an
                                    ' image for column 2.
                                    Dim imgPhoto As Image = EposDatabase.cUtilities.ImageFromBase64String(objDetailsRec.Photo)

                                    objLineItem.SetItem(1, 1, szName)
                                    objLineItem.SetItem(2, 1, imgPhoto)
                                    objLineItem.SetItem(3, 1, objDetailsRec.CheckInName)
                                    objLineItem.SetItem(4, 1, objDetailsRec.PassPhrase)
                                    ' A web order name, when present, replaces the track
                                    ' description in the Track Name column.
                                    If objDetailsRec.WebOrderName.Length > 0 Then
                                        objLineItem.SetItem(5, 1, objDetailsRec.WebOrderName)
                                    Else
                                        objLineItem.SetItem(5, 1, objDetailsRec.TrackDescription)
                                    End If

                                    ' The total goes in as formatted text here, whereas the
                                    ' standard view passes the raw subtotal value.
                                    objLineItem.SetItem(6, 1, EposDatabase.cUtilities.FormatVal(objDetailsRec.m_dSubTotal))

                                    ' Keeping the record on the row lets OK, double-click and
                                    ' print recover it without a second lookup.
                                    objLineItem.ItemData = objDetailsRec
                                    RoundedListview1.AddItem(objLineItem)
                                End If
                            Next

                        Else
                            ' Sets the flag read after the Select Case, which switches the dialog
                            ' to the error screen.
                            If objResults.m_bConnectError Then
                                bConnectError = True
                                Exit For
                            End If
                        End If

                    End If
                Next

                objTracking.Disconnect()

            ' Same fetch, filters and columns as the checked-in view, plus the passcode check
            ' below.
            Case eViewType.eTracksWithPinCode
                Dim objTracking As New cTracking
                Dim szCurrency As String

                RoundedListview1.AddCol(1, 1, "Table 99999", StringAlignment.Near, "Track")
                RoundedListview1.AddCol(2, 1, "XXXXXX", StringAlignment.Near, "Photo")
                RoundedListview1.AddCol(3, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Customer")
                RoundedListview1.AddCol(4, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Passphrase")
                RoundedListview1.AddCol(5, 1, "XXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Track Name")
                RoundedListview1.AddCol(6, 1, "999.99.", StringAlignment.Far, "Total")
                RoundedListview1.FixedColWidth(2)

                RoundedListview1.SizeToCols(3)
                Dim objCurrency As cGlobalSettings.cCurrencySettings
                Dim objGlobals As New EposDatabase.cGlobalSettings

                Dim bOpen As Boolean

                RoundedListview1.ItemPadding = 40

                '   Make a list of the tranasaction types we need to dump
                Dim collTypes As New ArrayList

                objCurrency = CType(objGlobals.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrency), EposDatabase.cGlobalSettings.cCurrencySettings)
                If m_Type <> cTransaction.eTrackType.Unknown Then
                    collTypes.Add(m_Type)
                Else
                    collTypes.Add(cTransaction.eTrackType.Clerk)
                    collTypes.Add(cTransaction.eTrackType.Table)
                    collTypes.Add(cTransaction.eTrackType.Tab)
                End If

                objTracking.Disconnect()

                Dim objDetRec As cTrackMasterRec

                For Each bType As cTransaction.eTrackType In collTypes

                    ' Identical query to the checked-in view. Only the filtering after it differs.
                    objResults = objTracking.GetTracksList(bType, False, True, True, cLog.eLogType.eSys, gblOptions.objCurrentClerk, gblOptions.cThisECR, m_objTrans, False, gblOptions.szAppPath, -1L)

                    If objResults.m_arrTracks IsNot Nothing Then

                        If objResults.m_arrTracks.Count > 0 Then

                            Dim objLocData As cTracking.cTrackLocAndData

                            For bLoop = 1 To objResults.m_arrTracks.Count
                                objDetailsRec = objResults.m_arrTracks(bLoop)
                                bOpen = True


                                If m_objDontShowTransaction IsNot Nothing Then
                                    If m_objDontShowTransaction.TransactionGUID = objDetailsRec.m_szFileName Then
                                        bOpen = False
                                    End If
                                End If

                                If objDetailsRec.ValidOpenTrack = False Then
                                    bOpen = False
                                End If

                                ' Ownership filter, as in the checked-in view: another clerk's
                                ' track with a non-zero first clerk is hidden.
                                If bOpen AndAlso m_bOnlyShowMyOwnedTracks AndAlso m_objCurrentClerk IsNot Nothing Then
                                    If objDetailsRec.m_lFirstClerkSoldItem > 0 AndAlso m_objCurrentClerk.ClerkID <> objDetailsRec.m_lFirstClerkSoldItem Then
                                        bOpen = False
                                    End If
                                End If

                                ' Applied after the other checks and independent of them. Any
                                ' track with neither passcode nor passphrase is removed in this
                                ' view.
                                If objDetailsRec.HasPasscodeorPassphrase = False Then
                                    bOpen = False
                                End If

                                If bOpen Then
                                    Dim szItem As String
                                    If objDetailsRec.m_iOnEcr > 0 Then
                                        szItem = cUsrTxt.Txt("Open On Terminal") & ": " & objDetailsRec.m_iOnEcr
                                    Else
                                        szItem = cUsrTxt.Txt("Available")
                                    End If

                                    objLineItem = New RoundedListViewItem

                                    ' Clerk tracks use the cached clerk name or the "Clerk" plus
                                    ' offset fallback. Other types use TrackTypeDescription.
                                    Select Case objDetailsRec.m_Type
                                        Case cTransaction.eTrackType.Clerk
                                            objClerkRec = objClerkDB.FindCache(objDetailsRec.m_Offset)
                                            If objClerkRec IsNot Nothing Then
                                                szName = objClerkRec.Description
                                            Else
                                                szName = cUsrTxt.Txt("Clerk") & " " & objDetailsRec.m_Offset
                                            End If

                                        Case Else
                                            szName = cTransaction.TrackTypeDescription(objDetailsRec.m_Type, objDetailsRec.m_Offset)

                                    End Select

                                    Dim imgPhoto As Image = EposDatabase.cUtilities.ImageFromBase64String(objDetailsRec.Photo)

                                    objLineItem.SetItem(1, 1, szName)
                                    objLineItem.SetItem(2, 1, imgPhoto)
                                    objLineItem.SetItem(3, 1, objDetailsRec.CheckInName)
                                    objLineItem.SetItem(4, 1, objDetailsRec.PassPhrase)
                                    ' Web order name takes precedence over the track description
                                    ' when it is non-empty.
                                    If objDetailsRec.WebOrderName.Length > 0 Then
                                        objLineItem.SetItem(5, 1, objDetailsRec.WebOrderName)
                                    Else
                                        objLineItem.SetItem(5, 1, objDetailsRec.TrackDescription)
                                    End If

                                    objLineItem.SetItem(6, 1, EposDatabase.cUtilities.FormatVal(objDetailsRec.m_dSubTotal))

                                    ' The record is stored on the row so the selection and print
                                    ' handlers can read it back.
                                    objLineItem.ItemData = objDetailsRec
                                    RoundedListview1.AddItem(objLineItem)
                                End If
                            Next

                        Else
                            ' An empty list together with a connection error stops the loop and
                            ' triggers the error screen.
                            If objResults.m_bConnectError Then
                                bConnectError = True
                                Exit For
                            End If
                        End If

                    End If
                Next

                objTracking.Disconnect()

            ' Standard view with eight columns: status, totals, item and cover counts, suspension
            ' and the last terminal.
            Case Else
                Dim objTracking As New cTracking
                Dim szCurrency As String

                RoundedListview1.AddCol(1, 1, "XXXXXXXXXX", StringAlignment.Near, "Track")
                RoundedListview1.AddCol(2, 1, "XXXXXXX", StringAlignment.Near, "Status")
                RoundedListview1.AddCol(3, 1, "XXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Track Name")
                RoundedListview1.AddCol(4, 1, "999.99.", StringAlignment.Far, "Total")
                RoundedListview1.AddCol(5, 1, "99.", StringAlignment.Far, "Items")
                RoundedListview1.AddCol(6, 1, "99.", StringAlignment.Far, "Covers")
                RoundedListview1.AddCol(7, 1, "XXXXXX", StringAlignment.Near, "Suspended")
                RoundedListview1.AddCol(8, 1, "999.", StringAlignment.Near, "Last Ecr")

                RoundedListview1.SizeToCols(3)
                Dim objCurrency As cGlobalSettings.cCurrencySettings
                Dim objGlobals As New EposDatabase.cGlobalSettings

                Dim bOpen As Boolean

                ' Tighter row padding than the two photo views, which use 40.
                RoundedListview1.ItemPadding = 15

                '   Make a list of the tranasaction types we need to dump
                Dim collTypes As New ArrayList

                objCurrency = CType(objGlobals.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrency), EposDatabase.cGlobalSettings.cCurrencySettings)
                ' Same type list as the other views: one type, or Clerk, Table and Tab when m_Type
                ' is Unknown.
                If m_Type <> cTransaction.eTrackType.Unknown Then
                    collTypes.Add(m_Type)
                Else
                    collTypes.Add(cTransaction.eTrackType.Clerk)
                    collTypes.Add(cTransaction.eTrackType.Table)
                    collTypes.Add(cTransaction.eTrackType.Tab)
                End If

                objTracking.Disconnect()

                Dim objDetRec As cTrackMasterRec

                For Each bType As cTransaction.eTrackType In collTypes

                    ' One query per track type with the same arguments as the other views.
                    objResults = objTracking.GetTracksList(bType, False, True, True, cLog.eLogType.eSys, gblOptions.objCurrentClerk, gblOptions.cThisECR, m_objTrans, False, gblOptions.szAppPath, -1L)

                    If objResults.m_arrTracks IsNot Nothing Then

                        If objResults.m_arrTracks.Count > 0 Then
                            Dim objLocData As cTracking.cTrackLocAndData

                            For bLoop = 1 To objResults.m_arrTracks.Count
                                objDetailsRec = objResults.m_arrTracks(bLoop)
                                bOpen = True

                                If m_objDontShowTransaction IsNot Nothing Then
                                    If m_objDontShowTransaction.TransactionGUID = objDetailsRec.m_szFileName Then
                                        bOpen = False
                                    End If
                                End If

                                If objDetailsRec.ValidOpenTrack = False Then
                                    bOpen = False
                                End If

                                ' Ownership filter: a track stays visible if its first clerk is
                                ' unset or matches the current clerk.
                                If bOpen AndAlso m_bOnlyShowMyOwnedTracks AndAlso m_objCurrentClerk IsNot Nothing Then
                                    If objDetailsRec.m_lFirstClerkSoldItem > 0 AndAlso m_objCurrentClerk.ClerkID <> objDetailsRec.m_lFirstClerkSoldItem Then
                                        bOpen = False
                                    End If
                                End If

                                If bOpen Then
                                    Dim szItem As String
                                    ' Status text: a track open on another terminal shows its
                                    ' number, for example "Open On Terminal: 3". Otherwise it
                                    ' shows "Available".
                                    If objDetailsRec.m_iOnEcr > 0 Then
                                        szItem = cUsrTxt.Txt("Open On Terminal") & ": " & objDetailsRec.m_iOnEcr
                                    Else
                                        szItem = cUsrTxt.Txt("Available")
                                    End If

                                    objLineItem = New RoundedListViewItem

                                    ' Name column: the cached clerk description, the "Clerk" plus
                                    ' offset fallback, or TrackTypeDescription for tables and
                                    ' tabs.
                                    Select Case objDetailsRec.m_Type
                                        Case cTransaction.eTrackType.Clerk
                                            objClerkRec = objClerkDB.FindCache(objDetailsRec.m_Offset)
                                            If objClerkRec IsNot Nothing Then
                                                szName = objClerkRec.Description
                                            Else
                                                szName = cUsrTxt.Txt("Clerk") & " " & objDetailsRec.m_Offset
                                            End If

                                        Case Else
                                            szName = cTransaction.TrackTypeDescription(objDetailsRec.m_Type, objDetailsRec.m_Offset)

                                    End Select

                                    objLineItem.SetItem(1, 1, szName)
                                    ' Status text built above goes into column 2.
                                    objLineItem.SetItem(2, 1, szItem)
                                    If objDetailsRec.WebOrderName.Length > 0 Then
                                        objLineItem.SetItem(3, 1, objDetailsRec.WebOrderName)
                                    Else
                                        objLineItem.SetItem(3, 1, objDetailsRec.TrackDescription)
                                    End If

                                    objLineItem.SetItem(4, 1, objDetailsRec.m_dSubTotal)
                                    objLineItem.SetItem(5, 1, objDetailsRec.PLUCount)

                                    ' Covers are only written when positive, so a track with zero
                                    ' covers leaves that cell blank.
                                    If objDetailsRec.m_lCovers > 0 Then objLineItem.SetItem(6, 1, objDetailsRec.m_lCovers)

                                    ' Suspended column shows the translated Yes or No from
                                    ' m_bSaleSuspend.
                                    If objDetailsRec.m_bSaleSuspend Then
                                        objLineItem.SetItem(7, 1, cUsrTxt.Txt("Yes"))
                                    Else
                                        objLineItem.SetItem(7, 1, cUsrTxt.Txt("No"))
                                    End If
                                    objLineItem.SetItem(8, 1, objDetailsRec.m_iLastEcrStored)

                                    ' The record is attached as ItemData for later selection and
                                    ' printing.
                                    objLineItem.ItemData = objDetailsRec
                                    RoundedListview1.AddItem(objLineItem)
                                End If
                            Next

                        Else
                            ' An empty result with a connection error ends the type loop and sends
                            ' the dialog to the error screen.
                            If objResults.m_bConnectError Then
                                bConnectError = True
                                Exit For
                            End If
                        End If

                    End If
                Next

                objTracking.Disconnect()

        End Select

        ' The list's beep follows the terminal's disable flag. Without a current terminal the beep
        ' setting is not changed.
        If gblOptions.cThisECR IsNot Nothing Then RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eDisableIRCListBeep)

        ' On a connection error the list stays hidden and only an exit button is offered. Rows
        ' added for earlier types are not shown.
        If bConnectError Then
            Title = "Error"
            Prompt = "Failed To Connect To Master Terminal"
            Me.WantExitButton = True

        Else

            ' Printing is offered only when at least one row exists and the terminal has a receipt
            ' printer configured.
            If RoundedListview1.ItemsCount > 0 Then
                If gblOptions.cThisECR.ReceiptPrinter > 0 Then Me.WantPrintButton = True
                RoundedListview1.AutoSetColWidths()

            End If

            SafeSetControlVisible(RoundedListview1, True)
            RoundedListview1.SafeInvalidate()
        End If

        ' The auto-close timeout is set on both the error and the success path.
        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

    End Sub

    ''' <summary>
    ''' Read by the caller after the dialog closes. It is Nothing after Cancel or when no row was
    ''' chosen.
    ''' </summary>
    Public ReadOnly Property SelectedTrack As EposDatabase.cTrackMasterRec
        Get
            Return m_objSelectedItem
        End Get
    End Property
    ''' <summary>
    ''' Stores the filters and view settings read later by LoadProc, then sets the title from the
    ''' track type and m_bAllowOpen. Fetching waits until Load, so a constructed but unshown form
    ''' does no queries.
    ''' </summary>
    Public Sub New(ByVal eType As EposDatabase.cTransaction.eTrackType, ByVal objDONTShowTransaction As EposDatabase.cTransaction, _
                   ByVal bAllowOpen As Boolean, ByVal bOnlyShowMyOwnedTracks As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                   ByVal eNumViewType As frmIRCTrackSelect.eViewType, ByVal collTracks As ArrayList, ByRef objTrans As EposDatabase.cTransaction)

        InitializeComponent()
        SetControlFonts()

        m_objTrans = objTrans
        m_collTracks = collTracks
        m_eViewType = eNumViewType
        m_Type = eType
        m_objDontShowTransaction = objDONTShowTransaction
        m_bAllowOpen = bAllowOpen
        m_bOnlyShowMyOwnedTracks = bOnlyShowMyOwnedTracks
        m_objCurrentClerk = objCurrentClerk
        ' With m_bAllowOpen the title asks for a choice, such as "Select Table". Otherwise it
        ' names the list, such as "Tables". An Unknown type gets the generic track wording.
        If m_bAllowOpen Then
            Select Case m_Type
                Case EposDatabase.cTransaction.eTrackType.Clerk
                    Title = cUsrTxt.Txt("Select Clerk")
                Case EposDatabase.cTransaction.eTrackType.Table
                    Title = cUsrTxt.Txt("Select Table")
                Case EposDatabase.cTransaction.eTrackType.Tab
                    Title = cUsrTxt.Txt("Select Tab")

                Case Else
                    Title = cUsrTxt.Txt("Select Track")

            End Select
        Else
            Select Case m_Type
                Case EposDatabase.cTransaction.eTrackType.Clerk
                    Title = cUsrTxt.Txt("Clerks")
                Case EposDatabase.cTransaction.eTrackType.Table
                    Title = cUsrTxt.Txt("Tables")
                Case EposDatabase.cTransaction.eTrackType.Tab
                    Title = cUsrTxt.Txt("Tabs")

                Case Else
                    Title = cUsrTxt.Txt("Tracks")

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Cancel from the list closes with Cancel and leaves m_objSelectedItem unchanged.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub


    ''' <summary>
    ''' Double-click selects only when m_bAllowOpen is set. Otherwise the list can be browsed
    ''' without choosing.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If m_bAllowOpen = True Then
            m_objSelectedItem = Nothing
            If e.Item IsNot Nothing Then
                ' The row's ItemData is the cTrackMasterRec attached in LoadProc, so the cast
                ' recovers the listed record.
                m_objSelectedItem = CType(e.Item.ItemData, EposDatabase.cTrackMasterRec)
                CloseForm(System.Windows.Forms.DialogResult.OK)
            End If
        End If
    End Sub

    ''' <summary>
    ''' OK returns the highlighted row's record and closes with OK, regardless of m_bAllowOpen. With
    ''' nothing highlighted the selection is cleared and the form stays open.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

        Dim szName As String
        Dim objClerkRec As EposDatabase.cClerkRec

        objItem = RoundedListview1.SelectedItem
        m_objSelectedItem = Nothing
        If objItem IsNot Nothing Then
            m_objSelectedItem = CType(objItem.ItemData, EposDatabase.cTrackMasterRec)
            CloseForm(System.Windows.Forms.DialogResult.OK)
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Builds an Open Tracks report with one line per listed row, in list order. It renders the
    ''' report into a 600-wide view and prints it on the terminal's receipt printer. Only rows that
    ''' passed the LoadProc filters are printed.
    ''' </summary>
    Private Sub frmIRCTrackSelect_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        Dim objTracks As EposDatabase.cTrackMasterRec

        Dim objBatchReports As New EposDatabase.cReportSummary
        Dim objRec As EposDatabase.cReportTotalsRec
        Dim lSequence As Long = 1

        Dim objReportView As New CustomControl.ReportView
        objReportView.Width = 600

        Dim objT As New EposDatabase.cReportTotals
        Dim objRepDef As New EposDatabase.cReportTotals.cReports(EposDatabase.cReportTotals.eNumReports.eOpenTracks, "Open Tracks", True, EposDatabase.cReportTotals.eNumMainOffsetTypes.eNotUsed, _
                                                                 EposDatabase.cReportTotals.eNumMainOffsetTypes.eNotUsed, EposDatabase.cReportTotals.eNumMainOffsetTypes.eNotUsed, False, EposDatabase.cReportTotals.eNumMainOffsetTypes.eNotUsed, EposDatabase.cReportTotals.eNumMainOffsetTypes.eNotUsed, _
                                                                 EposDatabase.cReportTotals.eNumMainOffsetTypes.eNotUsed, True, True, False)

        ' Each record's text comes from its ReplyString for this terminal. Quantity, value and
        ' weight are zero, so the report carries text lines only.
        For Each Item As RoundedListViewItem In RoundedListview1.Items

            objTracks = CType(Item.ItemData, EposDatabase.cTrackMasterRec)
            objRec = New EposDatabase.cReportTotalsRec
            objRec.EcrNo = gblOptions.cThisECR.EcrNo
            ' The sequence starts at 1 and rises by one per row, giving each report line a
            ' distinct offset that follows the list order.
            objRec.ReportOffset = lSequence
            objRec.ReportType = EposDatabase.cReportTotals.eNumReports.eOpenTracks
            objRec.RepQuantity = 0
            objRec.RepValue = 0
            objRec.RepWeight = 0
            objRec.SubReportOffset = 0
            objRec.SubReportOffset2 = 0
            objRec.JournalText = objTracks.ReplyString(gblOptions.cThisECR.EcrNo)

            objBatchReports.AddRec(objRepDef, objRec, 0)
            lSequence += 1

        Next

        Dim objBat As New EposDatabase.cBatchReportsDetRec
        objBat.m_eReportType = EposDatabase.cReportTotals.eNumReports.eOpenTracks

        ' Renders the collected records into objReportView, which CreatePrintDoc then reads.
        objBatchReports.MakeReport(objReportView, Nothing, objBat, "", 12, True, gblOptions.cThisECR, False, 0, Nothing, gblOptions.cThisECR, False)

        Dim objPrintDoc As New cPrintDocument

        objPrintDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter

        '   Vital line to get the doc size
        If cPrinting.CreatePrintDoc(objPrintDoc, objReportView, gblOptions.objCurrentClerk) > 0 Then
            objPrintDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR, True, Nothing, 1)
        End If
        ' The report view is disposed whether or not a document was printed.
        objReportView.Dispose()
        objReportView = Nothing


    End Sub

    ''' <summary>
    ''' The form's own cancel closes with Cancel and leaves the selection untouched, as with the
    ''' list's cancel.
    ''' </summary>
    Private Sub frmIRCTrackSelect_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

End Class
