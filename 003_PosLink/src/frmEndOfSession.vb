' Runs an end-of-session hand-off to an external program for the selected tills and shows progress
' in a list view. Loading the form starts StartThread on a worker thread. That thread launches the
' program with the location code and till list, then starts CheckForStockLinkStatus on a second
' thread, which reads .prg status files from the data folder and marks reports complete per till.
' The worker threads share m_bRunning: it is set True once the program starts and cleared by
' CloseForm, which ends the status loop. Worker threads reach the UI only through AddListItem and
' Showform, which marshal onto the form's thread.
Option Strict Off
Option Explicit On

Imports CustomControl
Imports EposDatabase

Public Class frmEndOfSession

    ''' <summary>
    ''' Holds the tills the caller selected; each entry is read as a RoundedListViewItem whose
    ''' ItemData is the till number.
    ''' </summary>
    Dim m_ArrSelectedTills As ArrayList = Nothing
    ''' <summary>
    ''' cEOSReport entries loaded in the constructor from rows flagged for end of session; the
    ''' status thread marks their tills complete.
    ''' </summary>
    Dim m_arrReports As New ArrayList()
    Dim m_lSessionNo As Long
    Dim m_dtBusinessDate As Date
    ''' <summary>
    ''' Set True after the external program starts and cleared by CloseForm; the status thread polls
    ''' only while it is True, and StartThread's wait loop stops once it reads False.
    ''' </summary>
    Dim m_bRunning As Boolean = False
    ''' <summary>
    ''' Cached by the StockLinkFolder and StockLinkDataFolder properties; an empty value means not
    ''' yet resolved.
    ''' </summary>
    Dim m_szStockLinkFolder As String = String.Empty
    Dim m_szStockLinkDataFolder As String = String.Empty

    ''' <summary>
    ''' Callable from worker threads: off the UI thread it re-enters itself through Invoke, which
    ''' waits until the UI thread has added the item. An exception from Invoke is discarded, and the
    ''' item is then not added.
    ''' </summary>
    Public Sub AddListItem(ByVal objItem As System.Windows.Forms.ListViewItem)
        If ListView1.InvokeRequired Then
            Dim d As New DelegateAddListItem(AddressOf AddListItem)
            Try
                ListView1.Invoke(d, New Object() {objItem})
            Catch ex As Exception

            End Try
        Else
            ListView1.Items.Add(objItem)
            ' Focusing and scrolling to the new item keeps the newest progress line in view.
            ListView1.FocusedItem = objItem
            objItem.EnsureVisible()
        End If
    End Sub
    ''' <summary>
    ''' Shows szMsg in a modal error box on the UI thread; because Invoke waits for the delegate to
    ''' return, the calling worker thread stays paused until the user dismisses the box.
    ''' </summary>
    Public Sub Showform(ByVal szMsg As String)
        If Me.InvokeRequired Then
            Dim d As New DelegateShowForm(AddressOf Showform)
            Try
                Me.Invoke(d, New Object() {szMsg})
            Catch ex As Exception

            End Try
        Else
            Dim objDialog As New frmMsgBox("Error", szMsg)
            objDialog.initOK()
            objDialog.ShowDialog()
            objDialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Resolved once and cached. The registry value is tried first, then the directory of the
    ''' configured database path, and a trailing backslash is added so callers can append file
    ''' names. For example, database path C:\SL\pos.mdb with no registry value gives C:\SL\. If both
    ''' sources are empty, the field stays empty and the lookup repeats on the next read.
    ''' </summary>
    Public ReadOnly Property StockLinkFolder() As String
        Get
            If m_szStockLinkFolder.Length = 0 Then
                Dim oRegestry As New cRegestry()
                m_szStockLinkFolder = oRegestry.GetLocalMachineStringVal("SOFTWARE\Intelligent Business Systems\StockLink\CurrentSettings\", "StocklinkPath")
                If m_szStockLinkFolder.Length = 0 Then
                    m_szStockLinkFolder = IO.Path.GetDirectoryName(cGlobalOptions.GetOption.StockLinkDataBasePath)
                End If
                If m_szStockLinkFolder.Length > 0 Then
                    ' Mid with a start equal to the length reads the last character.
                    If Mid(m_szStockLinkFolder, m_szStockLinkFolder.Length, 1) <> "\" Then m_szStockLinkFolder = m_szStockLinkFolder & "\"
                End If
            End If
            Return m_szStockLinkFolder
        End Get
    End Property

    ''' <summary>
    ''' Same lookup and caching as StockLinkFolder but for the data directory; the fallback appends
    ''' Data, so C:\SL\pos.mdb yields C:\SL\Data\.
    ''' </summary>
    Public ReadOnly Property StockLinkDataFolder() As String
        Get
            If m_szStockLinkDataFolder.Length = 0 Then
                Dim oRegestry As New cRegestry()
                m_szStockLinkDataFolder = oRegestry.GetLocalMachineStringVal("SOFTWARE\Intelligent Business Systems\StockLink\Location\", "DataDirectory")
                If m_szStockLinkDataFolder.Length = 0 Then
                    m_szStockLinkDataFolder = IO.Path.GetDirectoryName(cGlobalOptions.GetOption.StockLinkDataBasePath) & "\" & "Data"
                End If
                If m_szStockLinkDataFolder.Length > 0 Then
                    If Mid(m_szStockLinkDataFolder, m_szStockLinkDataFolder.Length, 1) <> "\" Then m_szStockLinkDataFolder = m_szStockLinkDataFolder & "\"
                End If
            End If
            Return m_szStockLinkDataFolder
        End Get
    End Property

    ''' <summary>
    ''' Worker-thread body started from the Load handler: it runs the external program, checks the
    ''' clear-down results, then waits for status files to drain and closes the form with OK.
    ''' </summary>
    Public Sub StartThread()
        Dim iTillNo As Integer
        Dim objECRRec As New cECRRec()
        Dim objItem As ListViewItem
        Dim bStockLinkFailed As Boolean = False
        Dim arrTills As New ArrayList()
        Dim szStockLinkTillList As String = String.Empty
        ' Clears old .prg files from the program folder before the run; the data folder is cleared
        ' separately by the status thread.
        DeleteFilesFromFolder(StockLinkFolder, "*.prg", 0)
        For Each objtill As CustomControl.RoundedListview.RoundedListViewItem In m_ArrSelectedTills
            iTillNo = objtill.ItemData
            ' Builds the till list with a trailing comma, so tills 3 and 7 give 3,7, and it is
            ' passed unchanged on the command line.
            szStockLinkTillList = szStockLinkTillList & CStr(iTillNo) & ","
        Next

        ' Creates each level of DataFolder\Backup\<location code> in turn; the last folder is
        ' where the per-till clear-down files are looked for after the run.
        Dim szBackupFolder As String = StockLinkDataFolder
        CreateFolder(szBackupFolder)
        szBackupFolder = szBackupFolder & "Backup"
        CreateFolder(szBackupFolder)
        szBackupFolder = szBackupFolder & "\" & cGlobalOptions.GetOption.StockLinkLocationCode
        CreateFolder(szBackupFolder)
        If bStockLinkFailed = False Then
            objItem = New ListViewItem()
            objItem.Text = "Waiting For StockLink Data " & StockLinkDataFolder
            objItem.Font = cFonts.GetFont(ListView1.Font.Name, ListView1.Font.Size + 1, FontStyle.Bold)
            AddListItem(objItem)

            'Run The StockLink Program
            Dim szProgram As String = StockLinkFolder & "StockLink.exe"
            ' Command line for the program: the EOS flag, location code and till list, for example
            ' -EOSPOSLINK,<code>,3,7,.
            Dim szCommand As String = "-EOSPOSLINK," & cGlobalOptions.GetOption.StockLinkLocationCode & "," & szStockLinkTillList
            objItem = New ListViewItem()
            objItem.Text = szProgram & " " & szCommand
            objItem.Font = cFonts.GetFont(ListView1.Font.Name, ListView1.Font.Size + 1, FontStyle.Bold)
            AddListItem(objItem)
            Dim objProgram As New cRunProgram()
            Dim oRC As cRunProgram.cRunProgramResult = objProgram.RunProgram(gblOptions.szAppPath, szProgram, szCommand, Nothing,
                                                                                cRunProgram.eWindowStyle.Normal, String.Empty, False, False)
            If oRC.m_bOK Then
                m_bRunning = True
                Dim objThread As Threading.Thread
                ' Status polling starts only after a successful launch, since its loop runs only
                ' while m_bRunning is True.
                objThread = New Threading.Thread(AddressOf CheckForStockLinkStatus)
                objThread.Start()
                ' A False result means the program had not closed when the wait ended; the
                ' per-till backup check is then skipped and only a message is listed.
                If objProgram.WaitForClose(8) Then
                    objItem = New ListViewItem()
                    objItem.Text = "StockLink Completed EOS"
                    objItem.Font = cFonts.GetFont(ListView1.Font.Name, ListView1.Font.Size + 1, FontStyle.Bold)
                    AddListItem(objItem)

                    For Each objtill As CustomControl.RoundedListview.RoundedListViewItem In m_ArrSelectedTills
                        iTillNo = CInt(objtill.ItemData)

                        ' A till counts as cleared down only if its backup file exists. The name
                        ' is day, month, session and till, each padded to two digits, plus .Z01; 5
                        ' March, session 2, till 7 gives 05030207.Z01. Values of three or more
                        ' digits are not cut, so the name grows longer.
                        If IO.File.Exists(szBackupFolder & "\" & m_dtBusinessDate.Day.ToString.PadLeft(2, "0"c) & m_dtBusinessDate.Month.ToString.PadLeft(2, "0"c) &
                           m_lSessionNo.ToString.PadLeft(2, "0"c) & iTillNo.ToString.PadLeft(2, "0"c) & ".Z01") = False Then
                            ' Each missing file raises its own blocking message, so the loop moves
                            ' to the next till only after the user closes it.
                            Showform("StockLink Did Not Clear Down" & vbCrLf & "Terminal " & iTillNo)
                        End If
                    Next
                Else
                    objItem = New ListViewItem()
                    objItem.Text = "StockLink Did Not Quit"
                    objItem.Font = cFonts.GetFont(ListView1.Font.Name, ListView1.Font.Size + 1, FontStyle.Bold)
                    AddListItem(objItem)

                End If
            Else
                objItem = New ListViewItem()
                objItem.Text = oRC.m_szError
                objItem.Font = cFonts.GetFont(ListView1.Font.Name, ListView1.Font.Size + 1, FontStyle.Bold)
                AddListItem(objItem)
                ' On a failed launch m_bRunning stays False, so no status thread is started and a
                ' single message covers every selected till.
                Showform("StockLink Did Not Clear Down" & vbCrLf & "Any Terminals")
            End If
        End If

        'Wait For The Transfere To Stocklink To Register.
        Dim bWaiting As Boolean = False
        Dim arrFiles() As String
        Dim szStockLinkDriectory As String = StockLinkFolder

        ' This runs whether or not StockLink started. While the status thread runs, it waits until
        ' the data folder holds no .prg files; then it pauses before closing.
        Do
            Threading.Thread.Sleep(1000)
            arrFiles = GetFilesEx(StockLinkDataFolder, "*.prg")
            If arrFiles IsNot Nothing Then
                If arrFiles.Length = 0 Then bWaiting = True
            Else
                bWaiting = True
            End If
        Loop Until bWaiting = True OrElse m_bRunning = False
        Threading.Thread.Sleep(5000)
        ' CloseForm clears m_bRunning, which ends the status thread's loop.
        CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Clears the shared flag before closing so the status thread stops polling.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As DialogResult)
        m_bRunning = False
        MyBase.CloseForm(objResult)
    End Sub

    ''' <summary>
    ''' Status-thread body: repeatedly reads .prg files from the data folder, handles them oldest
    ''' first and deletes each after handling, until m_bRunning becomes False.
    ''' </summary>
    Private Sub CheckForStockLinkStatus()
        Dim szStockLinkDriectory As String = StockLinkFolder
        Dim arrFiles() As String
        Dim szPrgFilename As String
        Dim iTillNo As Integer
        Dim iCompleted As Integer
        Dim szError As String
        Dim arrReports() As String
        Dim szReport As String
        Dim objItem As ListViewItem
        Dim objEOSReport As cEOSReport
        Dim arrOfFiles As New SortedList()
        Dim objFile As IO.FileInfo
        Dim szFileKey As String = String.Empty
        Dim objentry As DictionaryEntry
        ' Discards files left from an earlier run before polling begins.
        DeleteFilesFromFolder(StockLinkDataFolder, "*.prg", 0)
        While m_bRunning = True
            arrFiles = GetFilesEx(StockLinkDataFolder, "*.prg")
            If arrFiles IsNot Nothing Then
                If arrFiles.Length > 0 Then
                    arrOfFiles.Clear()
                    For Each szfile As String In arrFiles
                        objFile = New IO.FileInfo(szfile)
                        ' Sort key built from the creation time: year, then month, day, hour,
                        ' minute and second padded to two digits and milliseconds padded to four
                        ' (45 becomes 0045). The SortedList's string order therefore matches time
                        ' order.
                        szFileKey = objFile.CreationTime.Year &
                                objFile.CreationTime.Month.ToString.PadLeft(2, "0"c) &
                                objFile.CreationTime.Day.ToString.PadLeft(2, "0"c) &
                                objFile.CreationTime.Hour.ToString.PadLeft(2, "0"c) &
                                objFile.CreationTime.Minute.ToString.PadLeft(2, "0"c) &
                                objFile.CreationTime.Second.ToString.PadLeft(2, "0"c) &
                                objFile.CreationTime.Millisecond.ToString.PadLeft(4, "0"c)
                        ' Files with an identical key are skipped in this pass but not deleted, so
                        ' they are picked up on a later pass.
                        If arrOfFiles.ContainsKey(szFileKey) = False Then
                            arrOfFiles.Add(szFileKey, szfile)
                        End If
                    Next
                    For Each objentry In arrOfFiles
                        szPrgFilename = CStr(objentry.Value)
                        ' The file name must split on underscores into exactly four parts: till
                        ' number, report name, completed flag and error text. For example,
                        ' 3_PRT1_1_ gives till 3, report PRT1, completed 1 and no error. Any other
                        ' part count keeps the defaults, so the file is just deleted.
                        arrReports = System.IO.Path.GetFileNameWithoutExtension(szPrgFilename).Split(CChar("_"))
                        szError = String.Empty
                        szReport = "0"
                        iCompleted = 0
                        iTillNo = 0
                        If arrReports.Length = 4 Then
                            iTillNo = CInt(arrReports(0))
                            szReport = arrReports(1)
                            iCompleted = CInt(arrReports(2))
                            szError = arrReports(3)
                        End If
                        If szError.Length > 0 Then
                            objItem = New ListViewItem()
                            objItem.Text = szError
                            AddListItem(objItem)
                        End If
                        ' A report is credited only for a real report name, a positive till number
                        ' and a completed flag of 1.
                        If (szReport <> "0" And iTillNo > 0 And iCompleted = 1) Then
                            'This checks all reports with the same name, prt1 & other_prt1
                            'It is designed to once complete all the reports are deem to have completed.
                            For Each objEOSReport In m_arrReports
                                ' Report names are compared without regard to case.
                                If objEOSReport.Report.ToLower = szReport.ToLower Then
                                    objEOSReport.CompleteTill(iTillNo)
                                End If
                            Next
                        End If
                        ' Each file taken in this pass is deleted whether or not it parsed, so it
                        ' is not handled again.
                        DeleteFile(szPrgFilename)
                    Next
                Else
                    ' A short sleep when no files are present keeps polling from spinning at full
                    ' speed.
                    Threading.Thread.Sleep(10)
                End If
            Else
                Threading.Thread.Sleep(10)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Runs the end-of-session work off the UI thread so the form can show progress meanwhile.
    ''' </summary>
    Private Sub frmEndOfSession_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objThread As Threading.Thread
        objThread = New Threading.Thread(AddressOf StartThread)
        objThread.Start()
    End Sub

    ''' <summary>
    ''' Stores the selected tills, session number and business date, and loads the end-of-session
    ''' report list from the database before the form is shown.
    ''' </summary>
    Public Sub New(ByVal arrSelectedTills As ArrayList, ByVal lSessionNo As Long, ByVal dtBusinessDate As Date)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_ArrSelectedTills = arrSelectedTills
        Dim objRecordSet As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath,
                                                    cGlobalOptions.GetOption.m_szStockLinkDataBaseUser,
                                                    cGlobalOptions.GetOption.m_szStockLinkDataBasePass,
                                                    cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
        ' Only POSLINK rows whose EndOfSes field reads Y become cEOSReport entries; if Open fails,
        ' the list stays empty.
        If objRecordSet.Open("Select * From TillRept where TillType='POSLINK'") = True Then
            Do Until objRecordSet.EOF = True
                If ObjectToString(objRecordSet.Fields("EndOfSes")) = "Y" Then
                    m_arrReports.Add(New cEOSReport(CStr(objRecordSet.Fields("Report")), CStr(objRecordSet.Fields("Descript"))))
                End If
                objRecordSet.MoveNext()
            Loop
        End If
        ' Close is called whether or not Open succeeded.
        objRecordSet.Close()
        m_lSessionNo = lSessionNo
        m_dtBusinessDate = dtBusinessDate
    End Sub

    ''' <summary>
    ''' Tracks completion per till for one report name; a till must be added with AddTill before
    ''' CompleteTill or IsTillCompleted can see it.
    ''' </summary>
    Private Class cEOSReport
        Dim m_szReport As String
        Dim m_szName As String
        Dim m_arrTills As New ArrayList()
        Public Sub AddTill(ByVal iTillNo As Integer)
            m_arrTills.Add(New cTills(iTillNo))
        End Sub
        ''' <summary>
        ''' Marks only the first entry with that till number; an unregistered till is ignored.
        ''' </summary>
        Public Sub CompleteTill(ByVal iTillNo As Integer)
            For Each objItem As cTills In m_arrTills
                If objItem.TillNo = iTillNo Then
                    objItem.Complete = True
                    Exit Sub
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns False for an unregistered till as well as for one not yet completed.
        ''' </summary>
        Public Function IsTillCompleted(ByVal iTillNo As Integer) As Boolean
            For Each objItem As cTills In m_arrTills
                If objItem.TillNo = iTillNo Then
                    Return objItem.Complete
                End If
            Next
            Return False
        End Function
        Public Sub New(ByVal szReport As String, ByVal szName As String)
            m_szReport = szReport
            m_szName = szName
        End Sub
        Public ReadOnly Property Description As String
            Get
                Return m_szName
            End Get
        End Property
        Public ReadOnly Property Report As String
            Get
                Return m_szReport
            End Get
        End Property
        ''' <summary>
        ''' One till's completion flag, which starts False.
        ''' </summary>
        Private Class cTills
            Dim m_iTillNo As Integer
            Dim m_bCompleted As Boolean
            Public Sub New(ByVal iTillNo As Integer)
                m_iTillNo = iTillNo
            End Sub
            Public ReadOnly Property TillNo As Integer
                Get
                    Return m_iTillNo
                End Get
            End Property
            Public Property Complete As Boolean
                Get
                    Return m_bCompleted
                End Get
                Set(value As Boolean)
                    m_bCompleted = value
                End Set
            End Property
        End Class
    End Class

    ''' <summary>
    ''' The signatures match AddListItem and Showform so those methods can pass themselves to
    ''' Invoke.
    ''' </summary>
    Private Delegate Sub DelegateAddListItem(ByVal objItem As System.Windows.Forms.ListViewItem)
    Private Delegate Sub DelegateShowForm(ByVal szMsg As String)

End Class
