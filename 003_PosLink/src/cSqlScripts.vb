' Loads a scheduled database script from a text file and runs it once its run time has passed. The
' constructor reads the file line by line: bracketed headers choose a section, and StoreCommand
' files each following line as the run date, run time, broadcast flag, a single SQL statement or a
' line of a batch script. CheckRun executes the single statements and uses GetTableName to find
' the tables they touched. It then refreshes the matching recordset caches, optionally broadcasts
' their program data, and finally runs the batch script.
Imports System.IO


Public Class cSqlScripts

    Private m_szFileName As String = String.Empty
    ''' <summary>
    ''' The moment after which CheckRun executes. It starts as the minute of construction and is
    ''' then adjusted by RUNDATE and RUNTIME lines.
    ''' </summary>
    Private m_szRunDate As Date
    Private m_bBroadCast As Boolean = False
    ''' <summary>
    ''' Statements run one at a time; each is logged on failure and checked for the table it
    ''' touched.
    ''' </summary>
    Private m_arrSqlCommands As New ArrayList
    ''' <summary>
    ''' Lines joined with CRLF and executed as one batch after the single statements.
    ''' </summary>
    Private m_arrScriptCommands As New ArrayList

    Public Sub DeleteFile()
        EposDatabase.cUtilities.DeleteFile(m_szFileName)
    End Sub

    ''' <summary>
    ''' Returns the upper-cased table named by an UPDATE, SELECT or DELETE statement, or empty for
    ''' other statements. Only the first six characters decide the kind, so leading spaces leave a
    ''' statement unrecognised.
    ''' </summary>
    Private Function GetTableName(ByVal szSql As String) As String

        Dim szSqlUp As String = szSql.ToUpper
        Dim szStart As String

        Try
            szStart = Mid(szSqlUp, 1, 6)
        Catch ex As Exception
            szStart = String.Empty
        End Try

        Dim objRegExList As Text.RegularExpressions.Regex = Nothing

        If szStart.IndexOf("UPDATE") <> -1 Then
            Dim szTable As String = String.Empty
            ' Skips UPDATE and the next character. For example, UPDATE STOCK SET QTY=0 leaves
            ' STOCK SET QTY=0; the SET match is at index 5, and Mid keeps the first five
            ' characters, STOCK.
            szTable = Mid(szSqlUp, 8)
            Dim objSet As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(szTable, "\sSET\s", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim iPos As Integer = If(objSet.Success, objSet.Index, -1)
            If iPos <> -1 Then
                szTable = Mid(szTable, 1, iPos)
            End If
            szTable = Trim(szTable)
            If szTable.Length > 0 Then
                Return szTable
            End If
        End If


        If szStart.IndexOf("SELECT") <> -1 Then
            objRegExList = New Text.RegularExpressions.Regex("\s{1,}FROM\s{1,}")
        End If

        If szStart.IndexOf("DELETE") <> -1 Then
            objRegExList = New Text.RegularExpressions.Regex("\s{1,}FROM\s{1,}")
        End If


        If objRegExList IsNot Nothing Then
            ' A word stops only at a space, so DELETE FROM ITEMS; yields ITEMS; with the
            ' semicolon.
            Dim objRegList As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("[^ ]+")
            Dim objMatch As Text.RegularExpressions.Match = objRegExList.Match(szSqlUp)
            If Not objMatch.Success Then
                ' A DELETE without FROM falls back to the word after DELETE. For a SELECT without
                ' FROM this also fails, and a failed Match has index and length zero, so the word
                ' SELECT itself is returned.
                objMatch = New Text.RegularExpressions.Regex("^DELETE\s{1,}").Match(szSqlUp)
            End If
            ' The table name is the first word after the first FROM that has whitespace on both
            ' sides, or after DELETE when FROM is omitted.
            Return objRegList.Match(szSqlUp.Substring(objMatch.Index + objMatch.Length)).Value
        End If

        Return String.Empty

    End Function

    Private m_bScriptCompleted As Boolean = False
    ''' <summary>
    ''' Runs only when the current time is strictly later than RunDate. It does not check
    ''' ScriptCompleted, so every call after that time runs all commands again. Failed statements
    ''' are logged with their text and skipped; only successful ones contribute table names.
    ''' </summary>
    Public Sub CheckRun()
        If DateTime.Now > Me.RunDate Then

            'Execute the 'Execsql'
            Dim objRecordSet As New EposDatabase.cRecordset
            Dim szSQL As String
            Dim szTableName As String = String.Empty
            Dim arrTablesUpdated As New ArrayList
            Dim objProgInfo As EposDatabase.cRecordset.cProgInfo
            Dim arrSelectedPrograms As New ArrayList
            For Each szSQL In m_arrSqlCommands
                If Not objRecordSet.Execute(szSQL, True) Then
                    EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.GlobalError, szSQL)
                Else
                    szTableName = GetTableName(szSQL)
                    If szTableName IsNot Nothing AndAlso szTableName.Length > 0 Then
                        If Not arrTablesUpdated.Contains(szTableName) Then
                            arrTablesUpdated.Add(szTableName)
                        End If
                    End If
                End If
            Next

            'Now go through all the updated tables and see if we need to broad cast any of their data
            If arrTablesUpdated.Count > 0 Then
                ' Each type in the global list is instantiated to learn its TableName, and a type
                ' that cannot be created as a cRecordset is skipped. A matching table has its
                ' cache refreshed whether or not broadcast is on.
                For Each objType As System.Type In gblOptions.arrDataBaseTypes
                    Dim objRecordSetTestForTable As EposDatabase.cRecordset
                    Try
                        objRecordSetTestForTable = DirectCast(Activator.CreateInstance(objType.UnderlyingSystemType), EposDatabase.cRecordset)
                    Catch ex As Exception
                        objRecordSetTestForTable = Nothing
                    End Try

                    If objRecordSetTestForTable IsNot Nothing Then
                        For Each szTableName In arrTablesUpdated
                            If szTableName.ToUpper = objRecordSetTestForTable.TableName.ToUpper Then
                                objRecordSetTestForTable.Cache()
                                'Now find any program information
                                If m_bBroadCast Then
                                    'Collect the program information to broadcast
                                    For Each objProgInfo In objRecordSetTestForTable.ProgramInfo.Items
                                        ' Only items that are neither linked nor barred from
                                        ' sending are wrapped as list items for the send form.
                                        If Not objProgInfo.LinkedItem AndAlso objProgInfo.CanSend Then
                                            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                                            objItem.ItemData = objProgInfo
                                            arrSelectedPrograms.Add(objItem)
                                        End If
                                    Next
                                End If
                                ' Each recordset type is handled at most once, on its first
                                ' matching table.
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            ' Runs before the batch script and does nothing when no programs were collected.
            BroadCast(arrSelectedPrograms)

            'Execute the scripts
            Dim szScript As String = String.Empty
            For Each szSQL In m_arrScriptCommands
                szScript &= szSQL & vbCrLf
            Next

            ' The batch runs even if single statements failed; its tables are neither looked up
            ' nor re-cached.
            If szScript.Length > 0 Then
                If Not objRecordSet.Execute(szScript, True) Then
                    EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.GlobalError, szScript)
                End If
            End If

            m_bScriptCompleted = True

        End If
    End Sub

    ''' <summary>
    ''' Start is called synchronously, so CheckRun waits for the send form to return before running
    ''' the batch script.
    ''' </summary>
    Private Sub BroadCast(ByVal arrSelectedPrograms As ArrayList)
        If arrSelectedPrograms.Count > 0 Then
            Dim frmProg As New frmSendProgram(-1, False, arrSelectedPrograms, Nothing)
            frmProg.Start()
            frmProg.Dispose()
        End If
    End Sub

    Public ReadOnly Property ScriptCompleted() As Boolean
        Get
            Return m_bScriptCompleted
        End Get
    End Property



    Public ReadOnly Property RunDate() As Date
        Get
            Return m_szRunDate
        End Get
    End Property


    Private Enum eActions
        eUnknown
        eRunDate
        eRunTime
        eExecSql
        eBroadcast
        eSQLScript
    End Enum

    ''' <summary>
    ''' Interprets one line for the current section. Lines before any header arrive as eUnknown and
    ''' are dropped.
    ''' </summary>
    Private Sub StoreCommand(ByVal eCurrentAction As eActions, ByVal szCommand As String)
        Select Case eCurrentAction
            Case eActions.eRunDate
                ' RUNDATE is day/month/year with the day first, and it keeps the hour and minute
                ' already set, so the RUNDATE and RUNTIME sections may appear in either order. The
                ' string-to-Integer conversions happen before the Try, so a non-numeric part
                ' throws out of the constructor. A date that cannot exist is ignored and the
                ' previous value is kept.
                Dim szDates As String() = szCommand.Split("/"c)
                If szDates.Length >= 3 Then
                    Dim iDay As Integer = szDates(0)
                    Dim iMonth As Integer = szDates(1)
                    Dim iYear As Integer = szDates(2)
                    Try
                        m_szRunDate = New Date(iYear, iMonth, iDay, m_szRunDate.Hour, m_szRunDate.Minute, 0)
                    Catch ex As Exception

                    End Try
                End If
            Case eActions.eRunTime
                ' RUNTIME is hour:minute and keeps the date part. Seconds are always zero, and any
                ' parts after the minute are ignored.
                Dim szTimes As String() = szCommand.Split(":"c)
                If szTimes.Length >= 2 Then
                    Dim iHour As Integer = szTimes(0)
                    Dim iMin As Integer = szTimes(1)
                    Try
                        m_szRunDate = New Date(m_szRunDate.Year, m_szRunDate.Month, m_szRunDate.Day, iHour, iMin, 0)
                    Catch ex As Exception

                    End Try
                End If
            Case eActions.eBroadcast
                ' Compared upper-cased, so y, true and yes also count. Any other value leaves
                ' broadcast off, and once it is on, later values cannot turn it off.
                szCommand = szCommand.ToUpper
                If szCommand = "Y" Then
                    m_bBroadCast = True
                End If
                If szCommand = "TRUE" Then
                    m_bBroadCast = True
                End If
                If szCommand = "YES" Then
                    m_bBroadCast = True
                End If
            ' Blank lines in the SQL sections are stored as well.
            Case eActions.eSQLScript
                m_arrScriptCommands.Add(szCommand)
            Case eActions.eExecSql
                m_arrSqlCommands.Add(szCommand)
        End Select
    End Sub

    ''' <summary>
    ''' A file without date or time sections is due at the first CheckRun after construction. If the
    ''' file cannot be opened, no commands are loaded, and CheckRun later only marks completion.
    ''' Later RUNDATE or RUNTIME lines overwrite earlier ones, while SQL lines accumulate.
    ''' </summary>
    Public Sub New(ByVal szFileName As String)
        m_szFileName = szFileName

        'We run when we are created
        m_szRunDate = New Date(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, 0)

        Dim sStream As StreamReader = Nothing
        Dim szLine As String
        Dim eCurrentAction As eActions = eActions.eUnknown
        sStream = EposDatabase.cUtilities.OpenFileStreamReader(m_szFileName)
        If sStream IsNot Nothing Then
            While True
                szLine = sStream.ReadLine()
                If szLine Is Nothing Then Exit While
                ' Headers are matched upper-cased; SQL text, string literals included, is stored
                ' and executed as written. Header lines must match exactly, with no surrounding
                ' spaces.
                Select Case szLine.ToUpper
                    Case "[RUNDATE]"
                        eCurrentAction = eActions.eRunDate
                    Case "[RUNTIME]"
                        eCurrentAction = eActions.eRunTime
                    Case "[EXECSQL]"
                        eCurrentAction = eActions.eExecSql
                    Case "[BROADCAST]"
                        eCurrentAction = eActions.eBroadcast
                    Case "[SQLSCRIPT]"
                        eCurrentAction = eActions.eSQLScript
                    Case Else
                        Call StoreCommand(eCurrentAction, szLine)
                End Select
            End While
            EposDatabase.cUtilities.CloseStreamReader(sStream)
        End If
    End Sub

End Class
