' Pulls pending data updates, image files and biometric templates from a remote file-import
' service and applies them on this terminal, inside a popup that shows progress and errors.
' CheckForUpdates either starts DoCheck on a worker thread while the form is shown modally, or
' runs DoCheck inline on the caller's thread. DoCheck holds a shared lock while it retries failed
' images, replays leftover .upd files, handles image add and delete records, then downloads, backs
' up, acknowledges and extracts each update batch in turn. Every download is written under a
' temporary ".{d}" name and then moved into place, and paths built from service data are checked
' with IsPathInside first. Results reach the rest of the program only through the events, and the
' worker thread touches controls only through the Invoke-marshalling helpers.
Imports System.Collections.Generic
Imports EposDatabase
Imports Newtonsoft.Json
Imports System.IO

''' <summary>
''' Per-run state (m_bShow, m_bDoingStockNetUpdate, m_bRunning) belongs to each instance, but the
''' lock that DoCheck takes is Shared, so runs from different instances of this form still happen
''' one at a time.
''' </summary>
Public Class frmGetStockLinkUpdates
    Inherits frmPopupBase

    ''' <summary>
    ''' Outcome of a check. m_szError is not only used for failures: DoCheck also stores success
    ''' text such as "2 Files Applied OK" in it, so a non-empty message does not by itself mean
    ''' something went wrong; test m_bError.
    ''' </summary>
    Public Class cResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Raised by DoCheck once for each recordset type whose table was touched by a batch, after
    ''' that recordset has been cached; bShow passes on whether the form was shown. Like every event
    ''' here, it is raised on the worker thread when the form is shown, so handlers that touch
    ''' controls must marshal themselves.
    ''' </summary>
    Public Event CheckForReInit(ByVal sender As Object, ByVal objRecordset As cRecordset, ByVal bShow As Boolean)
    ''' <summary>
    ''' Raised once per batch that touched any table, after the tables are re-cached. The hashtable
    ''' is keyed by ProgramNo and is not cleared between batches, so later batches pass the programs
    ''' gathered by earlier ones as well.
    ''' </summary>
    Public Event OnUpdateComplete(sender As Object, arrGotPrograms As Hashtable)
    ''' <summary>
    ''' Raised at the end of CheckForStockNetImageUpdates when any printer-logo record, update or
    ''' delete, was seen.
    ''' </summary>
    Public Event SendPrinterLogo(sender As Object)
    ''' <summary>
    ''' Raised at the end of CheckForStockNetImageUpdates when any backdrop record, update or
    ''' delete, was seen.
    ''' </summary>
    Public Event ReadBackGroundImages(sender As Object)
    ''' <summary>
    ''' Raised once for each program collected during the run, after every batch has been processed,
    ''' even when a later step reported an error.
    ''' </summary>
    Public Event CheckAfterProgramEdit(sender As Object, objProg As cRecordset.cProgInfo)
    ''' <summary>
    ''' Raised only when the service answers successfully but returns no file list.
    ''' </summary>
    Public Event SetHeartbeat(sender As Object)
    ''' <summary>
    ''' Raised after every file handed to the extractor in a batch; the extractor passed ByRef holds
    ''' the state built up by the batch so far, not only the file just applied.
    ''' </summary>
    Public Event HandlePluStock(ByVal sender As Object, ByRef objExtract As cStockNetUpdateFile)

    'Like many other screens, progress is shown usually by changing text of status label, but we only really use this
    'screen for displaying Errors (which are usually quite long and need 2 lines)
    'so here instrad of using prompt, we have to use the progress bar
    Private Delegate Sub DelegateProgressVisible(ByVal bVisible As Boolean)
    ''' <summary>
    ''' Shows or hides the progress bar from any thread. Off the UI thread it re-enters itself
    ''' through Invoke, and any exception thrown by Invoke is swallowed so the worker thread carries
    ''' on.
    ''' </summary>
    Private Sub ProgressVisible(ByVal bVisible As Boolean)
        If (ProgressBar1 IsNot Nothing) Then
            If ProgressBar1.InvokeRequired Then
                Dim d As New DelegateProgressVisible(AddressOf ProgressVisible)
                Try
                    ' Control.Invoke is synchronous, so the worker thread waits here until the UI
                    ' thread has run the call.
                    Me.ProgressBar1.Invoke(d, New Object() {bVisible})
                Catch ex As Exception
                End Try
                Return
            End If
            ' Minimum is reset to zero each time the bar is shown or hidden, because ExtractUpdate
            ' receives ProgressBar1 and drives its value.
            Me.ProgressBar1.Minimum = 0
            Me.ProgressBar1.Visible = bVisible
        End If 
    End Sub

    ''' <summary>
    ''' Starts True and is only read in this class: DoCheck checks it before each downloaded file,
    ''' after each applied file and between batches, so clearing it through Running stops the run at
    ''' the next such point.
    ''' </summary>
    Private m_bRunning As Boolean = True
    Public Property Running As Boolean
        Get
            Return m_bRunning
        End Get
        Set(value As Boolean)
            m_bRunning = value
        End Set
    End Property

    Private Delegate Sub DelegateKeyPadVisible(ByVal bVisible As Boolean)
    ''' <summary>
    ''' Shows or hides the keypad from any thread, using the same Invoke pattern as ProgressVisible.
    ''' </summary>
    Private Sub KeyPadVisible(ByVal bVisible As Boolean)
        If (KeyPadControl1 IsNot Nothing) Then
            If Me.KeyPadControl1.InvokeRequired Then
                Dim d As New DelegateKeyPadVisible(AddressOf KeyPadVisible)
                Try
                    Me.KeyPadControl1.Invoke(d, New Object() {bVisible})
                Catch ex As Exception
                End Try
                Return
            End If
            KeyPadControl1.Visible = bVisible
        End If
    End Sub

    Private Delegate Sub DelegateCloseTimeout(ByVal iTimeout As Integer)
    ''' <summary>
    ''' Sets AutoCloseTimeOut on the UI thread. DoCheck sets it to 0 while work is in progress so
    ''' the shown form stays open, and to 30 when a shown run ends.
    ''' </summary>
    Private Sub SetCloseTimeout(ByVal iTimeout As Integer)
        If Me.InvokeRequired Then
            Dim d As New DelegateCloseTimeout(AddressOf SetCloseTimeout)
            Try
                Me.Invoke(d, New Object() {iTimeout})
            Catch ex As Exception
            End Try
            Return
        End If
        AutoCloseTimeOut = iTimeout
    End Sub

    Private Delegate Sub DelegateInitOK()
    ''' <summary>
    ''' Turns the keypad into a single OK button and makes it visible, so the user can dismiss the
    ''' form. DoCheck calls it after each error prompt and again at the end of every run.
    ''' </summary>
    Public Sub InitOK()
        If Me.InvokeRequired Then
            Dim d As New DelegateInitOK(AddressOf InitOK)
            Try
                Me.Invoke(d)
            Catch ex As Exception
            End Try
            Return
        End If
        ' Button 1 is used because ButtonText resets the keypad only for button 1, which drops any
        ' earlier buttons.
        ButtonText(1, cUsrTxt.Txt("OK"))
        KeyPadVisible(True)
    End Sub

    Private Delegate Sub DelegateButtonText(ByVal iButton As Long, ByVal szCaption As String)
    ''' <summary>
    ''' Sets the caption of one keypad button from any thread. Button 1 resets the pad to one column
    ''' first; a higher number only widens the pad. For example ButtonText(1, "OK") then
    ''' ButtonText(3, "X") leaves Cols at 3 with button 1 still set.
    ''' </summary>
    Public Sub ButtonText(ByVal iButton As Long, ByVal szCaption As String)
        If Me.InvokeRequired Then
            Dim d As New DelegateButtonText(AddressOf ButtonText)
            Try
                Me.Invoke(d, New Object() {iButton, szCaption})
            Catch ex As Exception
            End Try
            Return
        End If
        ' Resetting on button 1 means callers must always start a layout with button 1 before
        ' adding others.
        If (iButton = 1) Then
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
        End If
        ' Cols only grows here, so the column count is the highest button number set since the
        ' last reset.
        If KeyPadControl1.Cols < iButton Then
            KeyPadControl1.Cols = iButton
        End If
        KeyPadControl1.InitKey(iButton, 1, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.Normal, _
                             szCaption, Nothing, CustomControl.Theme.ImagePosition.Centre, False, 1, String.Empty, Nothing, 0)
    End Sub

    ''' <summary>
    ''' Applies the terminal's own button theme when it has the UseTerminalTheme flag, else the
    ''' global default theme. With no terminal record the default theme is used and BeepDisabled is
    ''' left at its designer value.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        If (gblOptions.cThisECR IsNot Nothing) Then
            If (gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseTerminalTheme)) Then
                KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
            KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NoKeyPress)
        Else
            KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        KeyPadControl1.FontSize = GetDefaultFontSize()
        KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
    End Sub

    ''' <summary>
    ''' True while DoCheck is running on this instance; CheckForUpdates refuses to start a second
    ''' check while it is set. DoCheck clears it at the end of the locked block and in its Catch.
    ''' </summary>
    Private m_bDoingStockNetUpdate As Boolean
    ''' <summary>
    ''' Remembers the bShow given to CheckForUpdates so DoCheck can pass it to CheckForReInit and
    ''' decide whether to set the closing timeout.
    ''' </summary>
    Private m_bShow As Boolean
    ''' <summary>
    ''' Starts a check. With bShow the work runs on a new thread and ShowDialog blocks the caller
    ''' until the form is closed; without it DoCheck runs to completion on the caller's thread. The
    ''' returned result only ever reports the "Already Checking For Updates" case, because DoCheck
    ''' keeps its own result to itself.
    ''' </summary>
    Public Function CheckForUpdates(ByVal bShow As Boolean, ByVal objParent As Form) As cResult
        Dim objResult As New cResult()
        If m_bDoingStockNetUpdate Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Already Checking For Updates")
            Return objResult
        End If
        ' Cleared before the form is shown, so a timeout left over from an earlier run cannot
        ' close it while the new run is starting.
        SetCloseTimeout(0) 'dont want this to close if shown
        m_bShow = bShow
        'Just clear any prompts
        ProgressVisible(False)
        KeyPadVisible(False)
        If bShow Then
            'Actually run the code for the stocknet updates in another thread, since reading the excel files etc. can take some time
            'so we dont want to be holding up the main thread
            Dim thrdCheckForUpdates As New System.Threading.Thread(AddressOf DoCheck)
            thrdCheckForUpdates.Start()
            ' ShowDialog returns when the form closes, whether by the OK button or by the
            ' auto-close timeout; that is independent of the worker thread finishing.
            ShowDialog(objParent)
        Else
            DoCheck()
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Fetches one image from the service into Images\szFolder and returns True on failure, False
    ''' on success or when nothing needed doing. The local file's checksum, or an empty string when
    ''' there is no local file, is sent so the service can report that the file is unchanged. Data
    ''' is written to a temporary ".{d}" file, unzipped first when flagged compressed, then moved
    ''' over the destination. Service errors other than hash-match or file-not-found, and a null
    ''' service result, are recorded through LogFailedImage so DownloadFailedImages can retry them.
    ''' </summary>
    Private Function DownLoadImageProc(ByVal objService As cEPOSFileImportRequests, ByVal szFile As String, ByVal szFolder As String) As Boolean
        Dim bError As Boolean = False

        'hmm always get
        Dim bGetFile As Boolean
        bGetFile = True
        Dim objResult As cEPOSFileImportRequests.GetFileResult
        ' Example: szFolder "Keyboard" and szFile "beer.png" give the temporary path
        ' Images\Keyboard\beer.{d} and the destination Images\Keyboard\beer.png.
        Dim szPath As String = gblOptions.szAppPath & "Images\" & szFolder & "\" & System.IO.Path.GetFileNameWithoutExtension(szFile) & ".{d}"
        Dim szDestination As String = gblOptions.szAppPath & "Images\" & szFolder & "\" & szFile

        Dim szMyChecksum As String

        Dim szFileName As String = IO.Path.GetFileName(szDestination)

        ' An empty checksum marks the file as missing locally, so the service has nothing to
        ' compare against.
        If EposDatabase.cUtilities.FileExists(szDestination) Then
            szMyChecksum = EposDatabase.cUtilities.GetFileCheckSum(szDestination)
        Else
            szMyChecksum = String.Empty
        End If

        ' Set directly, without passing through cUsrTxt like most other prompts in this form.
        Me.Prompt = "Downloading Image: " & szFileName

        objResult = objService.GetImageFile(szFile, szFolder, szMyChecksum, bGetFile)

        If (objResult IsNot Nothing) Then
            If (Not objResult.IsError) Then
                If (objResult.Data IsNot Nothing) Then
                    Dim arrFileData As Byte() = Nothing
                    If (objResult.Compressed) Then
                        Dim szRet As EposDatabase.cZIPUtilitiy.cExtractByteArrayResult
                        ' The compressed payload is unpacked in memory; only when unpacking
                        ' reports no error is there data to write.
                        szRet = (New EposDatabase.cZIPUtilitiy).ExtractByteArray(objResult.Data)
                        If (Not szRet.m_bError) Then
                            arrFileData = szRet.m_arrRet
                        End If
                    Else
                        arrFileData = objResult.Data
                    End If
                    If (arrFileData IsNot Nothing) Then
                        '-------------------------------------------------------------------
                        'write to file
                        Dim fs As FileStream = Nothing

                        ' Both the temporary path and the destination must resolve inside the
                        ' Images folder; a file or folder name containing ".." fails this, fs
                        ' stays Nothing and the call is logged and returns True.
                        If (IsPathInside(gblOptions.szAppPath & "Images", szDestination) AndAlso IsPathInside(gblOptions.szAppPath & "Images", szPath)) Then
                            fs = EposDatabase.cUtilities.CreateFileStream(szPath)
                        End If
                        EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadImages For File: " & szDestination)
                        If fs IsNot Nothing Then
                            Try
                                fs.Write(arrFileData, 0, arrFileData.Length)
                            Catch e As Exception
                                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadImages Write Exception: " & e.Message)
                                bError = True
                            End Try
                            ' The stream is closed before the rename so the temporary file is no
                            ' longer held open when it is moved.
                            EposDatabase.cUtilities.CloseFileStream(fs)
                            If (Not bError) Then
                                ' The destination is only replaced after the whole payload was
                                ' written, so an interrupted download never leaves a partial image
                                ' under the real name.
                                If (Not EposDatabase.cUtilities.MoveFileEx(szPath, szDestination)) Then
                                    EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadImages Failed To Move File: " & szPath & " To: " & szDestination)
                                    bError = True
                                End If
                            End If
                        Else
                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadImages Failed To Open File: " & szPath)
                            bError = True
                        End If
                    End If
                Else
                    EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadImages File: " & szDestination & " No Data")
                End If
            Else
                ' A hash match means the local copy is already current and file-not-found leaves
                ' nothing to retry, so neither is queued nor counted as a failure; both still
                ' reach the log line below.
                If (objResult.IsError) Then
                    If (Not objResult.FileHashMatch) Then
                        If (Not objResult.FileNotFound) Then
                            LogFailedImage(szFile, szFolder, objResult.ErrorMessage)
                            bError = True
                        End If
                    End If
                End If
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadImages File: " & szDestination & " Error: " & EposDatabase.cUtilities.StringValue(objResult.ErrorMessage))
            End If
        Else
            ' A null result means the call itself failed, so the service's LastException text is
            ' recorded as the reason.
            LogFailedImage(szFile, szFolder, objService.LastException)
            bError = True
            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadImages File: " & szDestination & " Service EX: " & objService.LastException)
        End If
        Return bError
    End Function

    ''' <summary>
    ''' Records a failed image as a marker file FailedImages\szFolder\szFile holding FILE=, FOLDER=
    ''' and ERROR= lines. DownloadFailedImages later walks these markers and retries each. An
    ''' existing marker is kept as it is, so the first recorded error stays and a retry that fails
    ''' again does not rewrite it.
    ''' </summary>
    Private Sub LogFailedImage(ByVal szFile As String, ByVal szFolder As String, ByVal szError As String)
        Dim szFileMinusExt As String = System.IO.Path.GetFileNameWithoutExtension(szFile)
        If (szError Is Nothing) Then
            szError = String.Empty
        End If

        Dim szNewPath As String = gblOptions.szAppPath & "FailedImages\" & szFolder
        Dim szNewFile As String = szNewPath & "\" & szFile
        ' The trailing separator makes the folder itself be checked as a directory; names that
        ' would escape FailedImages are dropped without writing anything.
        If (Not IsPathInside(gblOptions.szAppPath & "FailedImages", szNewPath & "\") OrElse Not IsPathInside(gblOptions.szAppPath & "FailedImages", szNewFile)) Then Return
        EposDatabase.cUtilities.CreateFolder(szNewPath)
        ' Returning here keeps one marker per image no matter how often the download fails.
        If EposDatabase.cUtilities.FileExists(szNewFile) Then Return

        Dim sw As IO.StreamWriter
        sw = EposDatabase.cUtilities.OpenStreamWriter(szNewFile, False, False)
        If (sw IsNot Nothing) Then
            EposDatabase.cUtilities.WriteLine(sw, "FILE=" & szFile)
            EposDatabase.cUtilities.WriteLine(sw, "FOLDER=" & szFolder)
            EposDatabase.cUtilities.WriteLine(sw, "ERROR=" & szError)
        End If
        EposDatabase.cUtilities.CloseStreamWriter(sw)
    End Sub

    ''' <summary>
    ''' Tells whether szPath resolves to szBase or somewhere beneath it. Both are made absolute with
    ''' GetFullPath, the base is given exactly one trailing separator and the path gets one if
    ''' missing, then a case-insensitive prefix test is made. Example: base C:\App\Images and path
    ''' C:\App\Images\..\x.png become C:\App\Images\ and C:\App\x.png\, so the result is False;
    ''' C:\App\ImagesOld\a also fails because of the separator. An empty argument stands for the
    ''' current directory, and any exception from GetFullPath gives False.
    ''' </summary>
    Private Shared Function IsPathInside(ByVal szBase As String, ByVal szPath As String) As Boolean
        Try
            Dim szFullBase As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(szBase), ".", szBase)).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            Dim szFull As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(szPath), ".", szPath))
            ' Adding the separator lets a path equal to the base itself count as inside.
            If (Not szFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString())) Then
                szFull &= System.IO.Path.DirectorySeparatorChar
            End If
            Return szFull.StartsWith(szFullBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Retries every image recorded by LogFailedImage. Each subfolder of FailedImages names the
    ''' image folder and each marker file name is the image's file name; a marker is deleted only
    ''' when DownLoadImageProc reports success. On a repeated failure LogFailedImage finds the
    ''' marker already there, so it stays for the next run.
    ''' </summary>
    Private Sub DownloadFailedImages(ByVal objService As cEPOSFileImportRequests)
        Dim arrDirs As ArrayList = EposDatabase.cUtilities.GetFolders(gblOptions.szAppPath & "FailedImages")
        Dim szFile As String
        Dim szFolder As String = String.Empty
        If (arrDirs IsNot Nothing) Then
            If (arrDirs.Count > 0) Then
                For Each szDir As String In arrDirs
                    ' Example: ...\FailedImages\Keyboard gives the folder name Keyboard, which is
                    ' passed straight to DownLoadImageProc as the Images subfolder.
                    szFolder = System.IO.Path.GetFileNameWithoutExtension(szDir)
                    Dim arrFiles As ArrayList = EposDatabase.cUtilities.GetFiles(szDir)
                    If (arrFiles IsNot Nothing) Then
                        If (arrFiles.Count > 0) Then
                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadFailedImages Folder:" & szDir & " Files: " & arrFiles.Count)
                            For Each szFullName As String In arrFiles
                                szFile = System.IO.Path.GetFileName(szFullName)
                                Me.Prompt = cUsrTxt.Txt("Re-Downloading Image: " & szFile)
                                ' DownLoadImageProc returns True on failure, so Not True here
                                ' means the retry worked and the marker can go.
                                If (Not DownLoadImageProc(objService, szFile, szFolder)) Then
                                    EposDatabase.cUtilities.DeleteFile(szFullName)
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Downloads fingerprint templates for the clerks keyed in arrBioFiles. For each clerk it lists
    ''' the matching files already in BioTemplates with their finger IDs and checksums, sends all
    ''' clerks in one request, and saves each returned template through a temporary ".{d}" file and
    ''' a move. The hashtable is cleared afterwards whatever happened, and templates are reloaded
    ''' when any was saved. Returns False when a save or move failed; service errors only change the
    ''' prompt and still return True.
    ''' </summary>
    Private Function DownLoadBioFiles(ByVal objService As cEPOSFileImportRequests, ByRef arrBioFiles As Hashtable) As Boolean
        Dim bOK As Boolean = True
        If (arrBioFiles IsNot Nothing) Then
            If (arrBioFiles.Count > 0) Then

                'Get any that havee previously downloaded that arent in the list, and write other data that mst be send up to stocknet to check if theyre already extracted.
                Dim arrExisting As ArrayList = EposDatabase.cUtilities.GetFiles(gblOptions.szAppPath & "\BioTemplates")

                Dim arrBioFiles2 As SoapApis.FileImport.BioTemplateFile() = Nothing

                Dim iClerkID As Long
                Dim iFingerID As Long
                Dim arrParts As String()

                Dim ichk As Integer
                Dim iNextItem As Integer
                Dim iDownloaded As Long = 0

                For Each pair As DictionaryEntry In arrBioFiles
                    ' Keys are clerk IDs; the hashtable values are not used here.
                    iClerkID = pair.Key

                    If (arrBioFiles2 Is Nothing) Then
                        ichk = 0
                    Else
                        ichk = arrBioFiles2.Length
                    End If

                    ' The request array grows by one element per clerk, so the clerk's entry is
                    ' always the last one, at index ichk. Example: the first clerk gives ichk 0
                    ' and length 1, the second ichk 1 and length 2.
                    ReDim Preserve arrBioFiles2(ichk)
                    arrBioFiles2(ichk) = New SoapApis.FileImport.BioTemplateFile
                    arrBioFiles2(ichk).m_lClerkID = iClerkID

                    If (arrExisting IsNot Nothing) Then
                        For Each szFullName As String In arrExisting
                            ' Template files are named clerk-finger, so "12-3" gives clerk 12 and
                            ' finger 3. Names with fewer than two parts are ignored, and parts
                            ' after the second are not looked at.
                            arrParts = System.IO.Path.GetFileNameWithoutExtension(szFullName).Split("-")
                            If (arrParts.Length >= 2) Then
                                If (EposDatabase.cUtilities.StringToLong(arrParts(0)) = iClerkID) Then
                                    iFingerID = EposDatabase.cUtilities.StringToLong(arrParts(1))
                                    If (arrBioFiles2(ichk).m_arrBioTemplateItems Is Nothing) Then
                                        iNextItem = 0
                                    Else
                                        iNextItem = arrBioFiles2(ichk).m_arrBioTemplateItems.Length
                                    End If
                                    ' Each matching file adds one template item to this clerk's
                                    ' entry, with its finger ID and current checksum, so the
                                    ' service can leave out templates that have not changed.
                                    ReDim Preserve arrBioFiles2(ichk).m_arrBioTemplateItems(iNextItem)
                                    arrBioFiles2(ichk).m_arrBioTemplateItems(iNextItem) = New SoapApis.FileImport.BioTemplateItem
                                    arrBioFiles2(ichk).m_arrBioTemplateItems(iNextItem).m_lFingerID = iFingerID
                                    arrBioFiles2(ichk).m_arrBioTemplateItems(iNextItem).m_szExistingHash = EposDatabase.cUtilities.GetFileCheckSum(szFullName)
                                End If
                            End If
                        Next
                    End If
                Next

                If (arrBioFiles2 IsNot Nothing) Then
                    Me.Prompt = cUsrTxt.Txt("Downloading Biometric Templates")
                    Dim objResult As cEPOSFileImportRequests.RequestBioTemplatesResult = objService.RequestBioTemplates(arrBioFiles2)
                    If (objResult IsNot Nothing) Then
                        If (Not objResult.IsError) Then
                            If (objResult.Templates IsNot Nothing) Then
                                If (objResult.Templates.Length > 0) Then
                                    Me.Prompt = cUsrTxt.Txt("Downloaded Biometric Templates")
                                    Dim fs As IO.FileStream
                                    Dim szPath As String
                                    Dim szDestination As String
                                    Dim szNewFileName As String

                                    For Each Temp As cEPOSFileImportRequests.ClerkBioFileInfo In objResult.Templates
                                        If (Temp IsNot Nothing) Then
                                            If (Temp.Data IsNot Nothing) Then
                                                ' A template is saved only when its data length
                                                ' equals the length the service reported; a mismatch
                                                ' is skipped without affecting the return value.
                                                If (Temp.Data.Length = Temp.FileLength) Then

                                                    Me.Prompt = cUsrTxt.Txt("Saving Biometric Template For Clerk " & Temp.ClerkID)

                                                    szNewFileName = System.IO.Path.GetFileNameWithoutExtension(Temp.FileName)
                                                    szPath = gblOptions.szAppPath & "BioTemplates\" & szNewFileName & ".{d}"
                                                    szDestination = gblOptions.szAppPath & "BioTemplates\" & Temp.FileName

                                                    fs = Nothing
                                                    ' Only the destination is checked against
                                                    ' BioTemplates; the temporary path sits in the same
                                                    ' folder with the same base name.
                                                    If (IsPathInside(gblOptions.szAppPath & "BioTemplates", szDestination)) Then
                                                        fs = EposDatabase.cUtilities.CreateFileStream(szPath)
                                                    End If
                                                    If (fs Is Nothing) Then
                                                        bOK = False
                                                    Else
                                                        Try
                                                            fs.Write(Temp.Data, 0, Temp.Data.Length)
                                                        Catch ex As Exception
                                                            bOK = False
                                                        End Try
                                                        EposDatabase.cUtilities.CloseFileStream(fs)
                                                        If (bOK) Then
                                                            ' The template is counted as downloaded only after
                                                            ' it has been moved to its final name.
                                                            If (Not EposDatabase.cUtilities.MoveFileEx(szPath, szDestination)) Then
                                                                bOK = False
                                                            Else
                                                                iDownloaded = iDownloaded + 1
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Else
                            ' A service-reported error is shown as the prompt but does not change
                            ' bOK.
                            Me.Prompt = cUsrTxt.Txt("Failed:  ") & ": " & objResult.ErrorMessage
                        End If
                    Else
                        Me.Prompt = cUsrTxt.Txt("Failed:  ") & ": " & objService.LastException
                    End If
                End If
                ' Cleared even after a failed request, so the caller's collection no longer lists
                ' these clerks.
                arrBioFiles.Clear()

                If (iDownloaded > 0) Then
                    Me.Prompt = iDownloaded & " Files Downloaded"
                    ' Only reloaded when at least one template actually reached its final name.
                    cBioMetric.ReadBioTemplates()
                End If
            End If
        End If
        Return bOK
    End Function

    ''' <summary>
    ''' Downloads every image named in arrImages into Images\szFolder and returns True only when all
    ''' succeeded. The hashtable values are file names; keys are ignored. Each entry is tried even
    ''' after an earlier one fails, and the table is cleared only on full success; failures reported
    ''' by the service are already queued under FailedImages by DownLoadImageProc.
    ''' </summary>
    Private Function DownloadImages(ByVal objService As cEPOSFileImportRequests, ByRef arrImages As Hashtable, ByVal szFolder As String) As Boolean
        Dim bErr As Boolean = False
        Dim szFile As String
        If (objService IsNot Nothing) Then
            If (arrImages IsNot Nothing) Then
                If (arrImages.Count > 0) Then
                    EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In DownloadImages For Folder: " & szFolder & " " & arrImages.Count & " Files")
                    For Each R As DictionaryEntry In arrImages
                        szFile = R.Value
                        ' DownLoadImageProc returns True on failure.
                        If (DownLoadImageProc(objService, szFile, szFolder)) Then
                            bErr = True
                        End If
                    Next
                    If (Not bErr) Then
                        arrImages.Clear()
                    End If
                    EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Out DownloadImages For Folder: " & szFolder & " Error: " & bErr)
                End If
            End If
        End If
        Return Not bErr
    End Function

    ''' <summary>
    ''' Applies image add and delete records from the service. It uses objService when given,
    ''' otherwise it creates its own and disposes it at the end. Deletes run first and are
    ''' acknowledged only when the file was removed; updates are saved to fixed names for printer
    ''' logos and backdrops, stale copies with other extensions are removed, and each is
    ''' acknowledged once saved. The first failed update stops the update loop, and the backdrop and
    ''' printer-logo events are raised at the end when such records were seen. The returned result
    ''' only marks a null service answer as an error.
    ''' </summary>
    Private Function CheckForStockNetImageUpdates(ByVal objService As cEPOSFileImportRequests) As cResult
        Dim objResult As New cResult()

        Dim objGetResult As cEPOSFileImportRequests.ImageResult
        Dim arrToUpdate As New ArrayList
        Dim arrToDelete As New ArrayList
        Dim objRec As cEPOSFileImportRequests.ImageUpdateFileRec
        Dim bCreateService As Boolean = False
        Dim bDoBackDrops As Boolean = False
        Dim bDoPrinterLogo As Boolean = False
        If (objService Is Nothing) Then
            objService = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
            bCreateService = True
        End If
        ' When the answer is null or an error both lists stay empty, so the loops below do
        ' nothing.
        objGetResult = objService.CheckForImageUpdates()

        If (objGetResult IsNot Nothing) Then
            If (Not objGetResult.IsError) Then
                If (objGetResult.Files IsNot Nothing) Then
                    For Each objRec In objGetResult.Files
                        ' Records of any other update type are ignored.
                        Select Case objRec.Updatetype
                            Case cEPOSFileImportRequests.ImageUpdateFileRec.ImageUpdateType.Update
                                arrToUpdate.Add(objRec)
                            Case cEPOSFileImportRequests.ImageUpdateFileRec.ImageUpdateType.Delete
                                arrToDelete.Add(objRec)
                        End Select
                    Next
                End If
            End If
        End If

        '31-03-2014 always check for files to delete
        Dim szDeleteFile As String
        For Each objRec In arrToDelete

            Dim szDir As String = String.Empty

            If (objRec IsNot Nothing) Then
                ' Backdrops live in the application folder itself; every other type maps to its
                ' own folder under Images. A type not listed leaves szDir empty and the record is
                ' skipped.
                Select Case objRec.Imagetype
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop
                        ' The flag is set even if the delete below fails, so the backdrops are
                        ' re-read anyway.
                        bDoBackDrops = True
                        szDir = gblOptions.szAppPath
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.PrinterLogo
                        bDoPrinterLogo = True
                        szDir = gblOptions.szAppPath & "Images\PrinterLogo\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.RearDisplay
                        szDir = gblOptions.szAppPath & "Images\RearDisplay\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.ScreenSaver
                        szDir = gblOptions.szAppPath & "Images\ScreenSaver\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.TablePlan
                        szDir = gblOptions.szAppPath & "Images\TablePlan\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Kiosk
                        szDir = gblOptions.szAppPath & "Images\Kiosk\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.KioskScreenSaver
                        szDir = gblOptions.szAppPath & "Images\KioskScreenSaver\"
                End Select

                If (szDir.Length > 0) Then
                    szDeleteFile = objRec.FileName
                    ' The file must resolve inside its folder and the delete must succeed before
                    ' the record is acknowledged, so an undeleted file is never reported as done.
                    If (IsPathInside(szDir, szDir & szDeleteFile) AndAlso EposDatabase.cUtilities.DeleteFile(szDir & szDeleteFile)) Then
                        Me.Prompt = cUsrTxt.Txt("Deleting Image") & ": " & szDeleteFile
                        objService.GetImageUpdateFileComplete(objRec)
                    End If
                End If
            End If
        Next

        'Get any wating to be updated:
        Dim objGetFileResult As cEPOSFileImportRequests.GetFileResult
        For Each objRec In arrToUpdate
            If (objRec IsNot Nothing) Then
                Me.Prompt = cUsrTxt.Txt("Downloading Image") & ": " & objRec.FileName
                ' The service result is fetched before the type is mapped, so a record of an
                ' unknown type is still downloaded but then not saved.
                objGetFileResult = objService.GetImageUpdateFile(objRec)
                Me.Prompt = cUsrTxt.Txt("Download Complete")
                Dim bErr As Boolean = False
                If (objGetFileResult IsNot Nothing) Then
                    If (Not objGetFileResult.IsError) Then
                        If (objGetFileResult.Data IsNot Nothing) Then
                            'save to file
                            Dim szFolder As String = String.Empty

                            ' Same type-to-folder mapping as the delete loop above.
                            Select Case objRec.Imagetype
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop
                                    szFolder = gblOptions.szAppPath
                                    bDoBackDrops = True
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.PrinterLogo
                                    bDoPrinterLogo = True
                                    szFolder = gblOptions.szAppPath & "Images\PrinterLogo\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.RearDisplay
                                    szFolder = gblOptions.szAppPath & "Images\RearDisplay\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.ScreenSaver
                                    szFolder = gblOptions.szAppPath & "Images\ScreenSaver\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.TablePlan
                                    szFolder = gblOptions.szAppPath & "Images\TablePlan\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Kiosk
                                    szFolder = gblOptions.szAppPath & "Images\Kiosk\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.KioskScreenSaver
                                    szFolder = gblOptions.szAppPath & "Images\KioskScreenSaver\"
                            End Select

                            If (szFolder.Length > 0) Then
                                Dim fs As IO.FileStream = Nothing

                                Dim szSavePath As String = szFolder
                                Dim szFilename As String = objRec.FileName
                                'If the image is a backdrop then it HAS to be called Scrnsav.jpg else the screensaver won't display it.
                                'If the image is a logo then it must be called logo.jpg else the printer won't display it
                                Select Case objRec.Imagetype()
                                    ' Printer logos are renamed to "Logo" plus the original
                                    ' extension unless the name starts with "bottomlogo"; for
                                    ' example "Shop.png" becomes "Logo.png" while "BottomLogo.bmp"
                                    ' keeps its name. Backdrops become "scrnsave" plus the
                                    ' extension, so "Beach.jpg" becomes "scrnsave.jpg".
                                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.PrinterLogo
                                        If (Not objRec.FileName.ToLower.StartsWith("bottomlogo")) Then
                                            szFilename = "Logo" & System.IO.Path.GetExtension(objRec.FileName)
                                        End If
                                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop
                                        szFilename = "scrnsave" & System.IO.Path.GetExtension(objRec.FileName)
                                End Select
                                ' szFolder always ends with a separator, so the temporary name is,
                                ' for example, Images\PrinterLogo\Logo.{d}.
                                szSavePath &= System.IO.Path.GetFileNameWithoutExtension(szFilename) & ".{d}"
                                ' Checks that the final name stays inside the target folder;
                                ' otherwise fs stays Nothing and the record counts as failed.
                                If (IsPathInside(szFolder, szFolder & "\" & szFilename)) Then
                                    fs = EposDatabase.cUtilities.CreateFileStream(szSavePath)
                                End If
                                If (fs Is Nothing) Then
                                    bErr = True
                                Else
                                    Try
                                        fs.Write(objGetFileResult.Data, 0, objGetFileResult.Data.Length)
                                    Catch ex As Exception
                                        bErr = True
                                    End Try
                                    EposDatabase.cUtilities.CloseFileStream(fs)
                                    ' The rename only happens after a complete write, and the old
                                    ' copies are only cleared once the rename worked.
                                    If (Not bErr) Then
                                        'Rename the file to target name
                                        If Not EposDatabase.cUtilities.MoveFileEx(szSavePath, szFolder & "\" & szFilename) Then
                                            bErr = True
                                        End If

                                        'have to loop & delete replaced file as well
                                        If Not bErr Then
                                            Dim arrFiles As New ArrayList()
                                            Select Case objRec.Imagetype()
                                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.PrinterLogo
                                                    ' Only renamed logos sweep old copies; for example a
                                                    ' new Logo.png removes Logo.bmp and Logo.jpg, while
                                                    ' bottomlogo files never trigger the sweep.
                                                    If (szFilename.ToLower.StartsWith("logo")) Then
                                                        Dim arrToScan As ArrayList = EposDatabase.cUtilities.GetFiles(szFolder, "Logo.*")
                                                        If (arrToScan IsNot Nothing) Then
                                                            For Each szFile As String In arrToScan
                                                                If System.IO.Path.GetFileName(szFile).ToLower <> szFilename.ToLower Then
                                                                    arrFiles.Add(szFile)
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop
                                                    ' Removes scrnsave files with other extensions so
                                                    ' only the newly saved backdrop is left.
                                                    Dim arrToScan As ArrayList = EposDatabase.cUtilities.GetFiles(szFolder, "scrnsave.*")
                                                    If (arrToScan IsNot Nothing) Then
                                                        For Each szFile As String In arrToScan
                                                            If System.IO.Path.GetFileName(szFile).ToLower <> szFilename.ToLower Then arrFiles.Add(szFile)
                                                        Next
                                                    End If
                                            End Select

                                            For Each szFile As String In arrFiles
                                                EposDatabase.cUtilities.DeleteFile(szFile)
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' A successful answer with no data counts as a failure and stops the
                            ' loop.
                            bErr = True
                        End If
                    Else
                        ' A service-reported error is shown with the OK button but is not copied
                        ' into objResult.
                        bErr = True
                        Me.Prompt = cUsrTxt.Txt("Error") & ": " & objGetFileResult.ErrorMessage
                        InitOK()
                    End If
                Else
                    ' Only a null answer, meaning the call itself failed, marks the returned
                    ' result as an error.
                    bErr = True
                    objResult.m_bError = True
                    Me.Prompt = cUsrTxt.Txt("Error") & ": " & objService.LastException
                    objResult.m_szError = objService.LastException
                End If
                ' Stops at the first failure; this record and all later ones stay unacknowledged.
                If (bErr) Then
                    Exit For
                End If
                ' Acknowledged only after the image was saved and renamed.
                objService.GetImageUpdateFileComplete(objRec)
            End If
        Next

        ' Only a service created by this method is disposed; one passed in belongs to the caller.
        If (bCreateService) Then
            If (objService IsNot Nothing) Then
                objService.Dispose()
                objService = Nothing
            End If
        End If

        ' Raised after the service is released, once per call however many backdrop or logo
        ' records there were.
        If (bDoBackDrops) Then
            RaiseEvent ReadBackGroundImages(Me)
        End If

        If (bDoPrinterLogo) Then
            RaiseEvent SendPrinterLogo(Me)
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Shared across instances so only one DoCheck runs in the process at a time; a second caller
    ''' waits here instead of being refused.
    ''' </summary>
    Private Shared m_objStockNetUpdatesLock As New Object()
    ''' <summary>
    ''' Runs one full update pass. After checking that the terminal number, company code and
    ''' location code are set, it opens one service connection and retries failed images, replays
    ''' leftover .upd files, applies image records, then fetches the pending file list. Files are
    ''' grouped by UpdateID; each batch is downloaded completely, acknowledged file by file and
    ''' extracted, followed by its templates, images and table re-caching. Any failure stops further
    ''' batches. Every run ends by hiding the progress bar and showing the OK button.
    ''' </summary>
    Private Sub DoCheck()
        Dim iDataUpdated As Long = 0
        Dim objResult As New cResult()
        If (Not objResult.m_bError) Then
            SyncLock (m_objStockNetUpdatesLock)
                'Need to run code in thrad here so i can do things like read images and download bio files without blocking the main msg loop so the 
                'import can show lots of stuff on stock net with gui prompts etc.
                'but obv only want 1 of these threads running at a time
                SetCloseTimeout(0) 'dont want this to close until finished
                Dim arrUpdatesGot As New Hashtable

                ' Taken once so every backup copied during this run shares the same date and time
                ' prefix.
                Dim dtNow As Date = Date.Now

                Try
                    ' Set inside the lock, so a second instance that is waiting on the lock has
                    ' not set its own flag yet.
                    m_bDoingStockNetUpdate = True
                    Dim szCompanyNumber As String = cGlobalOptions.GetOption.CompanyCode
                    Dim szLocationCode As String = cGlobalOptions.GetOption.LocationCode
                    objResult.m_bError = False
                    objResult.m_szError = String.Empty

                    'First do lots of validation
                    If (Not objResult.m_bError) Then
                        ' Each validation step only runs when the earlier ones passed; the first
                        ' failure shows its message with the OK button and the service is never
                        ' contacted.
                        If (gblOptions.cThisECR Is Nothing) Then
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Terminal Setup")
                            Me.Prompt = objResult.m_szError
                            InitOK()
                        End If
                    End If
                    If (Not objResult.m_bError) Then
                        If (gblOptions.cThisECR.EcrNo < 1) Then
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Terminal Number")
                            Me.Prompt = objResult.m_szError
                            InitOK()
                        End If
                    End If
                    If (Not objResult.m_bError) Then
                        If (szCompanyNumber.Length < 1) Then
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Company Code Setup")
                            Me.Prompt = objResult.m_szError
                            InitOK()
                        End If
                    End If
                    If (Not objResult.m_bError) Then
                        If (szLocationCode.Length < 1) Then
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("No Location Code Setup")
                            Me.Prompt = cUsrTxt.Txt("No Location Code Setup")
                            InitOK()
                        End If
                    End If

                    If (Not objResult.m_bError) Then
                        Dim objService As cEPOSFileImportRequests

                        ' One service connection serves the whole run and is disposed after the
                        ' pending-update pass.
                        objService = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
                        EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "In CheckForStockNetUpdates")

                        '05-06-2014 do any failed retrys
                        DownloadFailedImages(objService)

                        'Do any existing updates
                        Dim arrExisting As ArrayList = EposDatabase.cUtilities.GetFiles(gblOptions.szAppPath & "StockNetUpdates", "*.upd")
                        If (arrExisting IsNot Nothing) Then
                            If (arrExisting.Count > 0) Then
                                Me.Prompt = cUsrTxt.Txt("Processing Existing Updates")
                                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Found " & arrExisting.Count & " Existing Updates")
                                Dim objUpdateExtractor As New cStockNetUpdateFile()
                                Dim objExtractResult As cStockNetUpdateFile.cExtractUpdateResult
                                For Each szFile As String In arrExisting
                                    objExtractResult = objUpdateExtractor.ExtractUpdate(szFile, ProgressBar1, gblOptions.szAppPath)
                                    If (Not objExtractResult.m_bError) Then
                                        EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Update: " & szFile & " Extracted OK")
                                        EposDatabase.cUtilities.DeleteFile(szFile)
                                    Else
                                        EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Update: " & szFile & " Failed: " & objExtractResult.m_szError)
                                    End If
                                Next
                                ' Images referenced by the replayed files are fetched with one
                                ' shared extractor; their results are not checked.
                                DownloadImages(objService, objUpdateExtractor.KeyboardImages, "Keyboard")
                                DownloadImages(objService, objUpdateExtractor.TablePlanImages, "TablePlan")
                                DownloadImages(objService, objUpdateExtractor.PluImages, "PLUNotes")
                                DownloadImages(objService, objUpdateExtractor.RearDisplayImages, "RearDisplay")
                            End If
                        End If

                        Me.Prompt = cUsrTxt.Txt("Checking For Updates")
                        'Check for any image updates such as backdrop, backgrounds, etc.
                        Try
                            ' Wrapped so an exception in the image pass is shown and logged
                            ' without stopping the data updates; its result is ignored.
                            CheckForStockNetImageUpdates(objService)
                        Catch ex As Exception
                            Me.Prompt = "CheckForStockNetImageUpdates EX: " & ex.Message
                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "CheckForStockNetImageUpdates Exception " & ex.Message)
                        End Try
                        '---------------------------------------------------------

                        Dim objCheckResults As cEPOSFileImportRequests.PendingUpdatesResult
                        objCheckResults = objService.CheckForUpdates()
                        If (objCheckResults IsNot Nothing) Then
                            If (Not objCheckResults.IsError) Then
                                If (objCheckResults.Files IsNot Nothing) Then
                                    '1st do a loop to find all the different batches of updates, otherwise stuff gets a bit lost in muddle

                                    Dim colUpdateRecs As New Microsoft.VisualBasic.Collection()

                                    Dim objRec As cEPOSFileImportRequests.UpdateFileRec

                                    'Build a list of all the stockNetUpdates & do in order
                                    For Each objRec In objCheckResults.Files
                                        ' The Collection uses the UpdateID as its key, which is
                                        ' what lets Contains spot duplicates.
                                        If (Not colUpdateRecs.Contains(objRec.UpdateID)) Then
                                            colUpdateRecs.Add(objRec.UpdateID, objRec.UpdateID)
                                        End If
                                    Next

                                    Dim szPath As String = gblOptions.szAppPath & "StockNetUpdates\"
                                    Dim bErr As Boolean = False
                                    Dim bFirst As Boolean

                                    Dim iCurrentSortNum As Long

                                    For Each iCurrentSortNum In colUpdateRecs
                                        If (Not m_bRunning) Then Exit For
                                        If (bErr) Then Exit For
                                        bFirst = True
                                        For Each objRec In objCheckResults.Files
                                            If (bErr) Then Exit For
                                            If (Not m_bRunning) Then Exit For
                                            ' Both the batch folder and the file must resolve
                                            ' inside StockNetUpdates; records that fail this are
                                            ' skipped here and in the extract pass below.
                                            If (objRec.UpdateID = iCurrentSortNum) AndAlso IsPathInside(szPath, szPath & objRec.Folder & "\") AndAlso IsPathInside(szPath, szPath & objRec.Folder & "\" & objRec.FileName) Then
                                                'Only create directory when we know something needs to be created
                                                If (bFirst) Then EposDatabase.cUtilities.CreateFolder(szPath & objRec.Folder)
                                                ' A file already present under its final name is not
                                                ' downloaded again, so an interrupted run picks up
                                                ' where it stopped. Only completed files ever get
                                                ' that name, because of the rename below.
                                                If (Not EposDatabase.cUtilities.FileExists(szPath & objRec.Folder & "\" & objRec.FileName)) Then
                                                    Me.Prompt = cUsrTxt.Txt("Downloading") & ": " & objRec.FileName
                                                    EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Downloading: " & objRec.FileName)
                                                    'Download the update file as necessary
                                                    Dim objGetFileResult As cEPOSFileImportRequests.GetFileResult
                                                    objGetFileResult = objService.GetUpdateFile(objRec.FileName, objRec.Folder)
                                                    If (objGetFileResult IsNot Nothing) Then
                                                        If (Not objGetFileResult.IsError) Then
                                                            If (objGetFileResult.Data IsNot Nothing) Then
                                                                ' The received length must match the length the
                                                                ' service reported; a short download stops the run.
                                                                If (objGetFileResult.Data.Length = objGetFileResult.Length) Then
                                                                    'save to file
                                                                    Dim fs As IO.FileStream = Nothing
                                                                    Dim szFilePath As String = szPath & objRec.Folder & "\"
                                                                    ' Written first to a temporary ".{d}" file in the
                                                                    ' batch folder.
                                                                    szFilePath &= System.IO.Path.GetFileNameWithoutExtension(objRec.FileName) & ".{d}"
                                                                    fs = EposDatabase.cUtilities.CreateFileStream(szFilePath)
                                                                    If (fs Is Nothing) Then
                                                                        bErr = True
                                                                    Else
                                                                        Try
                                                                            fs.Write(objGetFileResult.Data, 0, objGetFileResult.Data.Length)
                                                                        Catch ex As Exception
                                                                            bErr = True
                                                                        End Try
                                                                        EposDatabase.cUtilities.CloseFileStream(fs)
                                                                        If (Not bErr) Then
                                                                            'Now copy, not move, to sotcknetupdate folder, for backup
                                                                            Dim szCopyPath As String = gblOptions.szAppPath & "StockNetUpdates\Backup\" & EposDatabase.cUtilities.MakeDateString(dtNow) & EposDatabase.cUtilities.MakeTimeString(dtNow) & "-" & objRec.Folder & "-" & objRec.FileName
                                                                            If (IsPathInside(gblOptions.szAppPath & "StockNetUpdates\Backup", szCopyPath)) Then
                                                                                EposDatabase.cUtilities.CopyFile(szFilePath, szCopyPath)
                                                                            End If

                                                                            'after saved, rename file
                                                                            If (Not EposDatabase.cUtilities.MoveFileEx(szFilePath, szPath & objRec.Folder & "\" & objRec.FileName)) Then
                                                                                bErr = True
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    bErr = True
                                                                End If
                                                            Else
                                                                bErr = True
                                                            End If
                                                        Else
                                                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Failed To Get Update File: " & objGetFileResult.ErrorMessage)
                                                            bErr = True
                                                            objResult.m_bError = True
                                                            Me.Prompt = cUsrTxt.Txt("Error") & ": " & objGetFileResult.ErrorMessage
                                                            InitOK()
                                                        End If
                                                    Else
                                                        bErr = True
                                                        EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Failed To Get Update File Service Ex: " & objService.LastException)
                                                        objResult.m_bError = True
                                                        objResult.m_szError = objService.LastException
                                                        Me.Prompt = cUsrTxt.Txt("Error") & ": " & objResult.m_szError
                                                        InitOK()
                                                    End If
                                                    'Now satisfied must have full file
                                                End If
                                            End If
                                        Next
                                        'Now extract list of updates to do
                                        If (bErr Or (Not m_bRunning)) Then
                                            Exit For
                                        End If
                                        Me.Prompt = cUsrTxt.Txt("Extracting Updates")
                                        ' A new extractor per batch gathers the images, clerks and
                                        ' tables touched by all of that batch's files.
                                        Dim objUpdateExtractor As New cStockNetUpdateFile()
                                        Dim objExtractResult As cStockNetUpdateFile.cExtractUpdateResult

                                        Dim objRemoveResult As cEPOSFileImportRequests.SendFileResult
                                        ' Second pass over the batch. Each downloaded file is
                                        ' first removed on the service side and only then
                                        ' extracted; if the removal fails the file is not applied
                                        ' and stays on disk. The local copy is deleted only when
                                        ' extraction succeeds.
                                        For Each objRec In objCheckResults.Files
                                            If (objRec.UpdateID = iCurrentSortNum) AndAlso IsPathInside(szPath, szPath & objRec.Folder & "\") AndAlso IsPathInside(szPath, szPath & objRec.Folder & "\" & objRec.FileName) Then
                                                If (EposDatabase.cUtilities.FileExists(szPath & objRec.Folder & "\" & objRec.FileName)) Then
                                                    'Delete
                                                    objRemoveResult = objService.RemoveUpdateFile(objRec.FileName, objRec.Folder)
                                                    If (objRemoveResult IsNot Nothing) Then
                                                        If (Not objRemoveResult.IsError) Then
                                                            ProgressVisible(True)
                                                            Me.Prompt = cUsrTxt.Txt("Applying File") & ": " & objRec.FileName
                                                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Applying File: " & objRec.FileName)
                                                            objExtractResult = objUpdateExtractor.ExtractUpdate(szPath & objRec.Folder & "\" & objRec.FileName, ProgressBar1, gblOptions.szAppPath)
                                                            If (Not objExtractResult.m_bError) Then
                                                                EposDatabase.cUtilities.DeleteFile(szPath & objRec.Folder & "\" & objRec.FileName)
                                                            Else
                                                                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Failed To Extract: " & objRec.FileName & " Error: " & objExtractResult.m_szError)
                                                            End If
                                                            ' Counts each file handed to the extractor, across
                                                            ' all batches of the run. Example: the first gives
                                                            ' "1 File Applied OK" and the third "3 Files Applied
                                                            ' OK".
                                                            iDataUpdated += 1
                                                            If (iDataUpdated > 1) Then
                                                                objResult.m_szError = iDataUpdated & " " & cUsrTxt.Txt("Files Applied OK")
                                                            Else
                                                                objResult.m_szError = iDataUpdated & " " & cUsrTxt.Txt("File Applied OK")
                                                            End If
                                                            RaiseEvent HandlePluStock(Me, objUpdateExtractor)
                                                            Me.Prompt = objResult.m_szError
                                                        Else
                                                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Failed To Remove Update: " & objRemoveResult.ErrorMessage)
                                                        End If
                                                    Else
                                                        EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Failed To Remove Update EX: " & objService.LastException)
                                                        objResult.m_szError = objService.LastException
                                                        objResult.m_bError = True
                                                    End If
                                                End If
                                            End If
                                            ' Checked after every file, even ones that did not
                                            ' belong to this batch.
                                            If (Not m_bRunning) Then Exit For
                                        Next
                                        ' After the batch's files are applied: templates for
                                        ' updated clerks, then images for each folder, with return
                                        ' values ignored.
                                        DownLoadBioFiles(objService, objUpdateExtractor.ClerksUpdated)

                                        DownloadImages(objService, objUpdateExtractor.KeyboardImages, "Keyboard")
                                        DownloadImages(objService, objUpdateExtractor.TablePlanImages, "TablePlan")
                                        DownloadImages(objService, objUpdateExtractor.PluImages, "PLUNotes")
                                        DownloadImages(objService, objUpdateExtractor.RearDisplayImages, "RearDisplay")

                                        'now re-do for any tables we just updated
                                        If (objUpdateExtractor.TablesUsed.Count > 0) Then
                                            Dim cDb As cRecordset
                                            'cant use handies method, however a recordset is set up for us arrDatabaseTypes
                                            For Each t As Type In gblOptions.arrDataBaseTypes
                                                Try
                                                    cDb = Activator.CreateInstance(t.UnderlyingSystemType)
                                                Catch ex As Exception
                                                    cDb = Nothing
                                                    'ignore
                                                End Try
                                                If (cDb IsNot Nothing) Then
                                                    For Each szTableUsed As String In objUpdateExtractor.TablesUsed
                                                        If (szTableUsed.ToUpper = cDb.TableName.ToUpper) Then
                                                            Me.Prompt = "Caching Data " & cDb.TableName
                                                            cDb.Cache()
                                                            ' Raised after Cache so handlers see the new data.
                                                            RaiseEvent CheckForReInit(Me, cDb, m_bShow)

                                                            Dim arrGot As ArrayList = cDb.GetPrograms()
                                                            For Each objOne As cRecordset.cProgInfo In arrGot
                                                                'As these programs arent getting marked as having programs, put them into an array
                                                                'so they can be passed into a seperate function for further processing
                                                                If (Not objOne.LinkedItem) Then
                                                                    If (Not arrUpdatesGot.ContainsKey(objOne.ProgramNo)) Then arrUpdatesGot.Add(objOne.ProgramNo, objOne)
                                                                End If
                                                            Next
                                                            ' Only recordsets whose table matched are closed
                                                            ' here.
                                                            cDb.Close()
                                                        End If
                                                    Next
                                                End If
                                            Next
                                            RaiseEvent OnUpdateComplete(Me, arrUpdatesGot)
                                            ' Cleared so the same tables are not re-cached again
                                            ' for this extractor.
                                            objUpdateExtractor.TablesUsed.Clear()
                                            Me.Prompt = "Updates Complete"
                                        End If
                                    Next
                                    If (bErr) Then
                                        EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "CheckForUpdates error occured dont get any more files !!!")
                                    End If
                                Else
                                    ' Reached only when the service returns no file list at all;
                                    ' an empty list takes the branch above and processes no
                                    ' batches.
                                    EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "CheckForUpdates No Updates Available")
                                    'sucess but no files to apply
                                    '19/11/2012 treat as error so doesnt close until user presses a button, 
                                    'otherwise nobody will see to prompt or err log to see why its failed!
                                    objResult.m_bError = True
                                    objResult.m_szError = cUsrTxt.Txt("No Updates Available")
                                    Me.Prompt = objResult.m_szError
                                    ' Raised only on this successful but empty answer.
                                    RaiseEvent SetHeartbeat(Me)
                                End If
                            Else
                                ' A service-reported error ends the pass with the message and OK
                                ' button.
                                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "CheckForUpdates Error: " & objCheckResults.ErrorMessage)
                                objResult.m_bError = True
                                objResult.m_szError = objCheckResults.ErrorMessage
                                Me.Prompt = objCheckResults.ErrorMessage
                                InitOK()
                            End If
                        Else
                            ' A null answer means the call failed; the service's LastException is
                            ' shown through the "Error #1" text.
                            EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "GetUpdates Service Ex: " & objService.LastException)
                            objResult.m_bError = True
                            objResult.m_szError = objService.LastException
                            Me.Prompt = cUsrTxt.Txt("Error #1", New String() {objResult.m_szError})
                            InitOK()
                        End If

                        ' Released after the pending-update pass, before the collected programs
                        ' are handed out below.
                        objService.Dispose()
                        objService = Nothing
                        EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Out CheckForStockNetUpdates")
                    End If

                    ' Runs after all batches, including after a download error. Each collected
                    ' program goes to CheckAfterProgramEdit, and the security program also clears
                    ' old templates.
                    If (arrUpdatesGot.Count > 0) Then
                        For Each pair As DictionaryEntry In arrUpdatesGot
                            Dim objProg As cRecordset.cProgInfo = pair.Value
                            RaiseEvent CheckAfterProgramEdit(Me, objProg)
                            If objProg.ProgramNo = cProgramItems.enumProgramOptions.security Then
                                cBioMetric.RemoveOldBioTemplates(gblOptions.szAppPath)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ' An exception skips the remaining steps, but the flag is cleared and the
                    ' finishing steps after this block still run because the exception is not
                    ' rethrown.
                    m_bDoingStockNetUpdate = False
                    EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.BackOffice, "Exception In CheckForStockNetUpdates: " & ex.Message)
                End Try

                'In case any error occurred before the progress has been turned off, turn it off now so it doesnt cause problems otherwise if it shows when it shouldnt
                ProgressVisible(False)
                'Just set the prompt back to OK
                InitOK()
                ' Only a shown form gets the timeout of 30; an inline run leaves it at 0 as set at
                ' the start.
                If m_bShow Then
                    SetCloseTimeout(30)
                End If
                ' Cleared last, still inside the lock, so a new check on this instance can only
                ' start once all the steps above are done.
                m_bDoingStockNetUpdate = False
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Any keypad button closes the form with OK; InitOK only ever sets up the single OK button.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(sender As Object, e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        Me.CloseForm(DialogResult.OK)
    End Sub
End Class
