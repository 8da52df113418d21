''' <summary>
''' Lets the user pick programs and then a source terminal, downloads those programs from that
''' terminal over TCP on a worker thread, and loads them into the local database. In the interactive
''' path, InitList(eProgram) shows a toggle list of program items gathered from every registered
''' recordset type. The first OK stores the toggled items and switches the list to terminals. The
''' second OK reads the chosen terminal and starts GetProgramData on a new thread. GetPrograms takes
''' the same path without user input: it builds the selection itself, sets m_bOnThread and jumps
''' straight to the terminal stage. The worker reports progress through Invoke wrappers, and the
''' threads share m_arrSelectedPrograms, m_lFromEcr, m_eCurrentType and m_bOnThread.
''' </summary>
Public Class frmGetProgram

#Region "Fields"

    ''' <summary>
    ''' Holds list items whose ItemData is a cProgInfo. SetSelectedPrograms or GetPrograms fills it,
    ''' and GetProgramData on the worker thread and ProgramSelected read it.
    ''' </summary>
    Private m_arrSelectedPrograms As ArrayList
    ''' <summary>
    ''' True when GetPrograms drives the form. GetProgramData then pauses one second before starting
    ''' and uses SetButtonsNormal2 on failure, and DoOnOKPressedProc does not overwrite m_lFromEcr
    ''' with the list selection.
    ''' </summary>
    Private m_bOnThread As Boolean = False
    ''' <summary>
    ''' Terminal to download from. DoOnOKPressedProc starts the download only when this is above 0;
    ''' 0 or -1 sends it back to the list.
    ''' </summary>
    Private m_lFromEcr As Integer
    ''' <summary>
    ''' Current list stage, which the OK and Cancel handlers use to decide whether to move to the
    ''' other stage or to act.
    ''' </summary>
    Private m_eCurrentType As eGetSelection

    Public Enum eGetSelection
        eTills = 0
        eProgram
    End Enum

    ''' <summary>
    ''' Each delegate lets the matching UI helper call itself again on the form's thread when it is
    ''' reached from the worker thread.
    ''' </summary>
    Private Delegate Sub DelegateSetButtonsNormal2()
    Private Delegate Sub DelegateSetButtonsNormal()
    Private Delegate Sub DelegateSetCursor(ByVal eMode As Cursor)
    Private Delegate Sub DelegateUpdateMessage(ByVal szText As String, ByVal iDelay As Integer)
    Private Delegate Function DelegateShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal bShowTakeOffLine As Boolean) As PosLink.frmPopupBase.eButtonSelected

    ''' <summary>
    ''' Kept as a field so SafeShowMsgBox can pass it to Invoke when it marshals itself.
    ''' </summary>
    Private InvokeShowMsgBox As New DelegateShowMsgBox(AddressOf SafeShowMsgBox)

#End Region 'Fields

#Region "Properties"

#End Region ' Properties

#Region "Private Methods"

    ''' <summary>
    ''' Shows a Retry/Abort prompt, with Take Offline as an optional third button, and returns the
    ''' button pressed. Off the UI thread it calls itself through Invoke and unwraps the Object
    ''' result.
    ''' </summary>
    Private Function SafeShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal bShowTakeOffLine As Boolean) As PosLink.frmPopupBase.eButtonSelected
        If InvokeRequired Then
            Dim Result As Object = Nothing
            ' The default is eButton2 (Abort), so if Invoke throws or returns something else, the
            ' retry loops in GetProgramData exit instead of prompting again.
            Dim Selected As PosLink.frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton2

            Try
                Result = Invoke(InvokeShowMsgBox,
                                New Object() {szTitle,
                                              szMessage,
                                              bShowTakeOffLine})
            Catch ex As Exception
            End Try

            ' Only a real eButtonSelected value replaces the Abort default.
            If Result IsNot Nothing AndAlso TypeOf (Result) Is PosLink.frmPopupBase.eButtonSelected Then
                Selected = CType(Result, PosLink.frmPopupBase.eButtonSelected)
            End If

            Return Selected
        Else
            Dim frmMessage As New frmMsgBox(szTitle, szMessage)

            ' Button 1 is Retry and button 2 is Abort. GetProgramData treats eButton2 as abort and
            ' any other value as retry.
            frmMessage.ButtonText(1, EposDatabase.cUsrTxt.Txt("Retry"))
            frmMessage.ButtonText(2, EposDatabase.cUsrTxt.Txt("Abort"))

            If bShowTakeOffLine = True Then
                ' Only the connect prompt passes True. Pressing this button returns eButton3,
                ' which GetProgramData handles by taking the terminal offline.
                frmMessage.ButtonText(3, EposDatabase.cUsrTxt.Txt("Take Offline"))
            End If

            frmMessage.ShowDialog()

            ' Read before Dispose, because the selection is stored on the dialog being disposed.
            Dim eResult As PosLink.frmPopupBase.eButtonSelected = frmMessage.ButtonSelected

            frmMessage.Dispose()
            frmMessage = Nothing

            Return eResult
        End If
    End Function

    ''' <summary>
    ''' Returns True if any selected item's cProgInfo has the given program number. Returns False
    ''' when no selection has been made yet.
    ''' </summary>
    Public Function ProgramSelected(ByVal eProg As EposDatabase.cProgramItems.enumProgramOptions) As Boolean
        If Not m_arrSelectedPrograms Is Nothing Then
            For Each oItem As CustomControl.RoundedListview.RoundedListViewItem In m_arrSelectedPrograms
                If CType(oItem.ItemData, EposDatabase.cRecordset.cProgInfo).ProgramNo = eProg Then Return True
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Shows status text and then blocks for iDelay milliseconds so the text stays visible. Off the
    ''' UI thread it calls itself through Invoke, so the sleep also runs on the UI thread. For
    ''' example, 2000 holds the form for about two seconds, while 2 or 3 does little more than
    ''' repaint.
    ''' </summary>
    Private Sub UpdateMessage(ByVal szText As String, ByVal iDelay As Integer)
        If Me.lblMessage Is Nothing Then
            Exit Sub
        End If
        If lblMessage.InvokeRequired Then
            Dim oDelegate As New DelegateUpdateMessage(AddressOf UpdateMessage)

            Try
                lblMessage.Invoke(oDelegate,
                                New Object() {szText,
                                              iDelay})
            Catch ex As Exception
            End Try
        Else
            lblMessage.Text = szText
            ' Update repaints the label at once; otherwise the Sleep below would hold back the
            ' paint.
            lblMessage.Update()
            System.Threading.Thread.Sleep(iDelay)
        End If

    End Sub

    ''' <summary>
    ''' Sets the form cursor on the UI thread. Exceptions from Invoke are ignored.
    ''' </summary>
    Private Sub SetCursor(ByVal eMode As Cursor)
        If Me.InvokeRequired Then
            Dim oDelegate As New DelegateSetCursor(AddressOf SetCursor)

            Try
                Me.Invoke(oDelegate,
                                New Object() {eMode})
            Catch ex As Exception
            End Try
        Else
            Me.Cursor = eMode
        End If
    End Sub

    ''' <summary>
    ''' Failure layout for the interactive path: the list is shown again and the status label and
    ''' progress bar are hidden.
    ''' </summary>
    Private Sub SetButtonsNormal()
        If Me.InvokeRequired Then
            Dim oDelegate As New DelegateSetButtonsNormal(AddressOf SetButtonsNormal)

            Try
                Me.Invoke(oDelegate)
            Catch ex As Exception
            End Try
        Else
            btnOK.Visible = False
            btnExit.Visible = False
            RoundedListview1.Visible = True
            UpdateMessage(String.Empty, 0)
            lblMessage.Visible = False
            ProgressBar1.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Failure layout for the GetPrograms path: the list stays hidden, only Exit is shown, and
    ''' AutoCloseTimeOut, which GetPrograms set to 0, is set to 20.
    ''' </summary>
    Private Sub SetButtonsNormal2()
        If Me.InvokeRequired Then
            Dim oDelegate As New DelegateSetButtonsNormal2(AddressOf SetButtonsNormal2)

            Try
                Me.Invoke(oDelegate)
            Catch ex As Exception
            End Try
        Else
            MyBase.AutoCloseTimeOut = 20
            btnOK.Visible = False
            btnExit.Visible = True
            RoundedListview1.Visible = False
            ProgressBar1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and does the whole transfer. It splits the selection into dump
    ''' programs and image programs, finds the terminal, refuses offline terminals, connects with a
    ''' retry prompt, and saves each dump as szAppPath &amp;
    ''' "&lt;Description&gt;-&lt;terminal&gt;.SQL". It then fetches the image sets, disconnects,
    ''' reads each dump into the database, refreshes the caches of the loaded tables and deletes the
    ''' files. The form closes with OK only if bGetFailed stays False.
    ''' </summary>
    Private Sub GetProgramData()

        Dim oRecMain As New EposDatabase.cRecordset
        Dim arrImageProgs As New ArrayList
        Dim szProgs As String = String.Empty
        Dim oProgInfo As EposDatabase.cRecordset.cProgInfo
        Dim arrProgs As New ArrayList
        Dim bGetFailed As Boolean = False

        ' In the GetPrograms path this thread starts before ShowDialog is called, so the pause
        ' gives the dialog a moment to open before UI calls are marshalled to it.
        If m_bOnThread Then System.Threading.Thread.Sleep(1000)

        ' Image programs are fetched with GetImages or GetFile instead of as SQL dumps, so they go
        ' into a separate list.
        For Each oLVItem As CustomControl.RoundedListview.RoundedListViewItem In m_arrSelectedPrograms

            oProgInfo = CType(oLVItem.ItemData, EposDatabase.cRecordset.cProgInfo)

            If oProgInfo.IsImageProgram = False Then
                szProgs &= CStr(oProgInfo.ProgramNo) & ","
                arrProgs.Add(oProgInfo)
            Else
                arrImageProgs.Add(oProgInfo)
            End If

        Next

        ' An empty selection fails with a two-second message, and no connection is attempted.
        If arrProgs.Count = 0 AndAlso arrImageProgs.Count = 0 Then
            UpdateMessage(EposDatabase.cUsrTxt.Txt("No Programs Selected"), 2000)
            bGetFailed = True
        End If

        If bGetFailed = False Then

            Dim oTCPClient As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
            Dim szFile As String = String.Empty
            Dim oIRC As EposDatabase.cECRRec = Nothing
            Dim bOk As Boolean
            Dim bAborted As Boolean = False

            'lets just make sure for once and for all....!!!

            oIRC = EposDatabase.cIRCFile.FindTerminal(m_lFromEcr, gblOptions.cThisECR)

            ' A Nothing result means the terminal is not in the network, which the final Else
            ' handles.
            If Not oIRC Is Nothing Then

                ' Offline terminals are refused before any connect attempt.
                If oIRC.OnLine = True Then
                    UpdateMessage(EposDatabase.cUsrTxt.Txt("Connecting To") & ": " & oIRC.FormattedDescription, 3)
                    bOk = False

                    ' Calls Connect, passing 16000, until it succeeds or the user picks Abort
                    ' (eButton2) or Take Offline (eButton3). Retry, or any other result, loops
                    ' again.
                    Do Until bOk

                        bOk = oTCPClient.Connect(oIRC, 16000)

                        If bOk = False Then

                            Select Case SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Comms Error"),
                                                       EposDatabase.cUsrTxt.Txt("Cannot Connect To") & vbNewLine & oIRC.FormattedDescriptionWithIP,
                                                       True)

                                Case frmPopupBase.eButtonSelected.eButton2
                                    Exit Do
                                Case frmPopupBase.eButtonSelected.eButton3
                                    ' The loop ends with bOk False, which leads to the failure
                                    ' branch below.
                                    EposDatabase.cIRCFile.TakeOffLine(oIRC)
                                    Exit Do
                                Case Else
                                    ' Stay in Loop
                            End Select

                        End If

                    Loop

                    If bOk = True Then

                        Me.Title = "Getting Program From: " & oIRC.FormattedDescription

                        ' Each program is requested until a non-empty path comes back. The save
                        ' path must match the one built for ReadDump further down.
                        If arrProgs.Count > 0 Then
                            For Each oProgInfo In arrProgs
                                szFile = String.Empty
                                ' An empty szFile means the request failed. Abort sets bAborted
                                ' and bGetFailed, and the Exit For below then skips the remaining
                                ' programs; any other button retries.
                                Do Until szFile.Length > 0
                                    UpdateMessage(EposDatabase.cUsrTxt.Txt("Requesting Program") & " " & oProgInfo.Description, 3)
                                    szFile = oTCPClient.GetProgram(m_lFromEcr, CStr(oProgInfo.ProgramNo), 60, gblOptions.szAppPath & oProgInfo.Description & "-" & m_lFromEcr & ".SQL")

                                    If szFile.Length > 0 Then
                                        UpdateMessage(EposDatabase.cUsrTxt.Txt("Got Program") & " " & oProgInfo.Description, 3)
                                    Else
                                        Select Case SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Comms Error"),
                                                                    EposDatabase.cUsrTxt.Txt("Failed to Get Program") & vbNewLine & oProgInfo.Description,
                                                                    False)

                                            Case frmPopupBase.eButtonSelected.eButton2
                                                bAborted = True
                                                bGetFailed = True
                                                Exit Do
                                            Case Else

                                                'Stay in Loop
                                        End Select
                                    End If

                                Loop

                                If bAborted = True Then Exit For

                            Next

                        End If

                        ' Image programs are skipped after an abort. Each image program number
                        ' fetches a fixed set of image types, and program numbers with no Case are
                        ' ignored.
                        If Not bAborted AndAlso arrImageProgs.Count > 0 Then
                            For Each oProgInfo In arrImageProgs

                                Select Case oProgInfo.ProgramNo

                                    Case EposDatabase.cProgramItems.enumProgramOptions.eProgTenderImages

                                        ' lblMessage is passed so that GetImages can report its
                                        ' own progress.
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.TickSparkle, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.TickSnake, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.TickStripe, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.Tender_Denomination_Images, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.Tender_Denomination_Images_Jpg, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.EFT_APK_FLAGS, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.Coin_Denomination_Images_Jpg, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.Image_Config_Xml, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.Till_Receipt_Logo, lblMessage, True)
                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.Coin_Selector_Logo, lblMessage, True)

                                    Case EposDatabase.cProgramItems.enumProgramOptions.eProgParkingImages

                                        oTCPClient.GetImages(EposDatabase.cImages.eImageType.ParkingImages, lblMessage, True)

                                    Case EposDatabase.cProgramItems.enumProgramOptions.eProgUserText
                                        oTCPClient.GetFile("UserText.txt", String.Empty, gblOptions.szAppPath & "UserText.txt")
                                End Select

                            Next
                        End If
                    Else
                        ' Reached after Abort or Take Offline in the connect loop.
                        UpdateMessage("Failed To Connect To " & oIRC.FormattedDescription, 3)
                        bAborted = True
                        szFile = String.Empty
                        bGetFailed = True
                    End If

                    ' Runs whether or not the connect succeeded.
                    oTCPClient.Disconnect()

                Else
                    'refuse to get a program from off-line tills
                    bAborted = True
                    szFile = String.Empty
                    bGetFailed = True
                    UpdateMessage(oIRC.FormattedDescription & " " & "Is OffLine", 3)

                End If

                ' Dumps are read only when nothing was aborted. A failed read of one file sets
                ' bGetFailed, but the remaining files are still processed.
                If Not bAborted Then

                    If arrProgs.Count > 0 Then

                        Dim oRec As New EposDatabase.cRecordset

                        SetCursor(Cursors.WaitCursor)
                        UpdateMessage(EposDatabase.cUsrTxt.Txt("Reading Program"), 3)
                        For Each oProgInfo In arrProgs

                            ' Same path that GetProgram saved the file to.
                            Dim szFN As String = gblOptions.szAppPath & oProgInfo.Description & "-" & m_lFromEcr & ".SQL"

                            ' ReadDump reports the table names found in arrClasses and a count in
                            ' lErrors. An arrClasses of Nothing means the file could not be read.
                            With oRec.ReadDump(szFN,
                                                Me.ProgressBar1,
                                                Me.lblMessage,
                                                gblOptions.arrDataBaseTypes,
                                                True,
                                                gblOptions.cThisECR,
                                                False)

                                If Not .arrClasses Is Nothing Then

                                    ' Errors only produce a message: the tables are still cached
                                    ' and bGetFailed is not set, so the form can still close with
                                    ' OK.
                                    If .lErrors > 0 Then
                                        UpdateMessage(EposDatabase.cUsrTxt.Txt("Failed To Read Program") & " " & oProgInfo.Description & vbNewLine & CStr(.lErrors) & " " & EposDatabase.cUsrTxt.Txt("Errors"), 2000)
                                    End If

                                    ' For each table name in the dump, an instance of each
                                    ' registered type is created until one has a matching
                                    ' TableName, ignoring case, and its cache is then refreshed.
                                    ' Names that match no type are skipped.
                                    For Each sClassName As String In .arrClasses
                                        For Each x As Type In gblOptions.arrDataBaseTypes
                                            oRecMain = CType(Activator.CreateInstance(x.UnderlyingSystemType), EposDatabase.cRecordset)

                                            If sClassName.ToUpper = oRecMain.TableName.ToUpper Then
                                                UpdateMessage(EposDatabase.cUsrTxt.Txt("Caching") & " " & oRecMain.TableName, 2)
                                                oRecMain.Cache()

                                                ' When the clerk security table is reloaded, the
                                                ' current clerk's security record is looked up again
                                                ' in the new cache so that changed levels apply at
                                                ' once.
                                                If TypeOf (oRecMain) Is EposDatabase.cClerkSecurity Then
                                                    If Not gblOptions.objCurrentClerk Is Nothing Then
                                                        'Refresh current clerks security recordset after getting program 
                                                        'so any new security levels come into effect
                                                        Dim lSecurityLevel As Long = gblOptions.objCurrentClerk.SecurityLevel(gblOptions.cThisECR)
                                                        Dim cs As New EposDatabase.cClerkSecurity
                                                        gblOptions.objClerkSecurity = cs.FindCache(lSecurityLevel)
                                                        cs.Close()
                                                    End If
                                                End If

                                                ' Only the first matching type is cached for each
                                                ' table name.
                                                Exit For
                                            End If
                                        Next
                                    Next

                                Else
                                    UpdateMessage(EposDatabase.cUsrTxt.Txt("Failed To Read File"), 2000)
                                    bGetFailed = True
                                End If

                                ' The dump is deleted whether or not it was read.
                                EposDatabase.cUtilities.DeleteFile(szFN)

                            End With

                        Next

                        SetCursor(Cursors.Default)
                    End If

                End If

            Else
                ' Terminal not found in the network.
                bGetFailed = True
                UpdateMessage(EposDatabase.cUsrTxt.Txt("Cannot Find Terminal") & " " & CStr(m_lFromEcr) & " " & EposDatabase.cUsrTxt.Txt("In Network"), 2000)
            End If

        End If

        ' Closes with OK only if no step set bGetFailed; otherwise the failure layout chosen by
        ' m_bOnThread is shown.
        If bGetFailed = False Then
            CloseForm(System.Windows.Forms.DialogResult.OK)
        Else
            If m_bOnThread = True Then
                SetButtonsNormal2()
            Else
                SetButtonsNormal()
            End If
        End If

    End Sub

#End Region ' Private Methods

#Region "Public Methods"


    ''' <summary>
    ''' Stores the initial selection and terminal and sets up three list columns. The list stays
    ''' empty until InitList is called.
    ''' </summary>
    Public Sub New(ByVal arrSelectedPrograms As ArrayList,
                   ByVal lTill As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()
        Me.Title = EposDatabase.cUsrTxt.Txt("Select Program")
        m_arrSelectedPrograms = arrSelectedPrograms
        m_lFromEcr = lTill 'used for FUll TILL PROG DOWNLOAD only
        RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.BeepDisabled)

        RoundedListview1.AddCol(1, 1, "XXX", StringAlignment.Near, "")
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "")
        RoundedListview1.AddCol(3, 1, "XXXXX", StringAlignment.Near, "")
        RoundedListview1.ItemPadding = 10

        If Not gblOptions.cThisECR Is Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.BeepDisabled)
        End If

    End Sub

    ''' <summary>
    ''' Must run before InitList switches to the terminal stage, because ClearItems empties the list
    ''' the toggles are read from.
    ''' </summary>
    Public Sub SetSelectedPrograms()
        m_arrSelectedPrograms = RoundedListview1.GetSelectedToggledItems()
    End Sub

    ''' <summary>
    ''' A terminal row's ItemData is its EcrNo, set in InitTillsList. With no selection the value
    ''' becomes 0, which DoOnOKPressedProc treats as nothing chosen.
    ''' </summary>
    Public Sub SetSelectedTill()
        If RoundedListview1.SelectedItem() IsNot Nothing Then
            m_lFromEcr = CInt(RoundedListview1.SelectedItem().ItemData)
        Else
            m_lFromEcr = 0
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the list for the given stage and records the stage in m_eCurrentType for the OK and
    ''' Cancel handlers.
    ''' </summary>
    Public Sub InitList(ByVal eSelType As eGetSelection)

        Dim oLVIProgramItem As CustomControl.RoundedListview.RoundedListViewItem
        Dim sortedProgs As SortedList
        Dim de As DictionaryEntry

        RoundedListview1.ClearItems()

        RoundedListview1.SizeToCols(2)

        m_eCurrentType = eSelType

        Me.Title = "Get Program"

        Select Case eSelType
            ' Single selection only; the rows come from InitTillsList.
            Case eGetSelection.eTills

                Me.Title = EposDatabase.cUsrTxt.Txt("Select Terminal")

                RoundedListview1.MultiToggleMode = False

                InitTillsList()

                RoundedListview1.Refresh()

            ' Column 3 is the GET toggle. The first row is a select-all item with ItemData 0,
            ' followed by the items every recordset type adds to sortedProgs, and all rows start
            ' toggled on.
            Case eGetSelection.eProgram

                Me.Title = EposDatabase.cUsrTxt.Txt("Select Program")

                RoundedListview1.MultiToggleMode = True
                RoundedListview1.SetToggleCol(3, EposDatabase.cUsrTxt.Txt("GET"), "")
                RoundedListview1.DisableDoubleClick = True

                oLVIProgramItem = New CustomControl.RoundedListview.RoundedListViewItem()
                oLVIProgramItem.SetItem(1, 1, "")
                oLVIProgramItem.SetItem(2, 1, EposDatabase.cUsrTxt.Txt("<<GET ALL>>"))
                oLVIProgramItem.ItemData = 0
                oLVIProgramItem.SelectAllItem = True
                Me.RoundedListview1.AddItem(oLVIProgramItem)
                Dim oRec As EposDatabase.cRecordset
                sortedProgs = New SortedList

                For Each x As Type In gblOptions.arrDataBaseTypes
                    oRec = CType(Activator.CreateInstance(x.UnderlyingSystemType), EposDatabase.cRecordset)
                    ' Every type adds its items to one SortedList, so the rows appear in that
                    ' list's key order.
                    oRec.AddProgItem(sortedProgs, True, 0)
                Next

                For Each d As Object In sortedProgs
                    de = CType(d, DictionaryEntry)

                    Dim oLVI As CustomControl.RoundedListview.RoundedListViewItem
                    oLVI = CType(de.Value, CustomControl.RoundedListview.RoundedListViewItem)
                    Me.RoundedListview1.AddItem(oLVI)
                Next

                RoundedListview1.ToggleAll(True)
                RoundedListview1.Refresh()

        End Select

        RoundedListview1.HilightFirstItem()

    End Sub

    ''' <summary>
    ''' Same query as InitTillsList: online terminals other than this one. It returns 0 if the open
    ''' fails, and unlike InitTillsList it does not skip EcrNo values of 0 or below.
    ''' </summary>
    Public Function TillsCount() As Long
        Dim oIrc As New EposDatabase.cIRCFile
        Dim szSQL As String

        szSQL = "SELECT EcrNo,Description FROM IRC WHERE EcrOnline=1 and EcrNo <> " & CStr(gblOptions.cThisECR.EcrNo) & " ORDER BY EcrNo"
        Dim numT As Long = 0

        If oIrc.Open(szSQL, False) = True Then
            numT = oIrc.RecordCount
        End If

        oIrc.Close()
        Return numT
    End Function

    ''' <summary>
    ''' Fills the terminal stage with online terminals other than this one, ordered by number.
    ''' </summary>
    Private Sub InitTillsList()
        Dim oIrc As New EposDatabase.cIRCFile
        Dim szSQL As String
        Dim oItem As CustomControl.RoundedListview.RoundedListViewItem

        szSQL = "SELECT EcrNo,Description FROM IRC WHERE EcrOnline=1 and EcrNo <> " & CStr(gblOptions.cThisECR.EcrNo) & " ORDER BY EcrNo"

        If oIrc.Open(szSQL, True) = True Then
            Do While Not oIrc.EOF
                ' Rows with EcrNo of 0 or below are skipped, because 0 means no selection in
                ' SetSelectedTill.
                If oIrc.IntValue("EcrNo") > 0 Then
                    oItem = New CustomControl.RoundedListview.RoundedListViewItem
                    oItem.SetItem(1, 1, oIrc.IntValue("EcrNo"))
                    oItem.SetItem(2, 1, oIrc.StringValue("Description"))
                    oItem.ItemData = oIrc.IntValue("EcrNo")
                    RoundedListview1.AddItem(oItem)
                End If
                oIrc.MoveNext()
            Loop
        End If
        oIrc.Close()
    End Sub


    ''' <summary>
    ''' Cancel in the terminal stage clears the terminal to -1 and returns to the program stage.
    ''' Cancel in the program stage closes the form with Cancel.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object,
                                                 ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        Select Case m_eCurrentType

            Case eGetSelection.eTills

                m_lFromEcr = -1
                InitList(eGetSelection.eProgram)

            Case eGetSelection.eProgram

                CloseForm(Windows.Forms.DialogResult.Cancel)

        End Select
    End Sub


    ''' <summary>
    ''' Non-interactive entry point: it selects programs by number, or all of them when
    ''' arrGetPrograms is Nothing, then goes straight to the download from iFromTerminal. When owner
    ''' is Nothing the download still starts, but the form is not shown.
    ''' </summary>
    Public Sub GetPrograms(ByVal arrGetPrograms As ArrayList,
                           ByVal iFromTerminal As Integer,
                           ByVal owner As System.Windows.Forms.IWin32Window)

        Dim sortedProgs As SortedList
        Dim sortedMenus As SortedList
        Dim de As DictionaryEntry

        m_lFromEcr = iFromTerminal

        If Not m_arrSelectedPrograms Is Nothing Then
            m_arrSelectedPrograms.Clear()
        Else
            m_arrSelectedPrograms = New ArrayList
        End If

        Dim oRec As EposDatabase.cRecordset
        sortedProgs = New SortedList

        For Each x As Type In gblOptions.arrDataBaseTypes
            oRec = CType(Activator.CreateInstance(x.UnderlyingSystemType), EposDatabase.cRecordset)
            oRec.AddProgItem(sortedProgs, True, 0)
        Next

        If arrGetPrograms Is Nothing Then
            For Each d As Object In sortedProgs
                de = CType(d, DictionaryEntry)

                Dim oLVI As CustomControl.RoundedListview.RoundedListViewItem
                oLVI = CType(de.Value, CustomControl.RoundedListview.RoundedListViewItem)
                m_arrSelectedPrograms.Add(oLVI)
            Next

        Else

            For Each d As Object In sortedProgs
                de = CType(d, DictionaryEntry)

                Dim oLVI As CustomControl.RoundedListview.RoundedListViewItem
                oLVI = CType(de.Value, CustomControl.RoundedListview.RoundedListViewItem)

                Dim oProgInfo As EposDatabase.cRecordset.cProgInfo
                oProgInfo = CType(oLVI.ItemData, EposDatabase.cRecordset.cProgInfo)

                ' For example, {eProgUserText} selects only the item with that ProgramNo. Numbers
                ' that match no item are ignored, and if nothing matches, the method does nothing.
                For Each eProg As EposDatabase.cProgramItems.enumProgramOptions In arrGetPrograms
                    If oProgInfo.ProgramNo = eProg Then m_arrSelectedPrograms.Add(oLVI)
                Next
            Next

        End If

        ' Setting m_bOnThread stops DoOnOKPressedProc from replacing m_lFromEcr with a list
        ' selection, and setting eTills makes it start the download.
        If m_arrSelectedPrograms.Count > 0 Then
            m_bOnThread = True
            MyBase.AutoCloseTimeOut = 0
            m_eCurrentType = eGetSelection.eTills

            ' The worker starts here, before ShowDialog blocks until the form closes.
            Me.DoOnOKPressedProc()

            If owner IsNot Nothing Then
                Me.ShowDialog(owner)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handles OK for both stages. In the program stage it captures the selection and moves to the
    ''' terminal list. In the terminal stage it shows the progress layout, starts GetProgramData on
    ''' a new thread when a terminal above 0 is set, and otherwise restores the list and buttons.
    ''' </summary>
    Public Sub DoOnOKPressedProc()
        Select Case m_eCurrentType
            Case eGetSelection.eTills

                btnOK.Visible = False
                btnExit.Visible = False
                RoundedListview1.Visible = False
                UpdateMessage(String.Empty, 0)
                lblMessage.Visible = True
                ProgressBar1.Visible = True

                If m_bOnThread = False Then SetSelectedTill()

                Try
                    ' Repaints the new layout before the worker starts; exceptions are ignored.
                    Me.Update()
                Catch ex As Exception
                End Try
                If m_lFromEcr > 0 Then

                    Me.BringToFront()

                    ' No reference to the thread is kept. Progress and the result come back only
                    ' through the Invoke helpers and CloseForm.
                    Dim oThreadClients As New Threading.Thread(AddressOf GetProgramData)

                    oThreadClients.Start()

                Else
                    btnOK.Visible = True
                    btnExit.Visible = True
                    RoundedListview1.Visible = True
                    UpdateMessage(String.Empty, 0)
                    lblMessage.Visible = False
                    ProgressBar1.Visible = False
                End If

                Try
                    Me.Update()
                Catch ex As Exception
                End Try


            Case eGetSelection.eProgram
                SetSelectedPrograms()
                InitList(eGetSelection.eTills)
        End Select

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object,
                                                  ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        DoOnOKPressedProc()
    End Sub

    ''' <summary>
    ''' Cancel from the base form closes with Cancel in either stage.
    ''' </summary>
    Private Sub frmGetProgram_OnCancelPressed(sender As Object, e As EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub
#End Region ' Public Methods

End Class
