' Lets an operator pick programs and then terminals, and sends the chosen program data to them.
' InitList drives two stages tracked in m_eCurrentType. OK in the program stage stores the toggled
' programs and shows the terminal list; OK in the terminal stage stores the toggled terminals and
' starts SendProgramData on a new thread; Cancel steps back a stage or closes. SendProgramData
' writes SQL for table-backed programs into a temporary GUID-named file under ProgSql and keeps
' non-table records such as images and user text apart, then connects to each target terminal,
' sends both and deletes the file. Start runs the same send with m_bOnThread set, which suppresses
' label updates, retry prompts and form closing; with no terminal list it sends to every terminal
' in IRC.
Imports EposDatabase

Public Class frmSendProgram

    ''' <summary>
    ''' Which list the form is showing. It is stored in m_eCurrentType by InitList and decides what
    ''' the OK and Cancel handlers do.
    ''' </summary>
    Public Enum eSendSelection
        eTills = 0
        eProgram = 1
    End Enum

    ''' <summary>
    ''' Offset handed to CreateProgramSQL through a local copy in SendProgramData.
    ''' </summary>
    Private m_lOffset As Long
    Private m_bWantMessage As Boolean
    ''' <summary>
    ''' Rows chosen in the program stage, or built by the second constructor. Each ItemData is read
    ''' as a cProgInfo when matching program numbers.
    ''' </summary>
    Private m_arrSelectedPrograms As ArrayList
    ''' <summary>
    ''' Rows chosen in the terminal stage, with ItemData holding EcrNo. Nothing, unlike an empty
    ''' list, makes SendProgramData send to every terminal in IRC; an empty list sends to none.
    ''' </summary>
    Private m_arrSelectedTills As ArrayList
    Private m_eCurrentType As eSendSelection

    ''' <summary>
    ''' True only after Start. SendProgramData and UpdateLabel then skip every control access and
    ''' prompt.
    ''' </summary>
    Private m_bOnThread As Boolean = False
    ''' <summary>
    ''' When True, terminals whose Platform is not eEposTerminal are left out of the send loop.
    ''' </summary>
    Private m_bDontSendToHandHelds As Boolean = False

    ''' <summary>
    ''' Matches UpdateLabel so the method can re-invoke itself on the label's thread.
    ''' </summary>
    Private Delegate Sub DelegateUpdateLabel(ByVal szText As String, ByVal bError As Boolean)

    Public Property DontSendToHandHelds() As Boolean
        Get
            Return m_bDontSendToHandHelds
        End Get
        Set(ByVal value As Boolean)
            m_bDontSendToHandHelds = value
        End Set
    End Property

#Region "SEND TO MOBILE DEVICES"
    ''' <summary>
    ''' Runs SendProgramData in the background without any UI. The flag is set before the thread
    ''' starts, so the worker sees it from its first line.
    ''' </summary>
    Public Sub Start()
        m_bOnThread = True
        Dim trd As New System.Threading.Thread(AddressOf SendProgramData)
        trd.Start()
    End Sub
#End Region

    ''' <summary>
    ''' Shows a status line only when the send was started from the dialog. From a worker thread it
    ''' marshals the call synchronously through Invoke and swallows any exception raised there. The
    ''' sleep then runs on the UI thread while the caller waits on Invoke, so an error holds the
    ''' worker for about a second before its next step, and a normal message for 10 ms.
    ''' </summary>
    Private Sub UpdateLabel(ByVal szText As String, ByVal bError As Boolean)
        If (m_bOnThread = False) Then
            If (lblMessage.InvokeRequired) Then
                Dim del As New DelegateUpdateLabel(AddressOf UpdateLabel)
                Try
                    lblMessage.Invoke(del, New Object() {szText, bError})
                Catch ex As Exception
                End Try
            Else
                lblMessage.Text = szText
                lblMessage.Visible = True

                If (bError) Then
                    System.Threading.Thread.Sleep(1000)
                Else
                    System.Threading.Thread.Sleep(10)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one SQL file for all selected programs, then sends it, plus any non-table data, to
    ''' each target terminal and deletes the file.
    ''' </summary>
    Private Sub SendProgramData()
        AutoCloseTimeOut = 0
        ' Both guards log and return before the title or label is touched. On the dialog path this
        ' leaves the form open.
        If (m_arrSelectedPrograms Is Nothing) Then
            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData m_arrSelectedPrograms IS NULL", cLog.SeverityLevel.eNetworkErr)
            Exit Sub
        End If

        If (gblOptions.arrDataBaseTypes Is Nothing) Then
            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData gblOptions.arrDataBaseTypes IS NULL", cLog.SeverityLevel.eNetworkErr)
            Exit Sub
        End If

        Dim rs As New EposDatabase.cRecordset

        Dim objList As CustomControl.RoundedListview.RoundedListViewItem
        Dim objProList As CustomControl.RoundedListview.RoundedListViewItem
        Dim arrPrograms As ArrayList
        Dim arrTills As ArrayList
        Dim bSendAll As Boolean

        Dim lOffset As Long = m_lOffset
        Dim lblThisMessage As Label = Nothing
        Dim ProgressBar As ProgressBar = Nothing

        ' From the dialog, the label and progress bar are handed to the socket calls for progress.
        ' Under Start they stay Nothing.
        If (m_bOnThread = False) Then
            Me.Title = "Sending Data"
            lblThisMessage = lblMessage
            ProgressBar = ProgressBar1
        End If

        ' ArrayList.Clone is a shallow copy, so items added to or removed from the field lists
        ' during the send do not change these loops.
        arrPrograms = m_arrSelectedPrograms.Clone
        ' No terminal selection at all means send to every terminal. bSendAll is only acted on
        ' after the SQL is built.
        If (m_arrSelectedTills Is Nothing = False) Then
            arrTills = m_arrSelectedTills.Clone()
        Else
            arrTills = Nothing
            bSendAll = True
        End If

        Dim szFolder As String = gblOptions.szAppPath + "ProgSql\"
        cUtilities.CreateFolder(szFolder)
        ' A new GUID per run gives each send its own file name under ProgSql, so separate sends
        ' never share a file.
        Dim szMyGUID As String = System.Guid.NewGuid.ToString()
        Dim szMyFile As Char() = (szMyGUID + ".SQL").ToCharArray
        Dim szWriteFile As String = szFolder & szMyFile

        'DELETE OLD SQL FILE
        cUtilities.DeleteFile(szWriteFile)

        ' Set once any program yields SQL or a non-table record. If it stays False, no terminal is
        ' contacted.
        Dim bWriteSQL As Boolean = False
        Dim fsWriter As System.IO.FileStream = Nothing
        Dim objRec As EposDatabase.cRecordset = New EposDatabase.cRecordset

        Dim arrOtherDataRecords As New ArrayList
        Dim dbcollection As EposDatabase.cCollection
        Dim ppro As EposDatabase.cRecordset.cProgInfo

        UpdateLabel(cUsrTxt.Txt("Please Wait") + ".", False)

        ' For each selected program, every registered recordset type is instantiated and its
        ' ProgramInfo is searched for the same ProgramNo. A type with a TableName writes its SQL
        ' to the shared file, which is opened on first use; a type without one is kept in
        ' arrOtherDataRecords for a separate send. Example: two programs each matched by three
        ' table types give six CreateProgramSQL calls on one stream.
        For Each objProList In arrPrograms
            For Each objType As System.Type In gblOptions.arrDataBaseTypes
                objRec = CType(System.Activator.CreateInstance(objType.UnderlyingSystemType), EposDatabase.cRecordset)
                dbcollection = objRec.ProgramInfo
                If (dbcollection Is Nothing = False) Then
                    For Each ppro In dbcollection.Items
                        ' Each selected row's ItemData must hold a cProgInfo. The match uses
                        ' ProgramNo only, and the first matching entry per type ends that type's
                        ' search.
                        If (ppro.ProgramNo = CType(objProList.ItemData, EposDatabase.cRecordset.cProgInfo).ProgramNo) Then
                            If (objRec.TableName <> "") Then
                                If (fsWriter Is Nothing) Then
                                    fsWriter = cUtilities.CreateFileStream(szWriteFile)
                                End If
                                ' A failed write leaves bWriteSQL unchanged for this type, and the
                                ' loop moves on to the next type.
                                If (objRec.CreateProgramSQL(fsWriter, lOffset, ppro) = False) Then
                                    Exit For
                                Else
                                    bWriteSQL = True
                                End If
                            Else
                                arrOtherDataRecords.Add(objRec)
                                bWriteSQL = True
                            End If
                            Exit For
                        End If
                    Next
                End If
            Next
        Next

        ' Closed before sending so the file can be reopened for reading once per terminal.
        cUtilities.CloseFileStream(fsWriter)

        If (bWriteSQL) Then

            Dim bConnected As Boolean

            'IF WE WISH TO SEND TO ALL TERMINALS SO WE SHALL POPULATE THE TILLS ARRAY WITH ALL TERMINALS
            If (bSendAll) Then
                If (arrTills Is Nothing) Then
                    arrTills = New ArrayList
                Else
                    arrTills.Clear()
                End If

                ' The list is rebuilt from every IRC record Find returns, each wrapped in a list
                ' item with EcrNo as ItemData like a dialog row. This terminal and offline ones
                ' are filtered out in the send loop below.
                Dim irc As New cIRCFile
                If (irc.Find(-1, True)) Then
                    While (irc.EOF = False)
                        objList = New CustomControl.RoundedListview.RoundedListViewItem
                        objList.ItemData = irc.Fields("EcrNo")
                        arrTills.Add(objList)
                        irc.MoveNext()
                    End While
                End If
                irc.Close()
                irc = Nothing
            End If


            Dim ecr As EposDatabase.cECRRec = Nothing
            If (arrTills Is Nothing = False) Then
                If (arrTills.Count > 0) Then
                    For Each objList In arrTills

                        ' Each row is resolved to a full terminal record. Rows that do not resolve
                        ' are reported for about a second, logged and skipped.
                        ecr = EposDatabase.cIRCFile.FindTerminal(CInt(objList.ItemData), gblOptions.cThisECR)

                        If (ecr Is Nothing = False) Then

                            If (ecr.OnLine = True) Then

                                ' bSkip True means this terminal is sent to. It is cleared for the
                                ' local terminal itself and, when DontSendToHandHelds is set, for
                                ' any platform other than eEposTerminal.
                                Dim bSkip As Boolean = True

                                If (m_bDontSendToHandHelds) Then
                                    If (ecr.Platform <> EposDatabase.cECRRec.eNumPlatform.eEposTerminal) Then
                                        bSkip = False
                                    End If
                                End If

                                If (ecr.EcrNo = gblOptions.cThisECR.EcrNo) Then
                                    bSkip = False
                                End If

                                If (bSkip) Then
                                    UpdateLabel(cUsrTxt.Txt("Sending To") + ": " + ecr.FormattedDescription, False)

                                    'CONNECT TO ECR
                                    Dim mySock As EposComms.cTCPClient2 = New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                                    ' Repeats until connected. Under Start a failure is logged and
                                    ' the terminal abandoned. From the dialog the user picks Retry
                                    ' (connect again), Abort (give up on this terminal) or Take
                                    ' Offline (call TakeOffLine for it and give up).
                                    bConnected = False
                                    'Connect
                                    While (bConnected = False)
                                        bConnected = mySock.Connect(ecr, 16000)
                                        If (bConnected = False) Then
                                            If (m_bOnThread) Then
                                                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData Failed To Connect To: " + ecr.IPAddress + " " + ecr.FormattedDescriptionWithNo, EposDatabase.cLog.SeverityLevel.eNetworkErr)
                                                Exit While
                                            End If
                                            Dim frm As New frmMsgBox(cUsrTxt.Txt("Comms Error"), cUsrTxt.Txt("Cannot Connect To") + vbNewLine + ecr.FormattedDescription)
                                            frm.ButtonText(1, cUsrTxt.Txt("Retry"))
                                            frm.ButtonText(2, cUsrTxt.Txt("Abort"))
                                            frm.ButtonText(3, cUsrTxt.Txt("Take Offline"))
                                            frm.ShowDialog()
                                            Dim bResult As eButtonSelected = frm.ButtonSelected()
                                            frm.Dispose()

                                            ' Button 1 (Retry) and any other result fall through
                                            ' and repeat the connect.
                                            If (bResult = eButtonSelected.eButton2) Then
                                                Exit While
                                            ElseIf (bResult = eButtonSelected.eButton3) Then
                                                EposDatabase.cIRCFile.TakeOffLine(ecr)
                                                Exit While
                                            End If
                                        End If
                                    End While

                                    If (bConnected) Then

                                        'Send
                                        Dim fs As System.IO.FileStream = Nothing
                                        ' The SQL file exists only if some table type wrote to it.
                                        ' When only non-table records were selected it is absent,
                                        ' so fs stays Nothing, only the other data is sent, and a
                                        ' log line follows.
                                        If (System.IO.File.Exists(szWriteFile)) Then
                                            fs = cUtilities.OpenFileStream(szWriteFile)
                                        End If

                                        Dim bImageSent As Boolean = False
                                        ' Non-table data is sent according to its recordset type.
                                        ' A cImages record sends the fixed set of image kinds plus
                                        ' biometric templates, cBackgroundImages sends background
                                        ' images, and cUsrTxt sends UserText.txt from the
                                        ' application folder.
                                        For Each objRec In arrOtherDataRecords
                                            bImageSent = False
                                            If (TypeOf objRec Is EposDatabase.cImages) Then
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eImageHeader, lblThisMessage, ecr)
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eImageFooter, lblThisMessage, ecr)
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eImageSlideShow1, lblThisMessage, ecr)
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eImageScreen, lblThisMessage, ecr)
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eImageButton, lblThisMessage, ecr)
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eImageCustomButton, lblThisMessage, ecr)
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eImageModifiers, lblThisMessage, ecr)
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eOrderButton, lblThisMessage, ecr)
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eSplashImage2, lblThisMessage, ecr)
                                                mySock.SendBiometricTemplates(lblThisMessage, ecr)
                                                bImageSent = True
                                            End If

                                            If (TypeOf objRec Is EposDatabase.cBackgroundImages) Then
                                                mySock.SendImages(EposDatabase.cImages.eImageType.eBackground, lblThisMessage, ecr)
                                                bImageSent = True
                                            End If

                                            If (TypeOf objRec Is cUsrTxt) Then
                                                mySock.SendFile(gblOptions.szAppPath + "UserText.txt", Nothing, lblThisMessage, String.Empty, False, ecr)
                                                bImageSent = True
                                            End If

                                        Next

                                        If (fs Is Nothing = False) Then
                                            UpdateLabel(cUsrTxt.Txt("Sending Program To") + ": " + ecr.FormattedDescription, False)
                                            ' A failed program send is shown for about a second
                                            ' and logged. The loop still goes on to the next
                                            ' terminal.
                                            If (mySock.SendProgram(fs, ProgressBar) = False) Then
                                                UpdateLabel(cUsrTxt.Txt("Failed To Send To") + ": " + ecr.FormattedDescription, True)
                                                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData Failed To Send To " + ecr.FormattedDescription, cLog.SeverityLevel.eNetworkErr)
                                            End If
                                            cUtilities.CloseFileStream(fs)
                                        Else
                                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData fsReader IS NULL")
                                        End If
                                    End If
                                    ' Disconnect runs whether or not the connect succeeded.
                                    mySock.Disconnect()
                                End If
                            Else
                                ' Offline terminals are logged and skipped without any prompt.
                                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData Skipping OFFLINE ECR: " + ecr.FormattedDescription, cLog.SeverityLevel.eNetworkErr)
                            End If
                        Else
                            UpdateLabel(cUsrTxt.Txt("Cannot Find Terminal") + ": " + cUtilities.ObjectToString(objList.ItemData), True)
                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData Cannot Find Terminal " + cUtilities.ObjectToString(objList.ItemData), cLog.SeverityLevel.eNetworkErr)
                        End If
                    Next
                Else
                    EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData No Selected Tills To Send To", cLog.SeverityLevel.eNetworkErr)
                End If
            Else
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eAudit, "SendProgramData arrSelectedTills IS NULL", cLog.SeverityLevel.eNetworkErr)
            End If
        End If

        ' The temporary file is removed after every terminal has been handled, whether or not
        ' anything was sent.
        cUtilities.DeleteFile(szWriteFile)

        ' Only the dialog path closes the form, with OK.
        If (m_bOnThread = False) Then
            CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Constructor for callers that already hold the program and terminal lists. The lists are
    ''' stored as given and read when SendProgramData runs. The three list columns are defined here,
    ''' while the rows come later from InitList.
    ''' </summary>
    Public Sub New(ByVal lOffset As Long, ByVal bWantMessage As Boolean, ByVal arrSelectedPrograms As ArrayList, ByVal arrSelectedTills As ArrayList)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        Me.Title = cUsrTxt.Txt("Select Program")
        m_lOffset = lOffset
        m_bWantMessage = bWantMessage
        m_arrSelectedPrograms = arrSelectedPrograms
        m_arrSelectedTills = arrSelectedTills

        Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NO_BEEPS)

        Me.RoundedListview1.AddCol(1, 1, "XXX", StringAlignment.Near, "")
        Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "")
        Me.RoundedListview1.AddCol(3, 1, "XXXXX", StringAlignment.Near, "")

        ' Padding
        Me.RoundedListview1.ItemPadding = 10
        If (gblOptions.cThisECR Is Nothing = False) Then
            Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NO_BEEPS)
        End If

    End Sub

    ''' <summary>
    ''' Constructor that targets one program option. An eProgNo above zero is looked up through each
    ''' recordset type's HasProgram, and the first hit is wrapped in a list item so SendProgramData
    ''' reads it like a dialog row. Zero or no hit leaves the program list empty, so nothing is
    ''' written or sent. Terminals stay Nothing, so the send goes to all terminals.
    ''' </summary>
    Public Sub New(ByVal lOffset As Long, ByVal eProgNo As cProgramItems.enumProgramOptions)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        Me.Title = cUsrTxt.Txt("Select Program")


        Dim arrSelectedPrograms As New ArrayList
        If (eProgNo > 0) Then
            Dim pro As EposDatabase.cRecordset.cProgInfo = Nothing

            For Each objType As System.Type In gblOptions.arrDataBaseTypes
                pro = CType(System.Activator.CreateInstance(objType.UnderlyingSystemType), EposDatabase.cRecordset).HasProgram(eProgNo)
                If (pro Is Nothing = False) Then
                    Exit For
                End If
            Next

            If (pro Is Nothing = False) Then
                Dim objList As New CustomControl.RoundedListview.RoundedListViewItem
                objList.ItemData = pro
                arrSelectedPrograms.Add(objList)
            End If
        End If


        m_lOffset = lOffset
        m_bWantMessage = False
        m_arrSelectedPrograms = arrSelectedPrograms
        m_arrSelectedTills = Nothing

        Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NO_BEEPS)

        Me.RoundedListview1.AddCol(1, 1, "XXX", StringAlignment.Near, "")
        Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "")
        Me.RoundedListview1.AddCol(3, 1, "XXXXX", StringAlignment.Near, "")

        ' Padding
        Me.RoundedListview1.ItemPadding = 10
        If (gblOptions.cThisECR Is Nothing = False) Then
            Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NO_BEEPS)
        End If

    End Sub

    ''' <summary>
    ''' Captures the rows toggled in the list at this moment. Call it while the program stage is
    ''' showing.
    ''' </summary>
    Public Sub SetSelectedPrograms()
        m_arrSelectedPrograms = RoundedListview1.GetSelectedToggledItems
    End Sub

    ''' <summary>
    ''' Captures the toggled rows as the terminal selection. Call it while the terminal stage is
    ''' showing.
    ''' </summary>
    Public Sub SetSelectedTills()
        m_arrSelectedTills = RoundedListview1.GetSelectedToggledItems
    End Sub

    ''' <summary>
    ''' Rebuilds the list for one stage and records that stage in m_eCurrentType. Both stages use
    ''' column 3 as the toggle column and start with every row toggled on, so pressing OK at once
    ''' keeps everything selected.
    ''' </summary>
    Public Sub InitList(ByVal eSelType As eSendSelection)
        Me.RoundedListview1.ClearItems()

        '//force width update
        Me.RoundedListview1.SizeToCols(2)

        m_eCurrentType = eSelType
        Select Case eSelType
            Case eSendSelection.eTills
                Me.Title = cUsrTxt.Txt("Select Terminals")
                Me.RoundedListview1.MultiToggleMode = True
                Me.RoundedListview1.SetToggleCol(3, cUsrTxt.Txt("Send"), "")
                Me.RoundedListview1.DisableDoubleClick = True
                InitTillsList()
                Me.RoundedListview1.ToggleAll(True)
                Me.RoundedListview1.Refresh()

            Case eSendSelection.eProgram
                Me.Title = cUsrTxt.Txt("Select Program")
                Me.RoundedListview1.MultiToggleMode = True
                Me.RoundedListview1.SetToggleCol(3, cUsrTxt.Txt("Send"), "")
                Me.RoundedListview1.DisableDoubleClick = True

                ' The first row, with ItemData 0 and SelectAllItem set, acts as the send-all
                ' toggle placed ahead of the program rows.
                Dim objList As CustomControl.RoundedListview.RoundedListViewItem
                objList = New CustomControl.RoundedListview.RoundedListViewItem
                objList.SetItem(1, 1, "")
                objList.SetItem(2, 1, cUsrTxt.Txt("<<SEND ALL>>"))
                objList.ItemData = 0
                objList.SelectAllItem = True
                Me.RoundedListview1.AddItem(objList)

                ' Each recordset type adds its programs to one SortedList, so rows appear in the
                ' list's key order rather than grouped by type.
                Dim arrPrograms As New SortedList
                For Each objType As System.Type In gblOptions.arrDataBaseTypes
                    CType(System.Activator.CreateInstance(objType.UnderlyingSystemType), EposDatabase.cRecordset).AddProgItem(arrPrograms, True, 0)
                Next

                Dim prog As DictionaryEntry
                For Each prog In arrPrograms
                    objList = prog.Value
                    Me.RoundedListview1.AddItem(objList)
                Next
                Me.RoundedListview1.ToggleAll(True)
                Me.RoundedListview1.Refresh()
        End Select

        Me.RoundedListview1.HilightFirstItem()

    End Sub

    ''' <summary>
    ''' Counts terminals other than this one whose EcrOnline field is true, walking every returned
    ''' row instead of filtering in SQL. Returns 0 when the query does not open.
    ''' </summary>
    Public Function TillsCount() As Long
        Dim szSql As String = "SELECT EcrNo,Description,EcrOnline FROM IRC WHERE EcrNo <> " & gblOptions.cThisECR.EcrNo & " ORDER BY EcrNo"
        Dim irc As New cIRCFile
        Dim lCount As Long = 0
        If (irc.Open(szSql, True)) Then
            While (irc.EOF = False)
                If (irc.BoolValue("EcrOnline") = True) Then
                    lCount += 1
                End If
                irc.MoveNext()
            End While
        End If
        irc.Close()

        Return lCount
    End Function

    ''' <summary>
    ''' Fills the terminal stage with online terminals other than this one, ordered by EcrNo. The
    ''' all-terminals row is added only when more than one record comes back: three online terminals
    ''' give four rows, while one gives a single row. Rows with EcrNo zero or below are skipped.
    ''' </summary>
    Private Sub InitTillsList()
        Dim objList As CustomControl.RoundedListview.RoundedListViewItem
        Dim szSql As String = "SELECT EcrNo,Description FROM IRC WHERE EcrOnline=1 and EcrNo <> " & gblOptions.cThisECR.EcrNo & " ORDER BY EcrNo"
        Dim irc As New cIRCFile
        If (irc.Open(szSql, False)) Then

            If (irc.RecordCount > 1) Then

                objList = New CustomControl.RoundedListview.RoundedListViewItem
                objList.SetItem(1, 1, "")
                objList.SetItem(2, 1, cUsrTxt.Txt("<<ALL TERMINALS>>"))
                objList.ItemData = 0
                objList.SelectAllItem = True
                Me.RoundedListview1.AddItem(objList)

            End If

            While (irc.EOF = False)
                If (irc.IntValue("EcrNo") > 0) Then
                    objList = New CustomControl.RoundedListview.RoundedListViewItem
                    objList.SetItem(1, 1, irc.IntValue("EcrNo"))
                    objList.SetItem(2, 1, irc.Fields("Description"))
                    objList.ItemData = irc.IntValue("EcrNo")
                    Me.RoundedListview1.AddItem(objList)
                End If
                irc.MoveNext()
            End While
        End If
        irc.Close()
    End Sub

    ''' <summary>
    ''' Cancel steps back. In the terminal stage it drops the terminal choice and reopens the
    ''' program list; in the program stage it closes the dialog.
    ''' </summary>
    Private Sub frmSendProgram_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        Select Case m_eCurrentType
            Case eSendSelection.eProgram
                Me.CloseForm(DialogResult.Cancel)

            Case eSendSelection.eTills
                m_arrSelectedTills = Nothing
                InitList(eSendSelection.eProgram)
        End Select
    End Sub

    ''' <summary>
    ''' OK moves forward. In the program stage it keeps the toggled programs and shows terminals. In
    ''' the terminal stage it keeps the toggled terminals, swaps the list for the status label and
    ''' starts SendProgramData on a new thread with m_bOnThread False, so progress goes through
    ''' UpdateLabel and the form closes itself at the end.
    ''' </summary>
    Private Sub frmSelectProgram_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        Select Case m_eCurrentType
            Case eSendSelection.eProgram
                m_arrSelectedPrograms = RoundedListview1.GetSelectedToggledItems
                InitList(eSendSelection.eTills)

            Case eSendSelection.eTills
                m_arrSelectedTills = RoundedListview1.GetSelectedToggledItems()

                RoundedListview1.Visible = False
                lblMessage.Text = ""
                lblMessage.Visible = True

                Dim trd As New System.Threading.Thread(AddressOf SendProgramData)
                trd.Start()
        End Select
    End Sub

    ''' <summary>
    ''' Same stage logic as the form's Cancel handler, applied to the list's own Cancel.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        Select Case m_eCurrentType
            Case eSendSelection.eProgram
                Me.CloseForm(DialogResult.Cancel)

            Case eSendSelection.eTills
                m_arrSelectedTills = Nothing
                InitList(eSendSelection.eProgram)
        End Select
    End Sub

    ''' <summary>
    ''' Same as the form's OK handler, for the list's own OK. The two handlers must be changed
    ''' together.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Select Case m_eCurrentType
            Case eSendSelection.eProgram
                m_arrSelectedPrograms = RoundedListview1.GetSelectedToggledItems
                InitList(eSendSelection.eTills)

            Case eSendSelection.eTills
                m_arrSelectedTills = RoundedListview1.GetSelectedToggledItems()

                RoundedListview1.Visible = False
                lblMessage.Text = ""
                lblMessage.Visible = True

                Dim trd As New System.Threading.Thread(AddressOf SendProgramData)
                trd.Start()
        End Select
    End Sub

End Class
