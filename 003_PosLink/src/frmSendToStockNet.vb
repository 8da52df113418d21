' Shows the programs held in the POS database in a toggle list and, depending on the mode, uploads
' the chosen ones to the web service or downloads them from it. InitList fills the list from every
' recordset type in gblOptions.arrDataBaseTypes. OnOK or Start then runs RunProcess, which
' dispatches on the mode. Sending splits each matching table into block files, uploads them in
' order through one shared import service, and then uploads the image files its rows reference.
' Getting requests each matching program by number. Label and progress updates are marshalled to
' the UI thread, and both they and the final form close are skipped when Start was called with
' bOnThread True.
Imports EposDatabase

Imports PosLink.mainModule
Imports CustomControl.RoundedListview

Public Class frmSendToStockNet
    Inherits frmPopupBase
    ''' <summary>
    ''' Chooses whether RunProcess uploads (eSend) or downloads (eGet), and which caption the third
    ''' list column and the select-all row get.
    ''' </summary>
    Public Enum eNumMode
        eSend = 0
        eGet = 1
    End Enum
    ''' <summary>
    ''' Offset passed to CreateStockNetProgData and ImportPosLinkFile for every block; only the
    ''' constructor sets it.
    ''' </summary>
    Private m_lOffset As Long
    Private m_bWantMessage As Boolean
    ''' <summary>
    ''' Each item's ItemData holds a cRecordset.cProgInfo whose ProgramNo is matched against the
    ''' program entries of every recordset type.
    ''' </summary>
    Private m_arrSelectedPrograms As ArrayList
    ''' <summary>
    ''' Created on the first upload of a send run and reused for every later block and image. It is
    ''' disposed and cleared when SendProgramData ends, so each run starts with a new instance.
    ''' </summary>
    Private m_EPOSFileImportService As cEPOSFileImportRequests = Nothing
    ''' <summary>
    ''' True only when Start asked for a background run. In that case UpdateLabel and
    ''' ProgressBarValue do nothing and the form is not closed at the end.
    ''' </summary>
    Private m_bOnThread As Boolean = False
    Private m_lErrorCount As Long = 0
    ''' <summary>
    ''' Terminal number read from gblOptions.cThisECR in Start and OnOK; it stays 0 if no terminal
    ''' is set.
    ''' </summary>
    Private m_iEcrNo As Integer = 0
    Private m_eMode As eNumMode = eNumMode.eSend

    ''' <summary>
    ''' Failed send blocks and image uploads from the last run. Start resets it, but OnOK does not.
    ''' </summary>
    Public ReadOnly Property ErrorCount() As Long
        Get
            Return m_lErrorCount
        End Get
    End Property

    ''' <summary>
    ''' Entry point for callers that drive the transfer without pressing OK. m_arrSelectedPrograms
    ''' must already be set, through the constructor or SetSelectedPrograms, because RunProcess
    ''' clones it. With bOnThread True the work runs on a new thread and Start returns at once. With
    ''' False it runs on the caller's thread and blocks until the form closes itself.
    ''' </summary>
    Public Sub Start(ByVal bOnThread As Boolean)
        m_bOnThread = bOnThread
        m_lErrorCount = 0

        If Not gblOptions.cThisECR Is Nothing Then
            m_iEcrNo = gblOptions.cThisECR.EcrNo
        End If

        If m_bOnThread Then
            Dim t As New Threading.Thread(AddressOf RunProcess)
            t.Start()
        Else
            RunProcess()
        End If

    End Sub

    Private Delegate Sub DelegateUpdateLabel(ByVal szText As String, ByVal bError As Boolean)
    ''' <summary>
    ''' When called from a worker thread, it re-enters itself on the label's thread through Invoke
    ''' and swallows any exception Invoke throws. On the UI thread it shows the text and forces an
    ''' immediate repaint. Error messages hold for one second so they can be read before the next
    ''' message replaces them; other messages hold for 10 ms.
    ''' </summary>
    Private Sub UpdateLabel(ByVal szText As String, ByVal bError As Boolean)
        If m_bOnThread = False Then
            If lblMessage.InvokeRequired Then
                Dim d As New DelegateUpdateLabel(AddressOf UpdateLabel)
                Try
                    lblMessage.Invoke(d, New Object() {szText, bError})
                Catch ex As Exception

                End Try
            Else
                lblMessage.Visible = True
                lblMessage.Text = szText
                lblMessage.Update()
                If bError Then
                    System.Threading.Thread.Sleep(1000)
                Else
                    System.Threading.Thread.Sleep(10)
                End If
            End If
        End If
    End Sub

    Private Delegate Sub DelegateProgressBarValue(ByVal iVal As Integer)
    ''' <summary>
    ''' Uses the same marshalling pattern as UpdateLabel. A value of 0 makes the bar visible and
    ''' resets its range to 0–100, so each block series must start with 0 before sending
    ''' percentages.
    ''' </summary>
    Private Sub ProgressBarValue(ByVal iVal As Integer)
        If m_bOnThread = False Then
            If ProgressBar1 IsNot Nothing Then
                If ProgressBar1.InvokeRequired Then
                    Dim d As New DelegateProgressBarValue(AddressOf ProgressBarValue)
                    Try
                        ProgressBar1.Invoke(d, New Object() {iVal})
                    Catch ex As Exception

                    End Try
                Else
                    If iVal = 0 Then
                        ProgressBar1.Visible = True
                        ProgressBar1.Maximum = 100
                        ProgressBar1.Minimum = 0
                    End If
                    ProgressBar1.Value = iVal
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both branches end by closing the form with OK unless the run is in background mode.
    ''' </summary>
    Private Sub RunProcess()
        Select Case m_eMode
            Case eNumMode.eSend
                SendProgramData()

            Case eNumMode.eGet
                GetProgramData()

        End Select
    End Sub

    ''' <summary>
    ''' Walks every selected program against every recordset type. For each unlinked program entry
    ''' with the same program number, it asks the web service for that program in Unicode. The first
    ''' failure aborts the whole run only while nothing has succeeded yet; after one success, later
    ''' failures are shown and skipped. For example, with programs 3 and 5 selected: if 3 fails
    ''' first the run stops, but if 3 succeeds and 5 fails, 5's error is shown and the loop carries
    ''' on.
    ''' </summary>
    Private Sub GetProgramData()
        Dim oCrit As New cRecordset
        Dim lOffset As Long = m_lOffset
        Dim oProgItem As RoundedListViewItem
        ' Iterates a shallow copy, so changes made to the stored list during the run do not affect
        ' the loop.
        Dim arrProgs As ArrayList = CType(m_arrSelectedPrograms.Clone, ArrayList)
        Dim oRs As New cRecordset
        Dim oCollection As cCollection
        Dim oProgInfo As cRecordset.cProgInfo
        Dim oSelectedProg As cRecordset.cProgInfo
        Dim bError As Boolean = False
        Dim szMessage As String = String.Empty
        Dim oStockNetProgram As New cGetStockNetProgramData(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath)
        Dim oGetResult As cEPOSFileImportRequests.GetProgramResult
        Dim iSucceedCount As Integer = 0

        UpdateLabel("Please Wait.", False)

        For Each oProgItem In arrProgs
            oSelectedProg = CType(oProgItem.ItemData, cRecordset.cProgInfo)

            For Each oType As Type In gblOptions.arrDataBaseTypes
                ' Each entry is a recordset type; a fresh instance is created only to read its
                ' ProgramInfo collection.
                oRs = CType(Activator.CreateInstance(oType.UnderlyingSystemType), cRecordset)
                oCollection = oRs.ProgramInfo
                If oCollection IsNot Nothing Then
                    For Each oProgInfo In oCollection.Items
                        oSelectedProg = CType(oProgItem.ItemData, cRecordset.cProgInfo)
                        If oProgInfo.ProgramNo = oSelectedProg.ProgramNo AndAlso oProgInfo.LinkedItem = False Then
                            UpdateLabel("Getting " & oProgInfo.Description, False)
                            oGetResult = oStockNetProgram.GetProgram(oProgInfo.ProgramNo, "UNICODE")
                            If oGetResult IsNot Nothing Then
                                If oGetResult.IsError Then
                                    If oGetResult.ErrorMessage IsNot Nothing Then
                                        UpdateLabel("Error " & oGetResult.ErrorMessage, True)
                                    Else
                                        UpdateLabel("Unknown Error", True)
                                    End If
                                    ' iSucceedCount stays zero only until the first successful
                                    ' get, so an error is fatal only at the start of the run.
                                    If iSucceedCount = 0 Then
                                        bError = True
                                        Exit For
                                    Else
                                        ' Moves on to the next program entry of the same recordset
                                        ' type.
                                        Continue For
                                    End If
                                Else
                                    iSucceedCount += 1
                                    UpdateLabel("Got " & oRs.TableName, False)
                                End If
                            Else
                                UpdateLabel("Error Getting " & oRs.TableName, True)
                                If iSucceedCount = 0 Then
                                    bError = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
                ' Carries the abort flag outward, first through the type loop and then through the
                ' program loop.
                If bError Then
                    Exit For
                End If
            Next
            If bError Then
                Exit For
            End If
        Next

        ' The get service is closed once, after all programs, on every path including an abort.
        oStockNetProgram.Close()

        'Tidy up any db backup files that are knocking around
        cUtilities.DeleteFilesFromFolder(gblOptions.szAppPath, "StockNetSendProg_*.*", -1)

        If m_bOnThread = False Then
            CloseForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Handles each selected program against each recordset type that has a matching program entry.
    ''' For each match it builds the table's block files and uploads them in order, then uploads any
    ''' image files the table's rows reference. Block and image failures increase m_lErrorCount and
    ''' are logged and shown. Only failures on the block that created the import service stop the
    ''' whole run.
    ''' </summary>
    Private Sub SendProgramData()
        Dim oCrit As New cRecordset
        Dim lOffset As Long = m_lOffset
        Dim oProgItem As RoundedListViewItem
        Dim arrProgs As ArrayList = CType(m_arrSelectedPrograms.Clone, ArrayList)
        Dim oRs As New cRecordset
        Dim oCollection As cCollection
        Dim oProgInfo As cRecordset.cProgInfo
        Dim oSelectedProg As cRecordset.cProgInfo
        Dim bError As Boolean = False
        Dim szMessage As String = String.Empty
        Dim bCreatedService As Boolean = False

        UpdateLabel("Please Wait.", False)

        For Each oProgItem In arrProgs
            oSelectedProg = CType(oProgItem.ItemData, cRecordset.cProgInfo)

            For Each oType As Type In gblOptions.arrDataBaseTypes
                oRs = CType(Activator.CreateInstance(oType.UnderlyingSystemType), cRecordset)
                oCollection = oRs.ProgramInfo
                If oCollection IsNot Nothing Then
                    For Each oProgInfo In oCollection.Items
                        oSelectedProg = CType(oProgItem.ItemData, cRecordset.cProgInfo)
                        If oProgInfo.ProgramNo = oSelectedProg.ProgramNo Then

                            If oRs.StockNetTableName <> String.Empty Then
                                Dim oSendResult As cEPOSFileImportRequests.ImportFileResult = Nothing
                                ' Returns the block files for this table. Each carries its file
                                ' name, whether it continues a previous block, and the offset
                                ' field name; Nothing means there is nothing to send.
                                Dim arrFiles As ArrayList = oRs.CreateStockNetProgData(gblOptions.szAppPath, oProgInfo, m_lOffset, m_iEcrNo)
                                Dim oStockRes As cRecordset.cStockNetSendFileResult
                                Dim lBlockNo As Long = 1

                                If arrFiles IsNot Nothing Then
                                    ' Resets the progress bar for this table's block series.
                                    ProgressBarValue(0)
                                    For Each oStockRes In arrFiles
                                        Dim oFileStream As System.IO.FileStream = Nothing
                                        Dim arrBuffer As Byte() = Nothing
                                        oFileStream = cUtilities.OpenFileStream(oStockRes.m_szFileName)
                                        If oFileStream IsNot Nothing Then
                                            Dim lBufferLen As Long = oFileStream.Length
                                            If lBufferLen > 0 Then
                                                ' The buffer holds the whole file. Empty files are
                                                ' skipped without sending or counting an error, but
                                                ' the block number still advances.
                                                ReDim arrBuffer(lBufferLen - 1)
                                                oFileStream.Read(arrBuffer, 0, lBufferLen)
                                            End If
                                            cUtilities.CloseFileStream(oFileStream)
                                            If lBufferLen > 0 Then
                                                UpdateLabel("Sending " & oRs.TableName & " Block " & lBlockNo, False)
                                                Dim bCreatedOKService As Boolean = False
                                                ' bCreatedOKService is True only for the block that
                                                ' created the service, which is the first block sent
                                                ' in the run. The abort checks below therefore apply
                                                ' to that block alone.
                                                If m_EPOSFileImportService Is Nothing Then
                                                    m_EPOSFileImportService = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                                    bCreatedOKService = True
                                                Else
                                                    bCreatedOKService = False
                                                End If
                                                oSendResult = m_EPOSFileImportService.ImportPosLinkFile(arrBuffer, arrBuffer.Length, oStockRes.m_bIsContinue, m_lOffset, oStockRes.m_szOffsetField)
                                                ' Gives the percentage of this table's blocks done.
                                                ' With three files, block 1 gives 33, block 2 gives
                                                ' CInt(66.67) = 67, and block 3 gives 100.
                                                ProgressBarValue(CInt(lBlockNo / arrFiles.Count * 100.0))
                                                ' A Nothing result becomes an error result carrying
                                                ' the service's LastException. szMessage is set only
                                                ' in this case, and the abort check below relies on
                                                ' that.
                                                If oSendResult Is Nothing Then
                                                    oSendResult = New cEPOSFileImportRequests.ImportFileResult
                                                    oSendResult.ErrorMessage = m_EPOSFileImportService.LastException
                                                    oSendResult.ErrorCount = 1
                                                    szMessage = oSendResult.ErrorMessage
                                                End If
                                                If oSendResult.ErrorCount > 0 Then
                                                    m_lErrorCount += 1
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eError, "SendProgramData: " & oSendResult.ErrorMessage, cLog.SeverityLevel.eSevere)
                                                    UpdateLabel(oSendResult.ErrorMessage, True)
                                                End If
                                                If bCreatedOKService Then
                                                    ' Every later request reuses the same company code,
                                                    ' so an invalid company code on the first block
                                                    ' stops the run here.
                                                    If oSendResult.ErrorMessage IsNot Nothing AndAlso oSendResult.ErrorMessage.ToLower.IndexOf("invalid company code") > -1 Then
                                                        'Invalid company code
                                                        bError = True
                                                        Exit For
                                                    ElseIf bError Then
                                                        Exit For
                                                    ElseIf szMessage.Length > 0 Then
                                                        'Got a real error (not invalid company code)
                                                        bError = True
                                                        Exit For
                                                    End If
                                                End If

                                            End If
                                        Else
                                            UpdateLabel("Failed To Open File: " & oStockRes.m_szFileName, True)
                                            ' A block file that cannot be opened ends this table's
                                            ' block series. The remaining blocks are not sent, but
                                            ' the image pass for the table still runs.
                                            Exit For
                                        End If
                                        lBlockNo += 1
                                    Next
                                End If
                            End If


                            ' Only the recordset types listed below carry image file names. The
                            ' field name decides which column is read, and the folder decides
                            ' which subfolder under Images is searched. Any other type leaves
                            ' szFieldName empty and skips the image pass.
                            Dim szFieldName As String = String.Empty
                            Dim szImageFolder As String = String.Empty
                            If TypeOf oRs Is cKeyboardDet Then
                                szFieldName = "ImageFileName"
                                szImageFolder = "Keyboard"
                            End If
                            If TypeOf oRs Is cFunctionBarDet Then
                                szFieldName = "ImageFileName"
                                szImageFolder = "Keyboard"
                            End If
                            If TypeOf oRs Is cPaymentKeybDet Then
                                szFieldName = "ImageFileName"
                                szImageFolder = "Keyboard"
                            End If
                            If TypeOf oRs Is cReportsKeybDet Then
                                szFieldName = "ImageFileName"
                                szImageFolder = "Keyboard"
                            End If
                            If TypeOf oRs Is cProgramKeybDet Then
                                szFieldName = "ImageFileName"
                                szImageFolder = "Keyboard"
                            End If
                            If TypeOf oRs Is cMainMenuKeybDet Then
                                szFieldName = "ImageFileName"
                                szImageFolder = "Keyboard"
                            End If
                            If TypeOf oRs Is cTablePlanHead Then
                                szFieldName = "ImageFileName"
                                szImageFolder = "TablePlan"
                            End If
                            If TypeOf oRs Is cPluInfo Then
                                szFieldName = "PluImage"
                                szImageFolder = "PLUNotes"
                            End If
                            If szFieldName.Length > 0 Then
                                ' Positions on the rows whose image field is not empty and walks
                                ' them to EOF. A row whose file is missing from disk is skipped
                                ' without an error.
                                oRs.Find(szFieldName & " <> ''", True)
                                While oRs.EOF = False
                                    If oRs.StringValue(szFieldName) <> String.Empty Then
                                        If IO.File.Exists(gblOptions.szAppPath & "Images\" & szImageFolder & "\" & oRs.StringValue(szFieldName)) = True Then
                                            Dim oFileStream As System.IO.FileStream = Nothing
                                            Dim arrBuffer As Byte() = Nothing
                                            oFileStream = cUtilities.OpenFileStream(gblOptions.szAppPath & "Images\" & szImageFolder & "\" & oRs.StringValue(szFieldName))
                                            If oFileStream IsNot Nothing Then
                                                Dim lBufferLen As Long = oFileStream.Length
                                                If lBufferLen > 0 Then
                                                    ReDim arrBuffer(lBufferLen - 1)
                                                    oFileStream.Read(arrBuffer, 0, lBufferLen)
                                                End If
                                                cUtilities.CloseFileStream(oFileStream)
                                                If lBufferLen > 0 Then
                                                    If m_EPOSFileImportService Is Nothing Then
                                                        m_EPOSFileImportService = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                                    End If
                                                    ' Uploads the image with its subfolder and the file
                                                    ' name stored in the row. Failures here are counted
                                                    ' and shown but never stop the run.
                                                    Dim oRes As cEPOSFileImportRequests.SendFileResult = m_EPOSFileImportService.ImportPosLinkImageFile(arrBuffer, arrBuffer.Length, szImageFolder, CType(oRs.Fields(szFieldName), String))
                                                    If oRes Is Nothing Then
                                                        oRes = New cEPOSFileImportRequests.SendFileResult
                                                        oRes.ErrorMessage = m_EPOSFileImportService.LastException
                                                        oRes.IsError = True
                                                    End If
                                                    If oRes.IsError Then
                                                        m_lErrorCount += 1
                                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eError, "SendProgramData: " & oRes.ErrorMessage, cLog.SeverityLevel.eSevere)
                                                        UpdateLabel(oRes.ErrorMessage, True)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    oRs.MoveNext()
                                End While
                                ' Closes the recordset after the image pass; types without an
                                ' image field are not searched or closed here.
                                oRs.Close()
                            End If
                            ' Only the first matching program entry of each recordset type is
                            ' processed; the loop then moves to the next type.
                            Exit For
                        Else
                            If bError Then
                                Exit For
                            End If
                        End If
                    Next
                End If
                If bError Then
                    Exit For
                End If
            Next
            If bError Then
                Exit For
            End If
        Next

        ' Disposing and clearing the shared service means the next send run creates a fresh one,
        ' so the first-block abort checks apply again.
        If Not m_EPOSFileImportService Is Nothing Then
            m_EPOSFileImportService.Dispose()
            m_EPOSFileImportService = Nothing
        End If

        'Tidy up any db backup files that are knocking around
        cUtilities.DeleteFilesFromFolder(gblOptions.szAppPath, "StockNetSendProg_*.*", -1)

        If m_bOnThread = False Then
            CloseForm(System.Windows.Forms.DialogResult.OK)
        End If


    End Sub

    ''' <summary>
    ''' Stores the mode, offset and initial selection, and builds the three columns, with the third
    ''' captioned Send or Get to match the mode. InitList must still be called to fill the rows.
    ''' </summary>
    Public Sub New(ByVal lOffset As Long, ByVal bWantMessage As Boolean, ByVal arrSelectedPrograms As ArrayList, ByVal eMode As eNumMode)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()

        m_eMode = eMode
        m_lOffset = lOffset
        m_bWantMessage = bWantMessage
        m_arrSelectedPrograms = arrSelectedPrograms

        ' Turns off list beeps when the terminal's silent flag is set.
        RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eSilent)

        RoundedListview1.AddCol(1, 1, "XXX", StringAlignment.Near, "No.")
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
        Select Case m_eMode
            Case eNumMode.eSend
                RoundedListview1.AddCol(3, 1, "XXXX", StringAlignment.Near, "Send")
            Case eNumMode.eGet
                RoundedListview1.AddCol(3, 1, "XXXX", StringAlignment.Near, "Get")

        End Select
        RoundedListview1.ItemPadding = 10
        RoundedListview1.ShowHeaders = True
        RoundedListview1.AllowSort = False

        If gblOptions.cThisECR IsNot Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eSilent)
        End If
    End Sub

    ''' <summary>
    ''' Lets a caller capture the currently toggled rows before calling Start.
    ''' </summary>
    Public Sub SetSelectedPrograms()
        m_arrSelectedPrograms = RoundedListview1.GetSelectedToggledItems()
    End Sub

    ''' <summary>
    ''' Rebuilds the rows with a select-all row first. One row per program follows, gathered from
    ''' every recordset type except loyalty schemes, images and background images, and all rows are
    ''' toggled on.
    ''' </summary>
    Public Sub InitList()

        RoundedListview1.ClearItems()
        RoundedListview1.SizeToCols(2)

        Me.Title = "Select Program"
        RoundedListview1.MultiToggleMode = True

        Dim oProgItem As RoundedListViewItem
        Dim oAllProgsItem As RoundedListViewItem
        Select Case m_eMode
            Case eNumMode.eSend
                RoundedListview1.SetToggleCol(3, "Send", "")

                RoundedListview1.DisableDoubleClick = True 'No double click OK
                oAllProgsItem = New RoundedListViewItem
                oAllProgsItem.SetItem(1, 1, "")
                oAllProgsItem.SetItem(2, 1, "<<SEND ALL>>")
                ' ItemData 0 marks the select-all row rather than a program entry.
                oAllProgsItem.ItemData = 0
                oAllProgsItem.SelectAllItem = True
                RoundedListview1.AddItem(oAllProgsItem)

            Case eNumMode.eGet
                RoundedListview1.SetToggleCol(3, "Get", "")

                RoundedListview1.DisableDoubleClick = True 'No double click OK
                oAllProgsItem = New RoundedListViewItem
                oAllProgsItem.SetItem(1, 1, "")
                oAllProgsItem.SetItem(2, 1, "<<GET ALL>>")
                oAllProgsItem.ItemData = 0
                oAllProgsItem.SelectAllItem = True
                RoundedListview1.AddItem(oAllProgsItem)
        End Select


        ' Each recordset type adds its own rows to this SortedList. Iterating it below yields them
        ' in key order, whatever the order of the types.
        Dim oProgSortedList As New SortedList
        For Each oType As Type In gblOptions.arrDataBaseTypes
            Dim oRs As cRecordset
            oRs = CType(Activator.CreateInstance(oType.UnderlyingSystemType), cRecordset)
            Dim bAdd As Boolean = True
            If TypeOf oRs Is cLoyaltyScheme Then
                bAdd = False
            End If
            If TypeOf oRs Is cImages Then
                bAdd = False
            End If
            If TypeOf oRs Is cBackgroundImages Then
                bAdd = False
            End If
            If bAdd Then
                oRs.StockNetAddProgItem(oProgSortedList, True, 0)
            End If
        Next

        For Each oItem As DictionaryEntry In oProgSortedList
            oProgItem = CType(oItem.Value, RoundedListViewItem)
            RoundedListview1.AddItem(oProgItem)
        Next

        'Set them all as selected to start with
        RoundedListview1.ToggleAll(True)

        RoundedListview1.Refresh()

    End Sub

    Private Sub frmSendToStockNet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Cancel from the popup frame closes the form with Cancel and transfers nothing, as does
    ''' Cancel from the list.
    ''' </summary>
    Private Sub frmSendProgram_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed

        CloseForm(System.Windows.Forms.DialogResult.Cancel)

    End Sub

    Private Sub frmSelectProgram_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        OnOK()

    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed

        CloseForm(System.Windows.Forms.DialogResult.Cancel)

    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        'Send Program
        OnOK()
    End Sub

    ''' <summary>
    ''' Takes the toggled rows, refreshes the terminal number, hides the list and runs RunProcess on
    ''' a new thread, which keeps the form responsive. m_bOnThread is left unchanged, so with its
    ''' default False the progress is shown through Invoke and the form closes itself with OK when
    ''' done. Nothing happens if no selection is returned.
    ''' </summary>
    Private Sub OnOK()
        AutoCloseTimeOut = 0

        Dim oSelectedProg As cRecordset.cProgInfo
        m_arrSelectedPrograms = RoundedListview1.GetSelectedToggledItems()

        If gblOptions.cThisECR IsNot Nothing Then
            m_iEcrNo = gblOptions.cThisECR.EcrNo
        End If

        If Not m_arrSelectedPrograms Is Nothing Then

            RoundedListview1.Visible = False
            UpdateLabel("", False)

            Dim t As New Threading.Thread(AddressOf RunProcess)
            t.Start()
        End If

    End Sub

End Class
