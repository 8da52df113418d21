' Restores a program database from a backup, either from a file handed to the constructor
' (restored as soon as the form loads) or from one the user picks in a backup folder list. The
' list shows subfolders, .sql files and .zip files; picking a folder lists that folder instead,
' and picking a file starts Restore on a background thread. Restore unzips a .zip into the Temp
' folder and uses its first .sql file. It reads the dump through cRecordset.ReadDump, re-caches
' the tables the dump named and refreshes the global clerk security. It may offer to revert the
' company code, then raises OnAfterRestore and closes with OK. UI changes from that thread go back
' to the form through the SetCursor, SetControlsVisible and UpdateMessage delegates.
Imports EposDatabase

Public Class frmRestoreProgram
    Inherits frmPopupBase


    ''' <summary>
    ''' Folder listed by InitList. It defaults to AppPath plus "ProgramBackup", is replaced by the
    ''' contents of BackupFolder.txt when no file was given, and each SetFolder call writes it back
    ''' to that file.
    ''' </summary>
    Private m_szFolder As String = String.Empty
    ''' <summary>
    ''' Company code from before the restore. Restore compares it with the restored code and can
    ''' write it back.
    ''' </summary>
    Private m_szOriginalCompanyCode As String = String.Empty
    ''' <summary>
    ''' File to restore. For a .zip, Restore replaces it with the extracted .sql path, or with an
    ''' empty string if none was found, so OnAfterRestore handlers receive that value.
    ''' </summary>
    Private m_szFileName As String = String.Empty
    Private m_objTrans As cTransaction
    Private m_objCurrentClerk As cClerkRec
    Private m_szAppPath As String = String.Empty

    Private Delegate Sub DelegateSetCursor(ByVal eMode As Cursor)
    Private Delegate Sub DelegateRestore()
    Private Delegate Sub DelegateUpdateMessage(ByVal szText As String, ByVal iDelay As Integer)

    ''' <summary>
    ''' Raised from the restore thread, so handlers run off the UI thread and must marshal their own
    ''' control access; lblMessage is passed so they can keep reporting progress.
    ''' </summary>
    Public Event OnAfterRestore(ByVal sender As Object, ByVal szFileName As String, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByRef lblMessage As System.Windows.Forms.Label)

    Private InvokeRestore As New DelegateRestore(AddressOf Restore)

    ''' <summary>
    ''' Called from the restore thread, it re-invokes itself on the UI thread; an exception from
    ''' Invoke is swallowed so the restore thread carries on.
    ''' </summary>
    Private Sub SetCursor(ByVal eMode As Cursor)
        If Me.InvokeRequired Then
            Dim myDelegate As New DelegateSetCursor(AddressOf SetCursor)
            Try
                Me.Invoke(myDelegate, eMode)
            Catch ex As Exception

            End Try
        Else
            Me.Cursor = eMode
        End If
    End Sub

    Public Property FileName() As String
        Get
            ' Maps Nothing to an empty string so the Load handler can test Length without a null
            ' check.
            If m_szFileName Is Nothing Then Return String.Empty
            Return m_szFileName
        End Get
        Set(ByVal value As String)
            m_szFileName = value
        End Set
    End Property

    Private Delegate Sub DelegateSetControlsVisible(ByVal bVisible As Boolean)

    ''' <summary>
    ''' True switches the form from browsing to progress mode (list and folder controls hidden,
    ''' message and progress bar shown); False does the reverse.
    ''' </summary>
    Private Sub SetControlsVisible(ByVal bVisible As Boolean)
        If Me.InvokeRequired Then
            Dim DeligateSetControlsVisible As New DelegateSetControlsVisible(AddressOf SetControlsVisible)
            Try
                Me.Invoke(DeligateSetControlsVisible, bVisible)
            Catch ex As Exception

            End Try
        Else
            Me.lstFiles.Visible = Not bVisible
            Me.lblFolder.Visible = Not bVisible
            Me.txtFolder.Visible = Not bVisible
            Me.lblMessage.Visible = bVisible
            ProgressBar1.Visible = bVisible
        End If
    End Sub

    ''' <summary>
    ''' Invoke is synchronous, so the Sleep holds both the UI thread and the calling restore thread
    ''' for iDelay ms. Update repaints the label first, because the blocked message loop cannot
    ''' paint it during the sleep.
    ''' </summary>
    Private Sub UpdateMessage(ByVal szText As String, ByVal iDelay As Integer)
        If Me.lblMessage IsNot Nothing Then
            If Me.lblMessage.InvokeRequired Then
                Dim myDelegate As New DelegateUpdateMessage(AddressOf UpdateMessage)
                Try
                    Me.lblMessage.Invoke(myDelegate, szText, iDelay)
                Catch ex As Exception

                End Try
            Else
                Me.lblMessage.Text = szText
                Me.lblMessage.Update()
                Threading.Thread.Sleep(iDelay)
            End If
        End If
    End Sub

    Private Sub Restore()
        Dim objRecordSet As cRecordset
        Dim szClass As String
        Dim szMsg As String
        Dim szUserName As String
        Dim szPassword As String

        Me.AutoCloseTimeOut = 0

        ' Web service credentials are read before the dump can overwrite the options; if the user
        ' keeps the original company code they are written back along with it.
        szUserName = cGlobalOptions.GetOption.WebServiceUserName
        szPassword = cGlobalOptions.GetOption.WebServicePassword

        Threading.Thread.Sleep(500)
        If m_szFileName Is Nothing Then m_szFileName = String.Empty
        If m_szFileName.Length > 0 Then
            objRecordSet = New cRecordset
            Dim szSQLFile = String.Empty

            ' If extraction reports an error or the archive holds no .sql, the file name becomes
            ' empty. Reading is then skipped, but the clerk refresh, company code check and event
            ' below still run.
            If IO.Path.GetExtension(m_szFileName).ToLower = ".zip" Then
                UpdateMessage(cUsrTxt.Txt("Extracting Zip"), 50)
                cUtilities.CreateFolder(m_szAppPath & "Temp")
                Dim objTemp = New cZIPUtilitiy
                Dim objResult = objTemp.ExtractArchive(m_szFileName, m_szAppPath & "Temp")
                If objResult.m_bError = False Then
                    If objResult.m_arrFiles IsNot Nothing Then
                        For Each szFileName As String In objResult.m_arrFiles
                            If IO.Path.GetExtension(szFileName).ToLower = ".sql" Then
                                szSQLFile = szFileName
                                Exit For
                            End If
                        Next
                    End If
                End If
                m_szFileName = szSQLFile
            End If

            If m_szFileName.Length > 0 Then
                SetCursor(Cursors.WaitCursor)
                UpdateMessage(cUsrTxt.Txt("Reading Program"), 50)
                ' ReadDump fills the progress bar and label as it goes. A result with no
                ' arrClasses is treated as a failed read, and otherwise it carries the table names
                ' read, an error count and the last error text.
                Dim objResult = objRecordSet.ReadDump(m_szFileName, ProgressBar1, Me.lblMessage, gblOptions.arrDataBaseTypes, False, gblOptions.cThisECR, True)
                SetCursor(Cursors.Default)
                If objResult.arrClasses IsNot Nothing Then

                    ' For example, 3 errors yields "Program Read OK 3 Errors" followed by a new
                    ' line and szLastErr; with 0 errors only the first line is shown.
                    szMsg = cUsrTxt.Txt("Program Read OK") & " " & objResult.lErrors & " " & cUsrTxt.Txt("Errors")
                    If objResult.lErrors > 0 Then
                        szMsg &= vbCrLf
                        szMsg &= objResult.szLastErr
                    End If
                    UpdateMessage(szMsg, 1000)

                    UpdateMessage(cUsrTxt.Txt("Caching Records"), 50)
                    ' Each table name from the dump is matched case-insensitively against the
                    ' TableName of a fresh instance of each registered recordset type. Only the
                    ' first match is cached and cleaned, and names with no matching type are
                    ' skipped.
                    For Each szClass In objResult.arrClasses
                        For Each objRecordSetType As Type In gblOptions.arrDataBaseTypes
                            Dim objRS As cRecordset = CType(Activator.CreateInstance(objRecordSetType.UnderlyingSystemType), cRecordset)
                            If szClass.ToUpper = objRS.TableName.ToUpper Then
                                objRS.Cache()
                                objRS.CleanUpRecords(gblOptions.szAppPath)
                                ' When the clerk security table has just been re-cached, the
                                ' global security object is rebuilt from the cache by its security
                                ' level so it does not keep pre-restore data.
                                If TypeOf objRS Is cClerkSecurity AndAlso gblOptions.objClerkSecurity IsNot Nothing Then
                                    Dim lClerkID As Long = gblOptions.objClerkSecurity.m_lSecurityLevel
                                    Dim objClerkSecurity As New cClerkSecurity
                                    gblOptions.objClerkSecurity = objClerkSecurity.FindCache(lClerkID)
                                    objClerkSecurity.Close()
                                End If
                                Exit For
                            End If
                        Next
                    Next

                    ' Every registered recordset type gets OnAfterRestore, whether or not its
                    ' table was in the dump.
                    For Each objRecordSetType As Type In gblOptions.arrDataBaseTypes
                        Dim objRS As cRecordset = CType(Activator.CreateInstance(objRecordSetType.UnderlyingSystemType), cRecordset)
                        objRS.OnAfterRestore(gblOptions.szAppPath)
                    Next

                    UpdateMessage(cUsrTxt.Txt("Program Restored"), 50)

                Else
                    UpdateMessage(cUsrTxt.Txt("Failed To Read File"), 2000)
                End If
            End If

            ' Repeated here so the global clerk security is re-fetched from the cache even when
            ' the read failed or no .sql was extracted.
            If gblOptions.objClerkSecurity IsNot Nothing Then
                Dim lClerkID As Long = gblOptions.objClerkSecurity.m_lSecurityLevel
                Dim objClerkSecurity As New cClerkSecurity
                gblOptions.objClerkSecurity = objClerkSecurity.FindCache(lClerkID)
                objClerkSecurity.Close()
            End If

            ' Only a .sql extracted from a zip is deleted; a .sql chosen directly leaves szSQLFile
            ' empty and is kept.
            If szSQLFile.Length > 0 Then
                cUtilities.DeleteFile(szSQLFile)
            End If

            ' Asks only when the restore left a non-empty company code that differs from the
            ' original. The dialog auto-closes on button 2, the keep-original choice, and that
            ' choice restores the old code and credentials and saves the options.
            If cGlobalOptions.GetOption.CompanyCode.Length > 0 AndAlso cGlobalOptions.GetOption.CompanyCode <> m_szOriginalCompanyCode Then

                szMsg = "No"
                ' For example, original code "ABC" gives the button text "No Keep ABC", while an
                ' empty original gives just "No".
                If m_szOriginalCompanyCode.Length > 0 Then
                    szMsg = "No Keep " & m_szOriginalCompanyCode
                End If

                Dim objForm = New frmMsgBox("Change Company", "Change Company Code To: " & cGlobalOptions.GetOption.CompanyCode)
                objForm.ButtonText(1, "Yes")
                objForm.ButtonText(2, szMsg)
                objForm.SetAutoCloseTimeOut(30, eButtonSelected.eButton2)
                objForm.TopMost = True
                objForm.StartPosition = FormStartPosition.CenterParent
                objForm.ShowDialog()
                Dim eDialogResult As eButtonSelected = objForm.ButtonSelected
                objForm.Dispose()
                If eDialogResult = eButtonSelected.eButton2 Then
                    cGlobalOptions.GetOption.CompanyCode = m_szOriginalCompanyCode
                    cGlobalOptions.GetOption.WebServiceUserName = szUserName
                    cGlobalOptions.GetOption.WebServicePassword = szPassword
                    cGlobalOptions.GetOption.Save()
                End If
            End If

            RaiseEvent OnAfterRestore(Me, m_szFileName, m_objTrans, m_objCurrentClerk, lblMessage)
        Else

            UpdateMessage(cUsrTxt.Txt("No SQL File"), 2000)

        End If

        ' Reached on both branches, so the form closes with OK even after a failed read or when
        ' there was no file.
        CloseForm(DialogResult.OK)

    End Sub

    ''' <summary>
    ''' The folder from BackupFolder.txt, with CRLFs stripped, is used only when no file is passed
    ''' in. With a file, the folder stays AppPath plus "ProgramBackup" and Load restores at once.
    ''' </summary>
    Public Sub New(ByVal szFileName As String, ByVal szAppPath As String, ByVal szOriginalCompanyCode As String, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec)
        ' This call is required by the designer.
        InitializeComponent()
        SetControlFonts()

        ' Add any initialization after the InitializeComponent() call.
        m_szAppPath = szAppPath
        m_szFileName = szFileName
        m_objTrans = objTrans
        m_objCurrentClerk = objCurrentClerk
        m_szFolder = m_szAppPath & "ProgramBackup"
        m_szOriginalCompanyCode = szOriginalCompanyCode

        If m_szFileName.Length = 0 Then
            Dim szFile As String = cUtilities.ReadFile(m_szAppPath & "BackupFolder.txt")
            If szFile.Length > 0 Then
                szFile = szFile.Replace(vbCrLf, "")
                m_szFolder = szFile
            End If
        End If

        Me.lblFolder.Text = cUsrTxt.Txt("Folder") & ":"
        Me.Title = cUsrTxt.Txt("Select Program")

        Me.lstFiles.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableBeep)
        Me.lstFiles.ShowHeaders = True
        Me.lstFiles.AddCol(1, 1, "XXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "File")
        Me.lstFiles.AddCol(2, 1, "XX/XX/XX HHMM", StringAlignment.Near, "Date")
        Me.lstFiles.ItemPadding = 10

        If gblOptions.cThisECR IsNot Nothing Then
            Me.lstFiles.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableBeep)
        End If

        txtFolder.Text = m_szFolder
    End Sub

    ''' <summary>
    ''' Builds the list from the current folder: subfolders are tagged "DIR", and .sql and .zip
    ''' files are tagged "FILE" in ItemData2, with the full path in ItemData. A missing folder
    ''' leaves the list empty.
    ''' </summary>
    Private Sub InitList()
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

        Me.lstFiles.ClearItems()
        Me.lstFiles.SizeToCols(1)
        Me.Title = cUsrTxt.Txt("Select Backup")
        If IO.Directory.Exists(m_szFolder) Then

            'GET THE FOLDERS IN THE BACKUP FOLDER
            Dim strTemp() As String = cUtilities.GetDirectories(m_szFolder, "*.*")
            If strTemp Is Nothing = False Then
                For Each szFile As String In strTemp
                    Dim objFileInfo As New IO.FileInfo(szFile)
                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, IO.Path.GetFileNameWithoutExtension(szFile))
                    objItem.SetItem(2, 1, objFileInfo.LastWriteTime)
                    objItem.ItemData = szFile
                    objItem.ItemData2 = "DIR"
                    Me.lstFiles.AddItem(objItem)
                Next
            End If

            'GET THE SQL(UNZIPPED) FILES IN THE BACKUP FOLDER
            Dim objList As ArrayList = cUtilities.GetFiles(m_szFolder, "*.sql", clsCompareFileInfo.eSortOrder.eDate)
            If (objList Is Nothing) = False AndAlso objList.Count > 0 Then
                For Each szFile As String In objList
                    Dim objFileInfo As New IO.FileInfo(szFile)
                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, IO.Path.GetFileNameWithoutExtension(szFile))
                    objItem.SetItem(2, 1, objFileInfo.LastWriteTime)
                    objItem.ItemData = szFile
                    objItem.ItemData2 = "FILE"
                    Me.lstFiles.AddItem(objItem)
                Next
            End If

            'GET THE ZIP FILES IN THE BACKUP FOLDER
            objList = cUtilities.GetFiles(m_szFolder, "*.zip", clsCompareFileInfo.eSortOrder.eDate)
            If (objList Is Nothing) = False AndAlso objList.Count > 0 Then
                For Each szFile As String In objList
                    Dim objFileInfo As New IO.FileInfo(szFile)
                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, IO.Path.GetFileNameWithoutExtension(szFile))
                    objItem.SetItem(2, 1, objFileInfo.LastWriteTime)
                    objItem.ItemData = szFile
                    objItem.ItemData2 = "FILE"
                    Me.lstFiles.AddItem(objItem)
                Next
            End If
        End If

        ' The final sort on the date column replaces the order GetFiles returned, so folders and
        ' files end up mixed by last write time.
        Me.lstFiles.Sort(2, CustomControl.RoundedListview.RoundedListViewItem.eSortOrder.eDateLongTime)
        Me.lstFiles.Refresh()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstFiles.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstFiles.OnItemDoubleClicked
        OnSelectItem(e.Item)
    End Sub

    ''' <summary>
    ''' A "DIR" item becomes the new folder, which is saved and re-listed. Any other item with a
    ''' non-empty path starts the restore.
    ''' </summary>
    Private Sub OnSelectItem(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        If objItem IsNot Nothing Then
            If cUtilities.ObjectToString(objItem.ItemData2) = "DIR" Then
                SetFolder(CStr(objItem.ItemData))
            Else
                m_szFileName = CStr(objItem.ItemData)
                If m_szFileName IsNot Nothing AndAlso m_szFileName.Length > 0 Then
                    DORestore()
                End If
            End If
        End If
    End Sub
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstFiles.OnOkPressed
        OnSelectItem(e.Item)
    End Sub
    ''' <summary>
    ''' Leaving the box re-lists only when the text changed, whereas pressing Enter always re-lists.
    ''' </summary>
    Private Sub txtFolder_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolder.Leave
        If m_szFolder <> txtFolder.Text Then
            SetFolder(txtFolder.Text)
        End If
    End Sub

    ''' <summary>
    ''' Saving the folder to BackupFolder.txt makes the next opening without a file start in this
    ''' folder.
    ''' </summary>
    Private Sub SetFolder(ByVal szFolder As String)
        m_szFolder = szFolder
        cUtilities.CheckForLastSlash(m_szFolder)
        cUtilities.WriteToFile(m_szAppPath & "BackupFolder.txt", m_szFolder, False)
        InitList()
    End Sub
    Private Sub txtFolder_OnEnterKeyPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolder.OnEnterKeyPressed
        SetFolder(txtFolder.Text)
    End Sub
    Private Sub txtFolder_OnFolderSelected(ByVal sender As Object, ByVal e As CustomControl.[InputBox].cInputEventArgs) Handles txtFolder.OnFolderSelected
        SetFolder(e.Folder)
    End Sub


    ''' <summary>
    ''' Switches the form to progress mode, then runs Restore on a background thread so the form
    ''' keeps painting. The thread is marked as background so it does not keep the process alive on
    ''' exit.
    ''' </summary>
    Private Sub DORestore()
        Dim thdRestore As Threading.Thread

        SetControlsVisible(True)

        Me.Title = "Restoring Program"
        UpdateMessage("Please Wait..", 0)

        thdRestore = New Threading.Thread(AddressOf Restore)
        thdRestore.IsBackground = True
        thdRestore.Start()

    End Sub

    ''' <summary>
    ''' A file given to the constructor skips browsing and restores at once; otherwise the folder
    ''' list is shown.
    ''' </summary>
    Private Sub frmRestoreProgram_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.FileName.Length > 0 Then
            Me.lblFolder.Visible = False
            Me.txtFolder.Visible = False
            Me.lstFiles.Visible = False
            DORestore()
        Else
            InitList()
        End If
    End Sub

End Class
