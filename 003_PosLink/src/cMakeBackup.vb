' Writes an SQL backup file holding the program data of every record type listed in the global
' options, either on the calling thread or on a new worker thread. Start stores the request in
' fields and then runs MakeBackup directly or through a thread. WaitForBackupComplete polls the
' running flag that MakeBackup clears, and FileNameUsed and BackUpPath report the name and folder
' that MakeBackup settled on. A shared lock makes backups from all instances run one at a time, so
' a second request waits inside MakeBackup until the first has finished.
Imports System.IO
Imports EposDatabase

Public Class cMakeBackup

    Private m_bOnThread As Boolean = False
    Private m_bResult As Boolean = False
    Private m_szAppPath As String = String.Empty
    Private m_szFileName As String = String.Empty
    Private m_szBackupPath As String
    Private m_bDeleteFileFirst As Boolean = False
    Private m_bBackupTermConfig As Boolean = False
    Private m_szFolderToBackupTo As String = String.Empty
    Private m_bBackupRunning As Boolean = False
    ''' <summary>
    ''' Shared across all instances, so two objects backing up at once still write one after the
    ''' other.
    ''' </summary>
    Private Shared m_objBackupLock As New Object

    Public Function Start(ByRef szFileName As String, bDeleteFileFirst As Boolean, bBackupTermConfig As Boolean, szFolderToBackupTo As String) As Boolean
        m_szFileName = szFileName
        m_bDeleteFileFirst = bDeleteFileFirst
        m_bBackupTermConfig = bBackupTermConfig
        m_szFolderToBackupTo = szFolderToBackupTo
        m_bResult = True
        ' Set before the thread is launched so that a WaitForBackupComplete call made straight
        ' after Start sees the backup as running even if the worker has not yet reached
        ' MakeBackup.
        m_bBackupRunning = True
        If m_bOnThread Then
            Dim objThread = New Threading.Thread(AddressOf MakeBackup) With {
               .Name = "MakeBackup"
            }
            objThread.Start()
        Else
            MakeBackup()
        End If
        ' When threaded this returns without waiting, so the value is whatever m_bResult holds at
        ' that moment rather than the outcome of the backup; call WaitForBackupComplete before
        ' relying on the result, FileNameUsed or BackUpPath.
        Return m_bResult
    End Function

    Public Sub WaitForBackupComplete()
        If m_bBackupRunning Then
            cLog.Log(m_szAppPath, cLog.eLogType.SupportOnly, "Waiting For Backup To Complete")

            ' Polls every half second for at most eight minutes; after that the method returns and
            ' logs completion even if MakeBackup is still running.
            Dim dtWait As Date = Date.Now.AddMinutes(8)
            Do While m_bBackupRunning
                If Date.Now > dtWait Then
                    Exit Do
                End If
                System.Threading.Thread.Sleep(500)
            Loop
            cLog.Log(m_szAppPath, cLog.eLogType.SupportOnly, "Backup Complete")
        End If
    End Sub

    Public ReadOnly Property FileNameUsed As String
        Get
            Return m_szFileName
        End Get
    End Property

    Public ReadOnly Property BackUpPath As String
        Get
            Return (If(m_szBackupPath Is Nothing, String.Empty, m_szBackupPath))
        End Get
    End Property

    Private Sub MakeBackup()
        SyncLock m_objBackupLock
            cLog.Log(m_szAppPath, cLog.eLogType.SupportOnly, "In MakeBackup OnThread: " & m_bOnThread & " FileName: " & m_szFileName & " Folder: " & m_szFolderToBackupTo)
            m_bBackupRunning = True
            Dim outFile As FileStream = Nothing

            Try

                If m_szFolderToBackupTo.Length > 0 Then
                    cUtilities.CreateFolder(m_szFolderToBackupTo)
                    cUtilities.CheckForLastSlash(m_szFolderToBackupTo)
                    m_szBackupPath = m_szFolderToBackupTo
                Else
                    ' With no target folder the backup goes to a ProgramBackup subfolder of the
                    ' application path, which is joined directly and so expects that path to end
                    ' with a separator.
                    m_szBackupPath = m_szAppPath & "ProgramBackup\"
                End If

                Dim iEnd As Integer = 0
                Dim bMakeNew = False
                Dim szBackupFile As String = String.Empty

                ' Picks the first free name: for a file name of Daily it tries Daily.SQL, then
                ' Daily(1).SQL, Daily(2).SQL and so on. With m_bDeleteFileFirst each candidate is
                ' deleted before the existence test, so the plain name is normally reused.
                Do While bMakeNew = False
                    If iEnd > 0 Then
                        szBackupFile = m_szFileName & "(" & iEnd & ").SQL"
                    Else
                        szBackupFile = m_szFileName & ".SQL"
                    End If

                    If m_bDeleteFileFirst Then
                        cUtilities.DeleteFile(BackUpPath & szBackupFile)
                    End If

                    If File.Exists(BackUpPath & szBackupFile) Then
                        iEnd += 1
                        bMakeNew = False
                    Else
                        ' Records the chosen name without its extension, for example Daily(2), and
                        ' FileNameUsed then returns that name.
                        m_szFileName = Path.GetFileNameWithoutExtension(szBackupFile)
                        bMakeNew = True
                        Exit Do
                    End If
                Loop

                If gblOptions.arrDataBaseTypes IsNot Nothing Then

                    cLog.Log(m_szAppPath, cLog.eLogType.SupportOnly, "Creating Backup File: " & BackUpPath & szBackupFile)

                    For Each objDataType As Type In gblOptions.arrDataBaseTypes
                        Dim objData As cRecordset
                        Try
                            ' A type that cannot be created as a cRecordset is skipped rather than
                            ' stopping the backup.
                            objData = CType(Activator.CreateInstance(objDataType.UnderlyingSystemType), cRecordset)
                        Catch ex As Exception
                            objData = Nothing
                        End Try
                        If objData IsNot Nothing Then
                            Dim objListOfProgsInfo As cCollection = objData.ProgramInfo
                            If objListOfProgsInfo IsNot Nothing Then
                                For Each objProgItem As cRecordset.cProgInfo In objListOfProgsInfo.Items()
                                    Dim bInclude As Boolean = True
                                    ' Configuration entries are only written when terminal
                                    ' configuration backup was requested.
                                    If objProgItem.ProgramNo = cProgramItems.enumProgramOptions.optConfiguration Then
                                        If Not m_bBackupTermConfig Then
                                            bInclude = False
                                        End If
                                    End If

                                    If bInclude Then
                                        ' The stream is opened lazily on the first included item,
                                        ' so no empty file is made when nothing qualifies.
                                        If outFile Is Nothing Then
                                            outFile = cUtilities.CreateFileStream(BackUpPath & szBackupFile)
                                        End If
                                        If outFile IsNot Nothing Then
                                            If objData.CreateProgramSQL(outFile, -1, objProgItem) Then
                                                m_bResult = True
                                            End If
                                        Else
                                            m_bResult = False
                                            ' Cleared before leaving early so that a waiting
                                            ' WaitForBackupComplete does not spin until its
                                            ' timeout.
                                            m_bBackupRunning = False
                                            Exit Sub
                                        End If
                                    End If
                                Next

                            End If
                        End If

                    Next


                End If

                ' Success depends on a file having been opened, not on the individual
                ' CreateProgramSQL results. With no database types or no included items the result
                ' is False.
                If outFile IsNot Nothing Then
                    cUtilities.CloseFileStream(outFile)
                    cLog.Log(m_szAppPath, cLog.eLogType.SupportOnly, "Save Backup File: " & BackUpPath & szBackupFile)
                    m_bResult = True
                Else
                    m_bResult = False
                End If

            Catch ex As Exception
                m_bResult = False
                If outFile IsNot Nothing Then
                    cUtilities.CloseFileStream(outFile)
                End If
                cLog.Log(m_szAppPath, cLog.eLogType.SupportOnly, "MakeBackup Ex: " & ex.Message, cLog.SeverityLevel.eError)
            End Try

            ' Reached after both success and a caught exception, which releases any
            ' WaitForBackupComplete loop.
            m_bBackupRunning = False

            cLog.Log(m_szAppPath, cLog.eLogType.SupportOnly, "Out MakeBackup")

        End SyncLock

    End Sub

    Public Sub New(szAppPath As String, bOnThread As Boolean)
        m_bOnThread = bOnThread
        m_szAppPath = szAppPath
    End Sub

End Class
