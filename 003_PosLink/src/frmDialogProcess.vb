' Runs one long maintenance or waiting task on a background thread, picked by the eProcess value
' given to the constructor, and reports progress through Title and Prompt. Load starts the worker
' thread, which runs DoWork. When the task ends, the form either closes itself with OK or shows
' keypad buttons through the Invoke-marshalled InitOK and ButtonText helpers. A keypad press
' stores that button's item data in the cResult returned by GetResult and closes the form. For
' eChangeLanguage, SetChangeLanguageAttributes must be called before the form loads, because the
' worker reads the stored language.
Imports EposDatabase
Imports EposDatabase.cDialog
Imports EposDatabase.cUtilities
Imports System.Threading
Imports EposDatabase.cECRRec

Public Class frmDialogProcess
    ''' <summary>
    ''' Picks the branch in DoWork; eNONE and any unlisted value make the worker exit without
    ''' touching the prompt or closing the form.
    ''' </summary>
    Private m_eRun As eProcess
    ''' <summary>
    ''' Read only by the eWaitForUpdates branch; if it is Nothing, that branch skips the wait and
    ''' closes at once.
    ''' </summary>
    Private m_objForm As System.Windows.Forms.Form = Nothing

    ''' <summary>
    ''' Stores the language for the eChangeLanguage branch; it must be set before Load starts the
    ''' worker, or the enum's default value is used.
    ''' </summary>
    Public Sub SetChangeLanguageAttributes(ByVal eSelLang As cUsrTxt.eCountrys)
        m_eLanguage = eSelLang
    End Sub

    Public Sub New(ByVal eRun As eProcess) 'multiThread version of Dialog Box
        Title = String.Empty
        m_eRun = eRun
        Call InitializeComponent()
    End Sub

    ''' <summary>
    ''' Keeps a reference to the caller's form so that eWaitForUpdates can poll it until it is
    ''' disposed.
    ''' </summary>
    Public Sub New(ByVal eRun As eProcess, ByRef objForm As System.Windows.Forms.Form) 'multiThread version of Dialog Box with a form to close
        Title = String.Empty
        m_eRun = eRun
        m_objForm = objForm
        Call InitializeComponent()
    End Sub

    Public Enum eProcess
        eNONE
        eCleanUpDatabase
        eRunChkDisk
        eWaitForSales
        eChangeLanguage
        eResyncMasterToBackups
        eWaitForUpdates
    End Enum

    ''' <summary>
    ''' m_bError and m_szError are filled only by the chkdsk branch; m_szItemData holds the ItemData
    ''' of the keypad button pressed and stays empty if no button was used.
    ''' </summary>
    Public ReadOnly Property GetResult() As cResult
        Get
            Return m_objResult
        End Get
    End Property

    Private m_objResult As New cResult

    Public Class cResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szItemData As String = String.Empty
    End Class

    Private Sub frmCleanUpDatabase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The thread is started and never joined, so Load returns at once and the dialog keeps
        ' painting while DoWork changes controls only through the Invoke helpers.
        Dim objThread As New System.Threading.Thread(AddressOf DoWork)
        objThread.Start()
    End Sub

    Private Delegate Sub DelegateInitOK()

    Public Sub InitOK()
        ' Called from the worker thread; Invoke blocks until the UI thread has re-entered this
        ' method, and any exception from Invoke, such as one raised once the form has gone, is
        ' swallowed.
        If Me.InvokeRequired Then
            Dim objDelegate As New DelegateInitOK(AddressOf InitOK)
            Try
                Me.Invoke(objDelegate)
            Catch ex As Exception

            End Try
        Else
            ' The keypad becomes visible only here, so the user has no button to press while a
            ' task is still running.
            KeyPadControl1.Visible = True
            ButtonText(1, cUsrTxt.Txt("OK"), "OK")
        End If
    End Sub

    Private Delegate Sub DelegateButtonText(ByVal iButton As Long, ByVal szCaption As String, ByVal szItemData As String)

    Public Sub ButtonText(ByVal iButton As Long, ByVal szCaption As String, ByVal szItemData As String)
        If Me.InvokeRequired Then
            Dim objDelegate As New DelegateButtonText(AddressOf ButtonText)
            Try
                Me.Invoke(objDelegate, New Object() {iButton, szCaption, szItemData})
            Catch ex As Exception

            End Try
        Else
            ' Button 1 resets the keypad to one column and clears its buttons, so callers add
            ' buttons in ascending order starting at 1; calls for 1 and then 2 leave Cols = 2.
            If iButton = 1 Then
                KeyPadControl1.Cols = 1
                KeyPadControl1.ResetButtons()
            End If
            If KeyPadControl1.Cols < iButton Then KeyPadControl1.Cols = iButton

            KeyPadControl1.InitKey(iButton, 1, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.eCaption, szCaption, Nothing, CustomControl.Theme.ImagePosition.eCaption, False, 1, String.Empty, szItemData, 0)
        End If
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that onChangeText, raised while ChangeLanguage runs, can update the
    ''' prompt.
    ''' </summary>
    Private WithEvents m_objUsrTxt As cUsrTxt = New cUsrTxt

    Private Sub DoWork()
        Select Case m_eRun
            Case eProcess.eResyncMasterToBackups
                Prompt = cUsrTxt.Txt("Sending Master Tracks To Backups")
                Dim objResync As New cTracking
                Dim objResult As cTracking.cResyncResult = objResync.ResyncBackupTracks(gblOptions.szAppPath)
                If objResult.m_bError Then
                    Prompt = objResult.m_szError
                Else
                    Prompt = cUsrTxt.Txt("Sync Complete")
                End If
                Call InitOK()
            Case eProcess.eChangeLanguage
                Prompt = cUsrTxt.Txt("Changing Language")
                ' Runs on the worker thread and blocks it until the change returns; the completion
                ' text is then fetched after the change, so it can appear in the new language.
                m_objUsrTxt.ChangeLanguage(Nothing, m_eLanguage)
                Prompt = cUsrTxt.Txt("Language Change Complete")
                Call InitOK()
            ' Waits 3 seconds first, then polls every 250 ms and rewrites the prompt only when the
            ' count changes; iCount starts at 0, so the first non-zero count always refreshes it.
            ' At zero, the completion text stays up for 2 seconds and the form closes with OK
            ' without user input.
            Case eProcess.eWaitForSales
                Title = "Waiting For Sales To Complete"
                Prompt = cUsrTxt.Txt("Waiting For Sales Data") & vbCrLf & _
                        "Waiting For " & cReportTotals.ProcessCount() & " Process"

                Dim iCount As Long = 0
                Threading.Thread.Sleep(3000)
                While cReportTotals.ProcessCount() > 0
                    If iCount <> cReportTotals.ProcessCount() Then
                        Prompt = cUsrTxt.Txt("Waiting For Sales Data") & vbCrLf & _
                                "Waiting For " & cReportTotals.ProcessCount() & " Process"
                        iCount = cReportTotals.ProcessCount()
                    End If
                    Threading.Thread.Sleep(250)
                End While
                Prompt = cUsrTxt.Txt("Sales Data Completed")
                Threading.Thread.Sleep(2000)
                Call CloseForm(System.Windows.Forms.DialogResult.OK)
            Case eProcess.eWaitForUpdates
                If m_objForm IsNot Nothing Then
                    Title = "Waiting For Updates Complete"
                    Prompt = cUsrTxt.Txt("Waiting For Updates To Complete")

                    Threading.Thread.Sleep(3000)
                    ' Busy-waits until the watched form is disposed; a form that is only hidden
                    ' keeps this loop running.
                    While m_objForm IsNot Nothing AndAlso Not m_objForm.IsDisposed
                        Threading.Thread.Sleep(250)
                    End While
                    Prompt = cUsrTxt.Txt("Updates Completed")
                    Threading.Thread.Sleep(2000)
                End If
                Call CloseForm(System.Windows.Forms.DialogResult.OK)
            Case eProcess.eCleanUpDatabase
                Title = "Clean Up Database"
                Dim objRecordset As New cRecordset
                Prompt = cUsrTxt.Txt("Shrinking Database")
                ' A shrink failure is shown for 3 seconds but does not stop the clean-up, and it
                ' does not affect bGood.
                If Not objRecordset.ShrinkDatabase() Then
                    Prompt = cUsrTxt.Txt("Shrink Failed") & vbCrLf & objRecordset.GetLastError.Description
                    Threading.Thread.Sleep(3000)
                End If

                Dim objDB As cRecordset = Nothing
                ' Each registered type is instantiated by reflection, and types that fail to
                ' construct or have an empty TableName are skipped. Each table is exported and
                ' re-dumped, re-indexed, fixed and closed in that order, and a re-dump failure is
                ' shown but does not stop the loop.
                For Each m_Type As Type In gblOptions.arrDataBaseTypes
                    Try
                        objDB = Activator.CreateInstance(m_Type.UnderlyingSystemType)
                    Catch
                        objDB = Nothing
                    End Try
                    If Not objDB Is Nothing AndAlso objDB.TableName.Length > 0 Then
                        Prompt = cUsrTxt.Txt("Recreating Table") & " " & objDB.TableName
                        If Not objDB.ExportAndRedump(Nothing, False, String.Empty) Then
                            Prompt = cUsrTxt.Txt("Re-Dump File Failed")
                            Threading.Thread.Sleep(3000)
                        End If
                        Prompt = cUsrTxt.Txt("Rebuilding Index") & " " & objDB.TableName
                        objDB.RebuildIndex()
                        objDB.ExecuteFixTable(objDB.TableName)
                        objDB.Close()
                        objDB = Nothing
                    End If
                Next

                Prompt = cUsrTxt.Txt("Re-Building Indexes This May Take Some Time")
                ' The final OK or Failed message depends only on this rebuild result.
                Dim bGood As Boolean = objRecordset.RebuildIndexes()
                If Not bGood Then
                    Prompt = cUsrTxt.Txt("Re-Build Failed") & vbCrLf & objRecordset.GetLastError.Description
                    Threading.Thread.Sleep(3000)
                End If

                If bGood Then Prompt = cUsrTxt.Txt("CleanUp OK")
                If Not bGood Then Prompt = cUsrTxt.Txt("CleanUp Failed")
                Call InitOK()
            Case eProcess.eRunChkDisk
                Title = "ChkDsk"
                Prompt = cUsrTxt.Txt("Checking for chkdsk.exe")
                ' The proxy settings are passed to cCheckForUpdates so that any download of
                ' chkdsk.exe follows the terminal's proxy configuration.
                Dim objInterface As cInterfaces.cProxyInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePROXY)

                Dim objFileCheck As New cCheckForUpdates(gblOptions.cThisECR.GetFlag2(eFlags2.eFlags2getChkDSKLatest), objInterface.Address, objInterface.UserName, objInterface.Password, objInterface.Domain, objInterface.Port, gblOptions.szVersionString, objInterface.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eEnableProxySelection), objInterface.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eEnableAuthentication), objInterface.Flag1(cInterfaces.cProxyInterface.eProxyFlags.eAutoDetect), False)
                Dim szWindowsPath As String = Environment.GetEnvironmentVariable("SystemRoot") & "\System32"
                Dim szSource As String = "chkdsk.exe"
                ' chkdsk.exe is fetched only when it is missing from SystemRoot\System32.
                If Not cUtilities.FileExists(szWindowsPath & "\chkdsk.exe") Then
                    Call objFileCheck.GetFile(szSource, "", szWindowsPath, Nothing, "ChkDsk.Exe", String.Empty, Nothing, gblOptions.szPosUpdatesDomain, 0, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)
                End If
                Prompt = cUsrTxt.Txt("Running Check disk - Please Wait")
                m_objResult.m_bError = Not Chkdsk(m_objResult.m_szError)
                ' A non-empty error text takes priority over the boolean result: it is shown with
                ' a single OK button and the reboot choice is not offered.
                If m_objResult.m_szError.Length > 0 Then
                    Prompt = m_objResult.m_szError
                    Call InitOK()
                    Exit Sub
                End If
                If m_objResult.m_bError Then
                    Prompt = "ChkDisk HAS REPORTED ERRORS - Reboot And Fix ?"
                    ' The form does not reboot anything itself; the caller reads REBOOT or CANCEL
                    ' from GetResult().m_szItemData after the dialog closes.
                    Call ButtonText(1, "OK", "REBOOT")
                    Call ButtonText(2, "Cancel", "CANCEL")
                    Exit Sub
                Else
                    Prompt = "ChkDisk Complete - NO ERRORS"
                    Call InitOK()
                    Exit Sub
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' Every button closes the form with DialogResult.OK, so the caller must tell buttons apart
        ' by item data; the InitOK button carries "OK".
        m_objResult.m_szItemData = e.ItemData
        Call CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    Private m_eLanguage As cUsrTxt.eCountrys

    ''' <summary>
    ''' Relays progress text raised during the language change into the dialog's prompt.
    ''' </summary>
    Private Sub m_objUsrTxt_onChangeText(ByVal sender As Object, ByVal szText As String) Handles m_objUsrTxt.onChangeText
        Prompt = szText
    End Sub
End Class
