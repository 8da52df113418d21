''' <summary>
''' A recordset over one table of the till's database: one SQLite file (Mono.Data.Sqlite) under the
''' app path, named by DatabaseName, created from the schema EposDatabase.sql the first time it is
''' opened. Open reads a query's rows, Fields and the typed readers read the current row, AddNew/Edit,
''' SetFields and Update write it back. The table classes inherit it and name their table.
''' </summary>
Public Class cRecordset

    Public Class cDatabaseFile

        Public m_szFileName As String
        Public m_eType As eDatabase

    End Class

    ''' <summary>A program (a set of rows the till edits, sends and restores as one): what a table class offers through AddProgInfo.</summary>
    Public Class cProgInfo

        Public Property ProgramNo As cProgramItems.enumProgramOptions
        Public Property Description As String = String.Empty
        ''' <summary>The name of the form that edits the program's rows.</summary>
        Public Property SetupForm As String = String.Empty
        ''' <summary>A program listed under another table's entry (sent with it, not on its own).</summary>
        Public Property LinkedItem As Boolean
        ''' <summary>Its rows are picked one at a time by the table's OffsetField.</summary>
        Public Property HasOffsets As Boolean
        ''' <summary>The highest offset allowed, 0 for no limit.</summary>
        Public Property MaxEntrys As Long
        Public Property CanSend As Boolean
        Public Property CanDelete As Boolean
        Public Property CanAddTo As Boolean
        Public Property CanSendToStockNet As Boolean
        Public Property IsImageProgram As Boolean
        Public Property StockNetWhereClause As String = String.Empty
        ''' <summary>Picks the program's rows out of the table ("" for all).</summary>
        Public szWhereClause As String = String.Empty

    End Class

    Public Class cStockNetSendFileResult

        Public m_bIsContinue As Boolean
        Public m_szFileName As String
        Public m_szOffsetField As String

    End Class

    ''' <summary>The last error of a recordset, as GetLastError hands it out.</summary>
    Public Class cLastError

        Public Description As String = String.Empty

    End Class

    Public Enum eDatabase
        eSQLServer
        eSQLite
    End Enum

    Private Const CONFIG_FILE As String = "dbconfig.txt"
    Private Const DATABASE_EXTENSION As String = ".db"
    Private Const DEFAULT_DATABASE As String = "PosLink"

    Private Shared m_szAppPath As String = String.Empty
    Private Shared m_szDatabaseName As String = DEFAULT_DATABASE
    Private Shared m_bShowDatabaseSelection As Boolean
    Private Shared m_objConnection As Mono.Data.Sqlite.SqliteConnection
    Protected Shared ReadOnly m_objDbLock As New Object

    Protected m_szTableName As String = String.Empty
    Private m_szOrderBy As String = String.Empty
    Private m_szOpenTable As String = String.Empty
    Private m_bReadOnly As Boolean
    Private m_arrColumns As New List(Of String)
    Private m_colColumnIndex As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private m_arrRows As New List(Of Object())
    Private m_iRow As Integer
    Private m_colPending As Dictionary(Of String, Object)
    Private m_bAdding As Boolean
    Private m_objLastError As New cLastError

    Public Sub New()
    End Sub

    ''' <summary>A table class names its table here.</summary>
    Protected Sub New(ByVal szTableName As String)
        m_szTableName = szTableName
    End Sub

#Region " Database "

    ''' <summary>The folder the database and its config live in (ends with a separator).</summary>
    Public Shared Sub SetAppPath(ByVal szAppPath As String)
        m_szAppPath = szAppPath
    End Sub

    Private Shared ReadOnly Property AppPath() As String
        Get
            If String.IsNullOrEmpty(m_szAppPath) Then
                Return AppDomain.CurrentDomain.BaseDirectory
            End If
            Return m_szAppPath
        End Get
    End Property

    ''' <summary>The database in use, the name of its file under the app path without ".db".</summary>
    Public Shared Property DatabaseName() As String
        Get
            Return m_szDatabaseName
        End Get
        Set(ByVal value As String)
            m_szDatabaseName = value
        End Set
    End Property

    Public Shared ReadOnly Property DatabaseType() As eDatabase
        Get
            Return eDatabase.eSQLite
        End Get
    End Property

    Private Shared ReadOnly Property DatabaseFile() As String
        Get
            Return System.IO.Path.Combine(AppPath, m_szDatabaseName & DATABASE_EXTENSION)
        End Get
    End Property

    ''' <summary>Reads dbconfig.txt under the app path: "DatabaseName=..." and "ShowDatabaseSelection=1" lines.</summary>
    Public Shared Sub LoadConfig()
        Dim szFile As String = System.IO.Path.Combine(AppPath, CONFIG_FILE)
        If Not System.IO.File.Exists(szFile) Then Return
        For Each szLine As String In System.IO.File.ReadAllLines(szFile)
            Dim iPos As Integer = szLine.IndexOf("="c)
            If iPos < 1 Then Continue For
            Dim szValue As String = szLine.Substring(iPos + 1).Trim()
            Select Case szLine.Substring(0, iPos).Trim().ToUpperInvariant()
                Case "DATABASENAME"
                    If szValue.Length > 0 Then m_szDatabaseName = szValue
                Case "SHOWDATABASESELECTION"
                    m_bShowDatabaseSelection = (szValue = "1" OrElse szValue.Equals("True", StringComparison.OrdinalIgnoreCase))
            End Select
        Next
    End Sub

    ''' <summary>The open connection to the database file, creating the file from the schema when it is missing.</summary>
    Protected Shared Function Connection() As Mono.Data.Sqlite.SqliteConnection
        SyncLock m_objDbLock
            If m_objConnection Is Nothing Then
                Dim szFile As String = DatabaseFile
                Dim bNew As Boolean = Not System.IO.File.Exists(szFile)
                Dim szFolder As String = System.IO.Path.GetDirectoryName(szFile)
                If szFolder.Length > 0 AndAlso Not System.IO.Directory.Exists(szFolder) Then System.IO.Directory.CreateDirectory(szFolder)
                Dim objConn As Mono.Data.Sqlite.SqliteConnection = OpenFile(szFile)
                RunSql(objConn, "PRAGMA journal_mode=WAL")
                If bNew Then
                    Try
                        For Each objTable As KeyValuePair(Of String, String) In Schema()
                            RunSql(objConn, objTable.Value)
                        Next
                    Catch
                        objConn.Close()
                        System.IO.File.Delete(szFile)
                        Throw
                    End Try
                End If
                m_objConnection = objConn
            End If
            Return m_objConnection
        End SyncLock
    End Function

    ''' <summary>
    ''' An open connection to the SQLite file szFile (a path written with "\" works on Unix too: SQLite opens it itself),
    ''' in WAL mode: the provider's open otherwise sets the journal mode to Delete, which waits for every other
    ''' program's connection to the file (the till's comms service beside it) to close.
    ''' </summary>
    Protected Shared Function OpenFile(ByVal szFile As String) As Mono.Data.Sqlite.SqliteConnection
        If System.IO.Path.DirectorySeparatorChar = "/"c Then szFile = szFile.Replace("\"c, "/"c)
        Dim objConn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & szFile & ";Version=3;Default Timeout=30;Journal Mode=WAL")
        objConn.Open()
        Return objConn
    End Function

    ''' <summary>The connection this recordset reads and writes through (the till's database; cStockLinkRecordSet's is its own file).</summary>
    Protected Overridable Function GetConnection() As Mono.Data.Sqlite.SqliteConnection
        Return Connection()
    End Function

    Private Shared m_colSchema As Dictionary(Of String, String)

    ''' <summary>
    ''' The CREATE TABLE statement of each table in EposDatabase.sql (embedded), by table name. The file holds
    ''' one "CREATE TABLE Name (" block a table, one column a line, each line ending with a comma; the
    ''' comma before the closing ");" is dropped here, "--" lines are left out, and a number, flag or text column
    ''' that names no default gets 0 or "" (so a row added without it reads as 0, False or "", never null).
    ''' </summary>
    Protected Shared Function Schema() As Dictionary(Of String, String)
        SyncLock m_objDbLock
            If m_colSchema Is Nothing Then
                Dim colSchema As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim szText As String
                Using objStream As System.IO.Stream = GetType(cRecordset).Assembly.GetManifestResourceStream("EposDatabase.sql")
                    Using objReader As New System.IO.StreamReader(objStream)
                        szText = objReader.ReadToEnd()
                    End Using
                End Using
                Dim objBlock As New System.Text.RegularExpressions.Regex("CREATE\s+TABLE\s+(\w+)\s*\((.*?)\)\s*;", System.Text.RegularExpressions.RegexOptions.Singleline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                For Each objMatch As System.Text.RegularExpressions.Match In objBlock.Matches(szText)
                    Dim arrColumns As New List(Of String)
                    For Each szLine As String In objMatch.Groups(2).Value.Split(ControlChars.Lf)
                        Dim szDef As String = szLine.Trim().TrimEnd(","c).Trim()
                        If szDef.Length > 0 AndAlso Not szDef.StartsWith("--") Then arrColumns.Add("    " & WithDefault(szDef))
                    Next
                    colSchema(objMatch.Groups(1).Value) = "CREATE TABLE IF NOT EXISTS " & objMatch.Groups(1).Value & " (" & vbLf & String.Join("," & vbLf, arrColumns) & vbLf & ")"
                Next
                m_colSchema = colSchema
            End If
            Return m_colSchema
        End SyncLock
    End Function

    ''' <summary>A column definition with the default its kind reads as when a row leaves it unset (0, False or ""), unless it names one.</summary>
    Private Shared Function WithDefault(ByVal szDef As String) As String
        Dim arrWords() As String = szDef.ToUpperInvariant().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        If arrWords.Length < 2 OrElse szDef.ToUpperInvariant().Contains("DEFAULT") OrElse szDef.ToUpperInvariant().Contains("PRIMARY KEY") Then Return szDef
        Select Case arrWords(1)
            Case "INTEGER", "INT", "DOUBLE", "FLOAT", "NUMERIC", "BIT", "BOOLEAN"
                Return szDef & " DEFAULT 0"
            Case "TEXT"
                Return szDef & " DEFAULT ''"
        End Select
        Return szDef
    End Function

    Private Shared Function RunSql(ByVal objConn As Mono.Data.Sqlite.SqliteConnection, ByVal szSql As String, ByVal ParamArray arrValues() As Object) As Integer
        Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(objConn, szSql, arrValues)
            Return objCmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>A command on szSql whose "@p0", "@p1" ... take arrValues in turn.</summary>
    Private Shared Function MakeCommand(ByVal objConn As Mono.Data.Sqlite.SqliteConnection, ByVal szSql As String, ByVal arrValues() As Object) As Mono.Data.Sqlite.SqliteCommand
        Dim objCmd As New Mono.Data.Sqlite.SqliteCommand(szSql, objConn)
        For iLoop As Integer = 0 To arrValues.Length - 1
            objCmd.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter("@p" & iLoop, ToDbValue(arrValues(iLoop))))
        Next
        Return objCmd
    End Function

    ''' <summary>A value as the database keeps it: dates as "yyyy-MM-dd HH:mm:ss", booleans as 1/0, enums as numbers.</summary>
    Private Shared Function ToDbValue(ByVal objValue As Object) As Object
        If objValue Is Nothing Then Return DBNull.Value
        If TypeOf objValue Is Date Then Return DateToText(CDate(objValue))
        If TypeOf objValue Is Boolean Then Return If(CBool(objValue), 1, 0)
        If TypeOf objValue Is [Enum] Then Return Convert.ToInt64(objValue)
        If TypeOf objValue Is Decimal Then Return Convert.ToDouble(objValue)
        If TypeOf objValue Is Char Then Return objValue.ToString()
        Return objValue
    End Function

    Private Shared Function DateToText(ByVal dtValue As Date) As String
        If dtValue.Millisecond = 0 Then Return dtValue.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Return dtValue.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Writes the database name to dbconfig.txt under szAppPath, where LoadConfig reads it.</summary>
    Public Shared Sub UpdateDatabaseConfig(ByVal szAppPath As String)
        System.IO.File.WriteAllText(System.IO.Path.Combine(szAppPath, CONFIG_FILE), "DatabaseName=" & m_szDatabaseName & vbCrLf & "ShowDatabaseSelection=" & If(m_bShowDatabaseSelection, "1", "0") & vbCrLf)
    End Sub

    ''' <summary>Deletes dbconfig.txt: the till goes back to the default database.</summary>
    Public Shared Sub DeleteConfig()
        Dim szFile As String = System.IO.Path.Combine(AppPath, CONFIG_FILE)
        If System.IO.File.Exists(szFile) Then System.IO.File.Delete(szFile)
        m_szDatabaseName = DEFAULT_DATABASE
        m_bShowDatabaseSelection = False
    End Sub

    ''' <summary>Whether start-up asks which database to use ("ShowDatabaseSelection=1" in dbconfig.txt).</summary>
    Public Shared ReadOnly Property ShowDatabaseSelection() As Boolean
        Get
            Return m_bShowDatabaseSelection
        End Get
    End Property

    ''' <summary>Closes the database; the next use opens DatabaseName again. bLog notes it in the log under szAppPath.</summary>
    Public Shared Sub CloseDatabase(ByVal bLog As Boolean, ByVal szAppPath As String)
        SyncLock m_objDbLock
            If m_objConnection IsNot Nothing Then
                m_objConnection.Close()
                m_objConnection = Nothing
                If bLog Then cLog.Log(szAppPath, cLog.eLogType.GlobalError, "Database closed: " & m_szDatabaseName)
            End If
            m_arrTables = Nothing
        End SyncLock
    End Sub

    ''' <summary>The databases under the app path (their file names without ".db").</summary>
    Public Function ListDatabases() As ArrayList
        Dim arrNames As New ArrayList
        For Each szFile As String In System.IO.Directory.GetFiles(AppPath, "*" & DATABASE_EXTENSION)
            arrNames.Add(System.IO.Path.GetFileNameWithoutExtension(szFile))
        Next
        arrNames.Sort()
        Return arrNames
    End Function

    ''' <summary>Deletes the database szName (closing it first when it is the one in use).</summary>
    Public Function DropDatabase(ByVal szName As String) As Boolean
        Try
            If szName.Equals(m_szDatabaseName, StringComparison.OrdinalIgnoreCase) Then CloseDatabase(False, AppPath)
            Dim szFile As String = System.IO.Path.Combine(AppPath, szName & DATABASE_EXTENSION)
            If Not System.IO.File.Exists(szFile) Then
                SetError("No database " & szName)
                Return False
            End If
            System.IO.File.Delete(szFile)
            For Each szExtra As String In New String() {"-wal", "-shm", "-journal"}
                If System.IO.File.Exists(szFile & szExtra) Then System.IO.File.Delete(szFile & szExtra)
            Next
            Return True
        Catch ex As Exception
            SetError(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>The file that holds the program version the tables were last checked for.</summary>
    Public Shared Function LastVerisonFile(ByVal szAppPath As String) As String
        Return System.IO.Path.Combine(szAppPath, m_szDatabaseName & ".version")
    End Function

    ''' <summary>Empties the write-ahead log into the database file.</summary>
    Public Function ShrinkLog() As Boolean
        Return Execute("PRAGMA wal_checkpoint(TRUNCATE)")
    End Function

    ''' <summary>Rebuilds the database file without its free pages.</summary>
    Public Function ShrinkDatabase() As Boolean
        Return Execute("VACUUM")
    End Function

    ''' <summary>Rebuilds every index of the database.</summary>
    Public Function RebuildIndexes() As Boolean
        Return Execute("REINDEX")
    End Function

    ''' <summary>Rebuilds the indexes of this recordset's table.</summary>
    Public Function RebuildIndex() As Boolean
        Return Execute("REINDEX " & WriteTable)
    End Function

    ''' <summary>Checks the database file; False, with SQLite's findings as the error, when it is damaged.</summary>
    Public Function CheckDB() As Boolean
        Dim objValue As Object = Scalar("PRAGMA integrity_check")
        If objValue Is Nothing Then Return False
        If Not CStr(objValue).Equals("ok", StringComparison.OrdinalIgnoreCase) Then
            SetError(CStr(objValue))
            Return False
        End If
        Return True
    End Function

    ''' <summary>Repairs a damaged database as far as SQLite can (indexes rebuilt, file rewritten); True when it then checks clean.</summary>
    Public Function FixSuspect() As Boolean
        If CheckDB() Then Return True
        RebuildIndexes()
        ShrinkDatabase()
        Return CheckDB()
    End Function

#End Region

#Region " Reading "

    ''' <summary>The table this recordset writes to: its own, else the one the last Open read.</summary>
    Public ReadOnly Property TableName() As String
        Get
            Return m_szTableName
        End Get
    End Property

    Private ReadOnly Property WriteTable() As String
        Get
            If m_szTableName.Length > 0 Then Return m_szTableName
            Return m_szOpenTable
        End Get
    End Property

    ''' <summary>The ORDER BY that Find uses.</summary>
    Public Property OrderBy() As String
        Get
            Return m_szOrderBy
        End Get
        Set(ByVal value As String)
            m_szOrderBy = If(value, String.Empty)
        End Set
    End Property

    ''' <summary>Runs a query and holds its rows, the first one current. False, with the error kept, when it fails.</summary>
    Public Function Open(ByVal szSql As String, Optional ByVal bReadOnly As Boolean = False) As Boolean
        Return Query(szSql, bReadOnly)
    End Function

    ''' <summary>Open with values for the "@p0", "@p1" ... of szSql.</summary>
    Public Function Open(ByVal szSql As String, ByVal bReadOnly As Boolean, ByVal ParamArray arrValues() As Object) As Boolean
        Return Query(szSql, bReadOnly, arrValues)
    End Function

    ''' <summary>Open with values for the "@p0", "@p1" ... of szSql.</summary>
    Protected Function Query(ByVal szSql As String, ByVal bReadOnly As Boolean, ByVal ParamArray arrValues() As Object) As Boolean
        Close()
        SetError(String.Empty)
        m_bReadOnly = bReadOnly
        Dim objFrom As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(szSql, "\bFROM\s+\[?(\w+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        m_szOpenTable = If(objFrom.Success, objFrom.Groups(1).Value, String.Empty)
        Try
            SyncLock m_objDbLock
                Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(GetConnection(), szSql, arrValues)
                    Using objReader As Mono.Data.Sqlite.SqliteDataReader = objCmd.ExecuteReader()
                        Dim arrIndex(objReader.FieldCount - 1) As Integer
                        For iCol As Integer = 0 To objReader.FieldCount - 1
                            arrIndex(iCol) = ColumnIndex(objReader.GetName(iCol), True)
                        Next
                        Do While objReader.Read()
                            Dim arrRow(m_arrColumns.Count - 1) As Object
                            For iCol As Integer = 0 To objReader.FieldCount - 1
                                arrRow(arrIndex(iCol)) = ReadValue(objReader, iCol)
                            Next
                            m_arrRows.Add(arrRow)
                        Loop
                    End Using
                End Using
            End SyncLock
            Return True
        Catch ex As Exception
            SetError(ex.Message)
            Return False
        End Try
    End Function

    Private Shared Function ReadValue(ByVal objReader As Mono.Data.Sqlite.SqliteDataReader, ByVal iCol As Integer) As Object
        Try
            Return objReader.GetValue(iCol)
        Catch ex As FormatException
            ' A value the column's declared type can't read (text in a date column) comes back as text.
            Return objReader.GetString(iCol)
        End Try
    End Function

    Private Function ColumnIndex(ByVal szName As String, ByVal bAdd As Boolean) As Integer
        Dim iIndex As Integer
        If m_colColumnIndex.TryGetValue(szName, iIndex) Then Return iIndex
        If Not bAdd Then Return -1
        m_arrColumns.Add(szName)
        m_colColumnIndex(szName) = m_arrColumns.Count - 1
        Return m_arrColumns.Count - 1
    End Function

    ''' <summary>Opens every row of the table that matches szWhere (all when empty), in OrderBy's order; True when one is found.</summary>
    Public Function Find(Optional ByVal szWhere As String = "", Optional ByVal bReadOnly As Boolean = False) As Boolean
        Dim szSql As String = "SELECT * FROM " & m_szTableName
        If Not String.IsNullOrEmpty(szWhere) Then szSql &= " WHERE " & szWhere
        If m_szOrderBy.Length > 0 Then szSql &= " ORDER BY " & m_szOrderBy
        Return Open(szSql, bReadOnly) AndAlso Not EOF
    End Function

    Public ReadOnly Property EOF() As Boolean
        Get
            Return m_iRow >= m_arrRows.Count
        End Get
    End Property

    Public Sub MoveNext()
        If m_iRow < m_arrRows.Count Then m_iRow += 1
        m_colPending = Nothing
        m_bAdding = False
    End Sub

    ''' <summary>How many rows the last Open read.</summary>
    Public ReadOnly Property RecordCount() As Long
        Get
            Return m_arrRows.Count
        End Get
    End Property

    ''' <summary>
    ''' A column of the current row (with any value set since AddNew/Edit); setting it is SetFields.
    ''' With no current row (none found, or past the last), or for a column not set on a row being added, it is Nothing,
    ''' which reads as 0 or empty.
    ''' </summary>
    Public Property Fields(ByVal szField As String) As Object
        Get
            Dim objValue As Object = Nothing
            If m_colPending IsNot Nothing AndAlso m_colPending.TryGetValue(szField, objValue) Then
                Return If(objValue, DBNull.Value)
            End If
            If m_bAdding Then Return Nothing
            Dim iCol As Integer = ColumnIndex(szField, False)
            If iCol < 0 Then
                SetError("No column " & szField)
                Return DBNull.Value
            End If
            If m_iRow >= m_arrRows.Count Then Return Nothing
            Dim arrRow() As Object = m_arrRows(m_iRow)
            If iCol >= arrRow.Length OrElse arrRow(iCol) Is Nothing Then Return DBNull.Value
            Return arrRow(iCol)
        End Get
        Set(ByVal value As Object)
            SetFields(szField, value)
        End Set
    End Property

    ''' <summary>A column's value, or objDefault when it is null or missing.</summary>
    Public Function GetField(ByVal szField As String, ByVal objDefault As Object) As Object
        Dim objValue As Object = Fields(szField)
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return objDefault
        Return objValue
    End Function

    Public Function StringValue(ByVal szField As String) As String
        Dim objValue As Object = Fields(szField)
        If IsDBNull(objValue) Then Return String.Empty
        If TypeOf objValue Is Date Then Return DateToText(CDate(objValue))
        Return Convert.ToString(objValue, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function LongValue(ByVal szField As String) As Long
        Dim objValue As Object = Fields(szField)
        If TypeOf objValue Is Long OrElse TypeOf objValue Is Integer OrElse TypeOf objValue Is Short OrElse TypeOf objValue Is Byte Then
            Return Convert.ToInt64(objValue)
        End If
        Return CLng(Math.Round(DoubleValue(szField)))
    End Function

    Public Function IntValue(ByVal szField As String) As Integer
        Return CInt(LongValue(szField))
    End Function

    Public Function DoubleValue(ByVal szField As String) As Double
        Dim objValue As Object = Fields(szField)
        If IsDBNull(objValue) Then Return 0
        If TypeOf objValue Is Boolean Then Return If(CBool(objValue), 1, 0)
        If TypeOf objValue Is String Then
            Dim dValue As Double
            Double.TryParse(CStr(objValue), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, dValue)
            Return dValue
        End If
        Try
            Return Convert.ToDouble(objValue, Globalization.CultureInfo.InvariantCulture)
        Catch ex As InvalidCastException
            Return 0
        End Try
    End Function

    Public Function BoolValue(ByVal szField As String) As Boolean
        Dim objValue As Object = Fields(szField)
        If TypeOf objValue Is Boolean Then Return CBool(objValue)
        If TypeOf objValue Is String Then
            Dim szValue As String = CStr(objValue).Trim()
            If szValue.Equals("True", StringComparison.OrdinalIgnoreCase) Then Return True
        End If
        Return DoubleValue(szField) <> 0
    End Function

    Public Function DateValue(ByVal szField As String) As Date
        Dim objValue As Object = Fields(szField)
        If TypeOf objValue Is Date Then Return CDate(objValue)
        Dim dtValue As Date
        If TypeOf objValue Is String Then
            Date.TryParse(CStr(objValue), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtValue)
        End If
        Return dtValue
    End Function

    ''' <summary>Counts the table's rows that match szWhere (all when empty); -1 when the count fails.</summary>
    Public Function GetRecordCount(ByVal szWhere As String) As Long
        Dim objValue As Object = Scalar("SELECT COUNT(*) FROM " & WriteTable & WhereClause(szWhere))
        If objValue Is Nothing Then Return -1
        Return Convert.ToInt64(objValue)
    End Function

    ''' <summary>The highest value of szField in the rows that match szWhere, 0 when there is none.</summary>
    Public Function MaxNo(ByVal szField As String, Optional ByVal szWhere As String = "") As Long
        Dim objValue As Object = Scalar("SELECT MAX(" & szField & ") FROM " & WriteTable & WhereClause(szWhere))
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return 0
        Return Convert.ToInt64(objValue)
    End Function

    ''' <summary>The number after the highest value of szField in the rows that match szWhere.</summary>
    Public Function NextNo(ByVal szField As String, ByVal szWhere As String) As Long
        Return MaxNo(szField, szWhere) + 1
    End Function

    Private Shared Function WhereClause(ByVal szWhere As String) As String
        If String.IsNullOrEmpty(szWhere) Then Return String.Empty
        Return " WHERE " & szWhere
    End Function

    Private Function Scalar(ByVal szSql As String) As Object
        SetError(String.Empty)
        Try
            SyncLock m_objDbLock
                Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(GetConnection(), szSql, New Object() {})
                    Return objCmd.ExecuteScalar()
                End Using
            End SyncLock
        Catch ex As Exception
            SetError(ex.Message)
            Return Nothing
        End Try
    End Function

#End Region

#Region " Writing "

    ''' <summary>Starts a new row; SetFields fills it and Update inserts it.</summary>
    Public Sub AddNew()
        m_colPending = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        m_bAdding = True
    End Sub

    ''' <summary>Starts changing the current row; SetFields changes it and Update writes it.</summary>
    Public Sub Edit()
        m_colPending = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        m_bAdding = False
    End Sub

    ''' <summary>Sets a column of the row being added or changed (a row not yet in Edit goes into it).</summary>
    Public Sub SetFields(ByVal szField As String, ByVal objValue As Object)
        If m_colPending Is Nothing Then Edit()
        m_colPending(szField) = objValue
    End Sub

    ''' <summary>True when the row being added, or a value set since Edit, differs from what the current row holds.</summary>
    Public Function DataHasChanged() As Boolean
        If m_bAdding Then Return True
        If m_colPending Is Nothing Then Return False
        For Each objValue As KeyValuePair(Of String, Object) In m_colPending
            Dim iCol As Integer = ColumnIndex(objValue.Key, False)
            If iCol < 0 OrElse m_iRow >= m_arrRows.Count Then Return True
            Dim arrRow() As Object = m_arrRows(m_iRow)
            Dim objStored As Object = If(iCol < arrRow.Length, arrRow(iCol), Nothing)
            If Not Convert.ToString(ToDbValue(objValue.Value), Globalization.CultureInfo.InvariantCulture).Equals(Convert.ToString(ToDbValue(objStored), Globalization.CultureInfo.InvariantCulture)) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Writes the row being added or changed to the table; the row stays current.</summary>
    Public Function Update() As Boolean
        SetError(String.Empty)
        If m_colPending Is Nothing Then Return True
        If m_bReadOnly Then
            SetError("The recordset is read-only")
            Return False
        End If
        Dim szTable As String = WriteTable
        Dim arrNames As New List(Of String)(m_colPending.Keys)
        Dim arrValues As New List(Of Object)
        For Each szName As String In arrNames
            arrValues.Add(m_colPending(szName))
        Next
        Try
            SyncLock m_objDbLock
                Dim objConn As Mono.Data.Sqlite.SqliteConnection = GetConnection()
                If m_bAdding Then
                    Dim arrParams As New List(Of String)
                    For iLoop As Integer = 0 To arrNames.Count - 1
                        arrParams.Add("@p" & iLoop)
                    Next
                    If arrNames.Count = 0 Then
                        RunSql(objConn, "INSERT INTO " & szTable & " DEFAULT VALUES")
                    Else
                        RunSql(objConn, "INSERT INTO " & szTable & " (" & String.Join(",", arrNames) & ") VALUES (" & String.Join(",", arrParams) & ")", arrValues.ToArray())
                    End If
                    ReadInsertedRow(objConn, szTable)
                ElseIf m_iRow < m_arrRows.Count AndAlso arrNames.Count > 0 Then
                    Dim arrSet As New List(Of String)
                    For iLoop As Integer = 0 To arrNames.Count - 1
                        arrSet.Add(arrNames(iLoop) & "=@p" & iLoop)
                    Next
                    Dim szKey As String = RowCriteria(objConn, szTable, arrValues)
                    RunSql(objConn, "UPDATE " & szTable & " SET " & String.Join(",", arrSet) & " WHERE " & szKey, arrValues.ToArray())
                    For iLoop As Integer = 0 To arrNames.Count - 1
                        SetRowValue(m_iRow, arrNames(iLoop), ToDbValue(m_colPending(arrNames(iLoop))))
                    Next
                End If
            End SyncLock
            TableWritten(szTable)
            m_colPending = Nothing
            m_bAdding = False
            Return True
        Catch ex As Exception
            SetError(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Reads back the row just inserted (with the ID the table gave it) and makes it current.</summary>
    Private Sub ReadInsertedRow(ByVal objConn As Mono.Data.Sqlite.SqliteConnection, ByVal szTable As String)
        Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(objConn, "SELECT * FROM " & szTable & " WHERE rowid=last_insert_rowid()", New Object() {})
            Using objReader As Mono.Data.Sqlite.SqliteDataReader = objCmd.ExecuteReader()
                If objReader.Read() Then
                    m_arrRows.Add(New Object() {})
                    m_iRow = m_arrRows.Count - 1
                    For iCol As Integer = 0 To objReader.FieldCount - 1
                        SetRowValue(m_iRow, objReader.GetName(iCol), ReadValue(objReader, iCol))
                    Next
                End If
            End Using
        End Using
    End Sub

    Private Sub SetRowValue(ByVal iRow As Integer, ByVal szName As String, ByVal objValue As Object)
        Dim iCol As Integer = ColumnIndex(szName, True)
        Dim arrRow() As Object = m_arrRows(iRow)
        If iCol >= arrRow.Length Then
            ReDim Preserve arrRow(m_arrColumns.Count - 1)
            m_arrRows(iRow) = arrRow
        End If
        arrRow(iCol) = objValue
    End Sub

    ''' <summary>
    ''' The WHERE that picks the current row out of its table: its primary key when the row holds it,
    ''' else every column read; the values are added to arrValues as parameters.
    ''' </summary>
    Private Function RowCriteria(ByVal objConn As Mono.Data.Sqlite.SqliteConnection, ByVal szTable As String, ByVal arrValues As List(Of Object)) As String
        Dim arrKey As New List(Of String)
        Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(objConn, "PRAGMA table_info(" & szTable & ")", New Object() {})
            Using objReader As Mono.Data.Sqlite.SqliteDataReader = objCmd.ExecuteReader()
                Do While objReader.Read()
                    If Convert.ToInt64(objReader("pk")) > 0 Then arrKey.Add(CStr(objReader("name")))
                Loop
            End Using
        End Using
        For Each szKey As String In arrKey
            If ColumnIndex(szKey, False) < 0 Then
                arrKey = New List(Of String)(m_arrColumns)
                Exit For
            End If
        Next
        If arrKey.Count = 0 Then arrKey = New List(Of String)(m_arrColumns)
        Dim arrCriteria As New List(Of String)
        Dim arrRow() As Object = m_arrRows(m_iRow)
        For Each szKey As String In arrKey
            Dim iCol As Integer = ColumnIndex(szKey, False)
            arrCriteria.Add(szKey & " IS @p" & arrValues.Count)
            arrValues.Add(If(iCol < arrRow.Length, arrRow(iCol), Nothing))
        Next
        Return String.Join(" AND ", arrCriteria)
    End Function

    ''' <summary>Deletes the table's rows that match szWhere (all when empty).</summary>
    Public Function DeleteALL(Optional ByVal szWhere As String = "") As Boolean
        Return DeleteALL(szWhere, New Object() {})
    End Function

    ''' <summary>DeleteALL with values for the "@p0", "@p1" ... of szWhere.</summary>
    Public Function DeleteALL(ByVal szWhere As String, ByVal ParamArray arrValues() As Object) As Boolean
        Dim bOK As Boolean = Execute("DELETE FROM " & WriteTable & WhereClause(szWhere), False, arrValues)
        TableWritten(WriteTable)
        Return bOK
    End Function

    Private Shared ReadOnly m_colTableWrites As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>How many times rows of the table have been written (Update, DeleteALL): a table cache reads its rows again when this moves on.</summary>
    Public Shared Function TableWrites(ByVal szTable As String) As Long
        Dim lWrites As Long
        SyncLock m_colTableWrites
            m_colTableWrites.TryGetValue(szTable, lWrites)
        End SyncLock
        Return lWrites
    End Function

    Private Shared Sub TableWritten(ByVal szTable As String)
        SyncLock m_colTableWrites
            m_colTableWrites(szTable) = TableWrites(szTable) + 1
        End SyncLock
    End Sub

    ''' <summary>Runs SQL that returns no rows; False, with the error kept (and logged when bLogError), when it fails.</summary>
    Public Function Execute(ByVal szSql As String, Optional ByVal bLogError As Boolean = False) As Boolean
        Return Execute(szSql, bLogError, New Object() {})
    End Function

    ''' <summary>Execute with values for the "@p0", "@p1" ... of szSql.</summary>
    Public Function Execute(ByVal szSql As String, ByVal bLogError As Boolean, ByVal ParamArray arrValues() As Object) As Boolean
        SetError(String.Empty)
        Try
            SyncLock m_objDbLock
                Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(GetConnection(), szSql, arrValues)
                    objCmd.ExecuteNonQuery()
                End Using
            End SyncLock
            Return True
        Catch ex As Exception
            SetError(ex.Message)
            If bLogError Then cLog.Log(AppPath, cLog.eLogType.GlobalError, "Execute failed: " & szSql & " " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Drops the rows read and any change not yet written.</summary>
    Public Sub Close()
        m_arrRows.Clear()
        m_arrColumns.Clear()
        m_colColumnIndex.Clear()
        m_iRow = 0
        m_colPending = Nothing
        m_bAdding = False
    End Sub

#End Region

#Region " Tables "

    Public Enum eCreateTableResult
        eTableError
        eTableCreated
        eTableExists
    End Enum

    Private Shared m_arrTables As ArrayList

    ''' <summary>Forgets the list of tables read, so the next check reads it again from the database.</summary>
    Public Sub ResetFirstTime()
        SyncLock m_objDbLock
            m_arrTables = Nothing
        End SyncLock
    End Sub

    ''' <summary>Reads the names of the tables the database holds (kept for CreateTable and OpenTables).</summary>
    Public Function GetTablesList() As ArrayList
        Dim arrTables As New ArrayList
        Try
            SyncLock m_objDbLock
                Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(GetConnection(), "SELECT name FROM sqlite_master WHERE type='table' ORDER BY name", New Object() {})
                    Using objReader As Mono.Data.Sqlite.SqliteDataReader = objCmd.ExecuteReader()
                        Do While objReader.Read()
                            arrTables.Add(objReader.GetString(0))
                        Loop
                    End Using
                End Using
                m_arrTables = arrTables
            End SyncLock
        Catch ex As Exception
            SetError(ex.Message)
        End Try
        Return arrTables
    End Function

    ''' <summary>The tables of the open database, as GetTablesList last read them.</summary>
    Public Function OpenTables() As ArrayList
        Dim arrTables As ArrayList = m_arrTables
        If arrTables Is Nothing Then arrTables = GetTablesList()
        Return arrTables
    End Function

    Private Function TableExists(ByVal szTable As String) As Boolean
        For Each szName As String In OpenTables()
            If szName.Equals(szTable, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Creates this recordset's table from the schema when the database lacks it.</summary>
    Public Function CreateTable() As eCreateTableResult
        SetError(String.Empty)
        If TableExists(m_szTableName) Then Return eCreateTableResult.eTableExists
        Dim szCreate As String = Nothing
        If Not Schema().TryGetValue(m_szTableName, szCreate) Then
            SetError("The schema has no table " & m_szTableName)
            Return eCreateTableResult.eTableError
        End If
        If Not Execute(szCreate, True) Then Return eCreateTableResult.eTableError
        SyncLock m_objDbLock
            If m_arrTables IsNot Nothing Then m_arrTables.Add(m_szTableName)
        End SyncLock
        Return eCreateTableResult.eTableCreated
    End Function

    ''' <summary>The column definitions ("Name TYPE ...") the schema gives a table, by column name.</summary>
    Private Shared Function SchemaColumns(ByVal szTable As String) As Dictionary(Of String, String)
        Dim colColumns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim szCreate As String = Nothing
        If Not Schema().TryGetValue(szTable, szCreate) Then Return colColumns
        Dim szBody As String = szCreate.Substring(szCreate.IndexOf("("c) + 1)
        szBody = szBody.Substring(0, szBody.LastIndexOf(")"c))
        For Each szLine As String In szBody.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
            Dim szDef As String = szLine.Trim().TrimEnd(","c).Trim()
            If szDef.Length = 0 OrElse szDef.StartsWith("--") Then Continue For
            Dim szName As String = szDef.Split(" "c)(0)
            If Not System.Text.RegularExpressions.Regex.IsMatch(szName, "^(PRIMARY|UNIQUE|CONSTRAINT|FOREIGN|CHECK)$", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                colColumns(szName) = szDef
            End If
        Next
        Return colColumns
    End Function

    ''' <summary>The columns the table holds in the database.</summary>
    Private Function TableColumns(ByVal szTable As String) As List(Of String)
        Dim arrColumns As New List(Of String)
        SyncLock m_objDbLock
            Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(GetConnection(), "PRAGMA table_info(" & szTable & ")", New Object() {})
                Using objReader As Mono.Data.Sqlite.SqliteDataReader = objCmd.ExecuteReader()
                    Do While objReader.Read()
                        arrColumns.Add(CStr(objReader("name")))
                    Loop
                End Using
            End Using
        End SyncLock
        Return arrColumns
    End Function

    ''' <summary>Adds to the table the columns the schema gives it and it lacks, showing each on objLabel.</summary>
    Public Function CheckColumns(ByVal objLabel As Label) As Boolean
        Try
            Dim arrHave As List(Of String) = TableColumns(m_szTableName)
            Dim szFailed As String = String.Empty
            For Each objColumn As KeyValuePair(Of String, String) In SchemaColumns(m_szTableName)
                If arrHave.Exists(Function(szName) szName.Equals(objColumn.Key, StringComparison.OrdinalIgnoreCase)) Then Continue For
                ShowText(objLabel, m_szTableName & ": " & objColumn.Key)
                If Not Execute("ALTER TABLE " & m_szTableName & " ADD COLUMN " & objColumn.Value.Replace("PRIMARY KEY", String.Empty).Replace("AUTOINCREMENT", String.Empty), True) Then
                    szFailed = m_objLastError.Description
                End If
            Next
            SetError(szFailed)
            Return szFailed.Length = 0
        Catch ex As Exception
            SetError(ex.Message)
            Return False
        End Try
    End Function

    Private Shared Sub ShowText(ByVal objLabel As Control, ByVal szText As String)
        If objLabel Is Nothing Then Return
        If objLabel.InvokeRequired Then
            objLabel.BeginInvoke(New Action(Of Control, String)(AddressOf ShowText), objLabel, szText)
        Else
            objLabel.Text = szText
            objLabel.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the table from the schema and copies its rows back (the columns both have); first, when
    ''' bExport, writes the rows to szExportFile as a dump. Progress shows on objLabel.
    ''' </summary>
    Public Function ExportAndRedump(ByVal objLabel As Label, ByVal bExport As Boolean, ByVal szExportFile As String) As Boolean
        Try
            ShowText(objLabel, m_szTableName)
            If bExport Then
                Dim szFolder As String = System.IO.Path.GetDirectoryName(szExportFile)
                If szFolder.Length > 0 AndAlso Not System.IO.Directory.Exists(szFolder) Then System.IO.Directory.CreateDirectory(szFolder)
                Using objStream As New System.IO.FileStream(szExportFile, System.IO.FileMode.Create)
                    If Not WriteDump(objStream, String.Empty) Then Return False
                End Using
            End If
            Dim szCreate As String = Nothing
            If Not Schema().TryGetValue(m_szTableName, szCreate) Then
                SetError("The schema has no table " & m_szTableName)
                Return False
            End If
            Dim szTemp As String = m_szTableName & "_Redump"
            Dim colNew As Dictionary(Of String, String) = SchemaColumns(m_szTableName)
            Dim szColumns As String = String.Join(",", TableColumns(m_szTableName).FindAll(Function(szName) colNew.ContainsKey(szName)))
            SyncLock m_objDbLock
                Dim objConn As Mono.Data.Sqlite.SqliteConnection = GetConnection()
                Using objTrans As Mono.Data.Sqlite.SqliteTransaction = CType(objConn.BeginTransaction(), Mono.Data.Sqlite.SqliteTransaction)
                    RunSql(objConn, "DROP TABLE IF EXISTS " & szTemp)
                    RunSql(objConn, "CREATE TABLE " & szTemp & szCreate.Substring(szCreate.IndexOf(" (")))
                    If szColumns.Length > 0 Then RunSql(objConn, "INSERT INTO " & szTemp & " (" & szColumns & ") SELECT " & szColumns & " FROM " & m_szTableName)
                    RunSql(objConn, "DROP TABLE " & m_szTableName)
                    RunSql(objConn, "ALTER TABLE " & szTemp & " RENAME TO " & m_szTableName)
                    objTrans.Commit()
                End Using
            End SyncLock
            Return True
        Catch ex As Exception
            SetError(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Checks one table of the database; when SQLite finds faults its indexes are rebuilt. True when it then checks clean.</summary>
    Public Function ExecuteFixTable(ByVal szTable As String) As Boolean
        For iTry As Integer = 1 To 2
            Dim objValue As Object = Scalar("PRAGMA integrity_check(" & szTable & ")")
            If objValue IsNot Nothing AndAlso CStr(objValue).Equals("ok", StringComparison.OrdinalIgnoreCase) Then Return True
            If objValue IsNot Nothing Then SetError(CStr(objValue))
            If iTry = 1 Then Execute("REINDEX " & szTable)
        Next
        Return False
    End Function

    ''' <summary>The last error's description (as GetLastError).</summary>
    Public ReadOnly Property ErrorDescription() As String
        Get
            Return m_objLastError.Description
        End Get
    End Property

    ''' <summary>A table that keeps its rows in memory reads them again here; a table without a cache has none to fill.</summary>
    Public Overridable Sub Cache()
    End Sub

    ''' <summary>A table that keeps a cache drops the record of objKey (or marks the cache stale) here.</summary>
    Public Overridable Sub RemoveCacheRec(ByVal objKey As Object)
    End Sub

    ''' <summary>Called once CreateTable has created the table; a table that needs more than its columns sets it up here.</summary>
    Public Overridable Sub NewTableCreated()
    End Sub

    ''' <summary>Called after NewTableCreated: a table with fixed rows adds them here.</summary>
    Public Overridable Sub InitStaticEntrys()
    End Sub

    ''' <summary>Called at start-up and after a restore: a table drops the rows it no longer needs here.</summary>
    Public Overridable Sub CleanUpRecords(ByVal szAppPath As String)
    End Sub

    ''' <summary>Called on every table after a program restore.</summary>
    Public Overridable Sub OnAfterRestore(ByVal szAppPath As String)
    End Sub

#End Region

#Region " Dumps "

    ''' <summary>What ReadDump read: the tables it wrote to (Nothing when the file could not be read), the statements that failed and the last failure.</summary>
    Public Class cDumpResult

        Public arrClasses As ArrayList
        Public lErrors As Long
        Public szLastErr As String = String.Empty

    End Class

    ''' <summary>A value as an SQL literal for a dump line: text quoted (line breaks as char()), numbers invariant, NULL.</summary>
    Private Shared Function SqlLiteral(ByVal objValue As Object) As String
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return "NULL"
        Dim objDb As Object = ToDbValue(objValue)
        If TypeOf objDb Is String Then
            Dim szText As String = "'" & CStr(objDb).Replace("'", "''") & "'"
            Return szText.Replace(vbCr, "'||char(13)||'").Replace(vbLf, "'||char(10)||'")
        End If
        If TypeOf objDb Is Byte() Then Return "X'" & BitConverter.ToString(CType(objDb, Byte())).Replace("-", String.Empty) & "'"
        Return Convert.ToString(objDb, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Writes the table's rows that match szWhere (all when empty), with arrWhereValues for its "@p0", "@p1" ...,
    ''' to objStream as a dump: one SQL statement a line, a DELETE of those rows and then an INSERT OR
    ''' REPLACE for each. A dump line runs on its own, so its DELETE holds the values as SQL literals.
    ''' </summary>
    Protected Function WriteDump(ByVal objStream As System.IO.Stream, ByVal szWhere As String, ByVal ParamArray arrWhereValues() As Object) As Boolean
        Dim objDump As New cRecordset
        If Not objDump.Query("SELECT * FROM " & m_szTableName & WhereClause(szWhere), True, arrWhereValues) Then
            SetError(objDump.GetLastError.Description)
            Return False
        End If
        Dim szDumpWhere As String = szWhere
        For iLoop As Integer = arrWhereValues.Length - 1 To 0 Step -1
            szDumpWhere = szDumpWhere.Replace("@p" & iLoop, SqlLiteral(arrWhereValues(iLoop)))
        Next
        Dim objWriter As New System.IO.StreamWriter(objStream, New System.Text.UTF8Encoding(False))
        objWriter.WriteLine("DELETE FROM " & m_szTableName & WhereClause(szDumpWhere) & ";")
        Dim szInsert As String = "INSERT OR REPLACE INTO " & m_szTableName & " (" & String.Join(",", objDump.m_arrColumns) & ") VALUES ("
        For Each arrRow() As Object In objDump.m_arrRows
            Dim arrValues As New List(Of String)
            For iCol As Integer = 0 To objDump.m_arrColumns.Count - 1
                arrValues.Add(SqlLiteral(If(iCol < arrRow.Length, arrRow(iCol), Nothing)))
            Next
            objWriter.WriteLine(szInsert & String.Join(",", arrValues) & ");")
        Next
        objWriter.Flush()
        objDump.Close()
        Return True
    End Function

    ''' <summary>Writes a program's rows (all, or those of offset lOffset when lOffset is 0 or more) to objStream as a dump.</summary>
    Public Function CreateProgramSQL(ByVal objStream As System.IO.FileStream, ByVal lOffset As Long, ByVal objProgInfo As cProgInfo) As Boolean
        Dim szWhere As String = objProgInfo.szWhereClause
        If lOffset >= 0 AndAlso m_szOffsetField.Length > 0 Then
            szWhere = If(String.IsNullOrEmpty(szWhere), String.Empty, "(" & szWhere & ") AND ") & m_szOffsetField & "=@p0"
            Return WriteDump(objStream, szWhere, lOffset)
        End If
        Return WriteDump(objStream, szWhere)
    End Function

    ''' <summary>
    ''' Runs a dump file's statements, showing progress on objProgress and objLabel. Each table it names is
    ''' first created or brought up to the schema through the type in arrTypes that holds it. bLogErrors logs
    ''' each failing statement with this till's number; bOneTransaction runs the whole file as one transaction.
    ''' </summary>
    Public Function ReadDump(ByVal szFile As String, ByVal objProgress As ProgressBar, ByVal objLabel As Label, ByVal arrTypes As ArrayList,
                             ByVal bLogErrors As Boolean, ByVal objThisEcr As cECRRec, ByVal bOneTransaction As Boolean) As cDumpResult
        Dim objResult As New cDumpResult
        Dim arrLines() As String
        Try
            arrLines = System.IO.File.ReadAllLines(szFile)
        Catch ex As Exception
            objResult.szLastErr = ex.Message
            SetError(ex.Message)
            Return objResult
        End Try
        objResult.arrClasses = New ArrayList
        Dim objTable As New System.Text.RegularExpressions.Regex("^\s*(?:DELETE\s+FROM|INSERT(?:\s+OR\s+\w+)?\s+INTO|UPDATE)\s+(\w+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim objTrans As System.Data.Common.DbTransaction = Nothing
        If bOneTransaction Then
            SyncLock m_objDbLock
                objTrans = GetConnection().BeginTransaction()
            End SyncLock
        End If
        For iLine As Integer = 0 To arrLines.Length - 1
            Dim szLine As String = arrLines(iLine).Trim()
            If szLine.Length = 0 OrElse szLine.StartsWith("--") Then Continue For
            Dim objMatch As System.Text.RegularExpressions.Match = objTable.Match(szLine)
            If objMatch.Success AndAlso Not objResult.arrClasses.Contains(objMatch.Groups(1).Value) Then
                objResult.arrClasses.Add(objMatch.Groups(1).Value)
                ShowText(objLabel, objMatch.Groups(1).Value)
                PrepareTable(objMatch.Groups(1).Value, arrTypes)
            End If
            If Not Execute(szLine) Then
                objResult.lErrors += 1
                objResult.szLastErr = m_objLastError.Description
                If bLogErrors Then cLog.Log(AppPath, cLog.eLogType.GlobalError, "Terminal " & objThisEcr.EcrNo & " " & szFile & ": " & m_objLastError.Description & " " & szLine)
            End If
            ShowProgress(objProgress, iLine + 1, arrLines.Length)
        Next
        If objTrans IsNot Nothing Then
            SyncLock m_objDbLock
                objTrans.Commit()
            End SyncLock
        End If
        Return objResult
    End Function

    ''' <summary>Shows iValue of iMaximum on the bar, on the thread that owns it (a restore reads its dump on another).</summary>
    Private Shared Sub ShowProgress(ByVal objProgress As ProgressBar, ByVal iValue As Integer, ByVal iMaximum As Integer)
        If objProgress Is Nothing Then Return
        If objProgress.InvokeRequired Then
            objProgress.BeginInvoke(New Action(Of ProgressBar, Integer, Integer)(AddressOf ShowProgress), objProgress, iValue, iMaximum)
        Else
            objProgress.Minimum = 0
            objProgress.Maximum = Math.Max(iMaximum, 1)
            objProgress.Value = Math.Min(iValue, objProgress.Maximum)
        End If
    End Sub

    ''' <summary>Creates a table a dump writes to, or adds the columns it lacks, through the type in arrTypes whose table it is.</summary>
    Private Shared Sub PrepareTable(ByVal szTable As String, ByVal arrTypes As ArrayList)
        If arrTypes Is Nothing Then Return
        For Each objType As Type In arrTypes
            Dim objRecordset As cRecordset = TryCast(Activator.CreateInstance(objType), cRecordset)
            If objRecordset Is Nothing OrElse Not objRecordset.TableName.Equals(szTable, StringComparison.OrdinalIgnoreCase) Then Continue For
            If objRecordset.CreateTable() = eCreateTableResult.eTableExists Then objRecordset.CheckColumns(Nothing)
            Return
        Next
    End Sub

#End Region

#Region " Programs "

    Private ReadOnly m_arrProgInfo As New List(Of cProgInfo)
    Protected m_szOffsetField As String = String.Empty
    Protected m_arrFilterFields As ArrayList

    ''' <summary>A table class lists each program its rows make up (in its constructor).</summary>
    Protected Sub AddProgInfo(ByVal objProgInfo As cProgInfo)
        m_arrProgInfo.Add(objProgInfo)
    End Sub

    ''' <summary>The table's programs (cProgInfo, linked ones included) in the order the table lists them.</summary>
    Public ReadOnly Property ProgramInfo() As cCollection
        Get
            Dim colPrograms As New cCollection
            For iLoop As Integer = 0 To m_arrProgInfo.Count - 1
                colPrograms.AddItem(CInt(m_arrProgInfo(iLoop).ProgramNo) & ":" & iLoop, m_arrProgInfo(iLoop))
            Next
            Return colPrograms
        End Get
    End Property

    ''' <summary>The column that numbers a program's rows ("" when its rows are not picked one at a time).</summary>
    Public ReadOnly Property OffsetField() As String
        Get
            Return m_szOffsetField
        End Get
    End Property

    ''' <summary>The fields a program's rows can be filtered on (cFilterField), Nothing when none.</summary>
    Public ReadOnly Property FilterFields() As ArrayList
        Get
            Return m_arrFilterFields
        End Get
    End Property

    ''' <summary>The table's program eProgNo, not counting programs linked under another; Nothing when it has none.</summary>
    Public Function HasProgram(ByVal eProgNo As cProgramItems.enumProgramOptions) As cProgInfo
        Return m_arrProgInfo.Find(Function(objInfo) Not objInfo.LinkedItem AndAlso objInfo.ProgramNo = eProgNo)
    End Function

    ''' <summary>The table's program eProgNo, linked or not; Nothing when it has none.</summary>
    Public Function HasProgramIncLinked(ByVal eProgNo As cProgramItems.enumProgramOptions) As cProgInfo
        Return m_arrProgInfo.Find(Function(objInfo) objInfo.ProgramNo = eProgNo)
    End Function

    ''' <summary>Every program of the table (cProgInfo), linked ones included.</summary>
    Public Function GetPrograms() As ArrayList
        Return New ArrayList(m_arrProgInfo)
    End Function

#End Region

#Region " SQL helpers "

    ''' <summary>A date as an SQL literal: the start of its day, or (bStartOfDay False) its last moment.</summary>
    Public Shared Function MakeSqlDate(ByVal dtDate As Date, Optional ByVal bStartOfDay As Boolean = True) As String
        If bStartOfDay Then Return "'" & DateToText(dtDate.Date) & "'"
        Return "'" & DateToText(dtDate.Date.AddDays(1).AddMilliseconds(-1)) & "'"
    End Function

    ''' <summary>A date and time as an SQL literal, to the second (bWithSeconds False: to the minute).</summary>
    Public Shared Function MakeSqlDateTime(ByVal dtDate As Date, Optional ByVal bWithSeconds As Boolean = True) As String
        Dim dtValue As New Date(dtDate.Year, dtDate.Month, dtDate.Day, dtDate.Hour, dtDate.Minute, If(bWithSeconds, dtDate.Second, 0))
        Return "'" & DateToText(dtValue) & "'"
    End Function

    ''' <summary>"BETWEEN" the start of dtFrom's day "AND" the end of dtTo's, for a WHERE on a date column.</summary>
    Public Shared Function MakeSqlRange(ByVal dtFrom As Date, ByVal dtTo As Date) As String
        Return " BETWEEN " & MakeSqlDate(dtFrom, True) & " AND " & MakeSqlDate(dtTo, False)
    End Function

    ''' <summary>A Boolean as the database keeps it: 1 or 0.</summary>
    Public Shared Function BoolToInt(ByVal bValue As Boolean) As Integer
        Return If(bValue, 1, 0)
    End Function

    ''' <summary>Sixteen flags as one number: the first is bit 0 (1), the sixteenth bit 15 (32768).</summary>
    Public Shared Function ConvertFlagToDecimal(Optional ByVal b1 As Boolean = False, Optional ByVal b2 As Boolean = False, Optional ByVal b3 As Boolean = False, Optional ByVal b4 As Boolean = False,
                                                Optional ByVal b5 As Boolean = False, Optional ByVal b6 As Boolean = False, Optional ByVal b7 As Boolean = False, Optional ByVal b8 As Boolean = False,
                                                Optional ByVal b9 As Boolean = False, Optional ByVal b10 As Boolean = False, Optional ByVal b11 As Boolean = False, Optional ByVal b12 As Boolean = False,
                                                Optional ByVal b13 As Boolean = False, Optional ByVal b14 As Boolean = False, Optional ByVal b15 As Boolean = False, Optional ByVal b16 As Boolean = False) As Long
        Dim arrFlags() As Boolean = {b1, b2, b3, b4, b5, b6, b7, b8, b9, b10, b11, b12, b13, b14, b15, b16}
        Dim lValue As Long = 0
        For iBit As Integer = 0 To arrFlags.Length - 1
            If arrFlags(iBit) Then lValue = lValue Or (1L << iBit)
        Next
        Return lValue
    End Function

    ''' <summary>The sixteen flags of a number made by ConvertFlagToDecimal (bit 0 into the first).</summary>
    Public Shared Sub ConvertDecimalToFlag(ByVal lValue As Long, Optional ByRef b1 As Boolean = False, Optional ByRef b2 As Boolean = False, Optional ByRef b3 As Boolean = False, Optional ByRef b4 As Boolean = False,
                                           Optional ByRef b5 As Boolean = False, Optional ByRef b6 As Boolean = False, Optional ByRef b7 As Boolean = False, Optional ByRef b8 As Boolean = False,
                                           Optional ByRef b9 As Boolean = False, Optional ByRef b10 As Boolean = False, Optional ByRef b11 As Boolean = False, Optional ByRef b12 As Boolean = False,
                                           Optional ByRef b13 As Boolean = False, Optional ByRef b14 As Boolean = False, Optional ByRef b15 As Boolean = False, Optional ByRef b16 As Boolean = False)
        b1 = (lValue And 1L) <> 0 : b2 = (lValue And 2L) <> 0 : b3 = (lValue And 4L) <> 0 : b4 = (lValue And 8L) <> 0
        b5 = (lValue And 16L) <> 0 : b6 = (lValue And 32L) <> 0 : b7 = (lValue And 64L) <> 0 : b8 = (lValue And 128L) <> 0
        b9 = (lValue And 256L) <> 0 : b10 = (lValue And 512L) <> 0 : b11 = (lValue And 1024L) <> 0 : b12 = (lValue And 2048L) <> 0
        b13 = (lValue And 4096L) <> 0 : b14 = (lValue And 8192L) <> 0 : b15 = (lValue And 16384L) <> 0 : b16 = (lValue And 32768L) <> 0
    End Sub

    ''' <summary>The clerk other than lClerkID whose sign-on code is lPin, or -1 when none holds it.</summary>
    Public Function ClerkHasPin(ByVal lClerkID As Long, ByVal lPin As Long) As Long
        Try
            SyncLock m_objDbLock
                Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(GetConnection(), "SELECT ClerkID FROM " & m_szTableName & " WHERE SignOnCode=@p0 AND ClerkID<>@p1", New Object() {lPin, lClerkID})
                    Dim objValue As Object = objCmd.ExecuteScalar()
                    If objValue Is Nothing OrElse IsDBNull(objValue) Then Return -1
                    Return Convert.ToInt64(objValue)
                End Using
            End SyncLock
        Catch ex As Exception
            SetError(ex.Message)
            Return -1
        End Try
    End Function

#End Region

#Region " Fields and StockNet "

    Private Const STOCKNET_SEPARATOR As Char = ChrW(31)
    Private Const STOCKNET_BLOCK_ROWS As Integer = 500

    Protected m_szStockNetTableName As String = String.Empty
    ''' <summary>StockNet's name of a column, by the local name, where the two differ (a table class fills it).</summary>
    Protected m_colStockNetFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The name StockNet (head office) gives this table; "" when the table is not exchanged with it.</summary>
    Public ReadOnly Property StockNetTableName() As String
        Get
            Return m_szStockNetTableName
        End Get
    End Property

    ''' <summary>The table's columns (cFieldInfo) as the database holds them; Nothing when it has no table.</summary>
    Public ReadOnly Property FieldInfo() As ArrayList
        Get
            If m_szTableName.Length = 0 Then Return Nothing
            Dim arrFields As New ArrayList
            Try
                SyncLock m_objDbLock
                    Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(GetConnection(), "PRAGMA table_info(" & m_szTableName & ")", New Object() {})
                        Using objReader As Mono.Data.Sqlite.SqliteDataReader = objCmd.ExecuteReader()
                            Do While objReader.Read()
                                arrFields.Add(New cFieldInfo(CStr(objReader("name")), Convert.ToString(objReader("type"))))
                            Loop
                        End Using
                    End Using
                End SyncLock
            Catch ex As Exception
                SetError(ex.Message)
                Return Nothing
            End Try
            If arrFields.Count = 0 Then Return Nothing
            Return arrFields
        End Get
    End Property

    ''' <summary>The column szField of the table; Nothing when it has none.</summary>
    Public Function GetFieldInfo(ByVal szField As String) As cFieldInfo
        Dim arrFields As ArrayList = FieldInfo
        If arrFields Is Nothing Then Return Nothing
        For Each objInfo As cFieldInfo In arrFields
            If objInfo.FieldName.Equals(szField, StringComparison.OrdinalIgnoreCase) Then Return objInfo
        Next
        Return Nothing
    End Function

    ''' <summary>The local column that StockNet's field szStockNetField fills; Nothing when the table has none.</summary>
    Public Function GetFieldInfoFromStockNet(ByVal szStockNetField As String) As cFieldInfo
        For Each objName As KeyValuePair(Of String, String) In m_colStockNetFields
            If objName.Value.Equals(szStockNetField, StringComparison.OrdinalIgnoreCase) Then Return GetFieldInfo(objName.Key)
        Next
        If m_colStockNetFields.ContainsKey(szStockNetField) Then Return Nothing
        Return GetFieldInfo(szStockNetField)
    End Function

    ''' <summary>The local column of StockNet's field szStockNetField (as GetFieldInfoFromStockNet).</summary>
    Public Function GetStockNetFieldInfo(ByVal szStockNetField As String) As cFieldInfo
        Return GetFieldInfoFromStockNet(szStockNetField)
    End Function

    Private Function StockNetFieldName(ByVal szField As String) As String
        Dim szName As String = Nothing
        If m_colStockNetFields.TryGetValue(szField, szName) Then Return szName
        Return szField
    End Function

    ''' <summary>Before a program's rows are downloaded from StockNet: deletes the rows they replace. False when that fails.</summary>
    Public Function StockNetGetDataPreFetch(ByVal objProgInfo As cProgInfo) As Boolean
        Return DeleteALL(objProgInfo.szWhereClause)
    End Function

    ''' <summary>Adds one downloaded row: szLine's values (split on ChrW(31)) go to the columns of arrFields (cFieldInfo, Nothing to skip) in turn.</summary>
    Public Function DecodeStockNetLine(ByVal arrFields As ArrayList, ByVal objProgInfo As cProgInfo, ByVal szLine As String) As Boolean
        Dim arrValues() As String = szLine.TrimEnd(ControlChars.Cr, ControlChars.Lf).Split(STOCKNET_SEPARATOR)
        AddNew()
        For iLoop As Integer = 0 To Math.Min(arrValues.Length, arrFields.Count) - 1
            Dim objInfo As cFieldInfo = TryCast(arrFields(iLoop), cFieldInfo)
            If objInfo IsNot Nothing Then SetFields(objInfo.FieldName, objInfo.FromText(arrValues(iLoop)))
        Next
        Return Update()
    End Function

    ''' <summary>
    ''' Fills the row of an update-file line (arrLine: its type, then values in the order of the StockNet fields
    ''' arrFields): the row szKeySql finds, or a new one when none matches. The caller sets more fields and
    ''' calls Update.
    ''' </summary>
    Public Function ExtractWithKey(ByVal szAppPath As String, ByVal arrLine() As String, ByVal szKeySql As String, ByVal arrFields() As String) As Boolean
        If Not String.IsNullOrEmpty(szKeySql) AndAlso Find(szKeySql, False) Then
            Edit()
        Else
            AddNew()
        End If
        Return SetStockNetValues(szAppPath, arrLine, arrFields)
    End Function

    ''' <summary>Starts a new row from an update-file line (as ExtractWithKey, without looking for one).</summary>
    Public Function ExtractWithAddNoFind(ByVal szAppPath As String, ByVal arrLine() As String, ByVal arrFields() As String) As Boolean
        AddNew()
        Return SetStockNetValues(szAppPath, arrLine, arrFields)
    End Function

    Private Function SetStockNetValues(ByVal szAppPath As String, ByVal arrLine() As String, ByVal arrFields() As String) As Boolean
        If arrFields Is Nothing Then Return False
        For iLoop As Integer = 0 To arrFields.Length - 1
            If iLoop + 1 >= arrLine.Length Then Exit For
            Dim objInfo As cFieldInfo = GetFieldInfoFromStockNet(arrFields(iLoop))
            If objInfo Is Nothing Then
                cLog.Log(szAppPath, cLog.eLogType.JustFileAppend, m_szTableName & " has no field for StockNet's " & arrFields(iLoop))
            Else
                SetFields(objInfo.FieldName, objInfo.FromText(arrLine(iLoop + 1)))
            End If
        Next
        Return True
    End Function

    ''' <summary>Before an update file deletes the rows szKeySql finds (all when empty): drops them from the table's cache (Nothing: all of it, when the table has no OffsetField).</summary>
    Public Sub ExtractUpdate_Delete(ByVal szKeySql As String)
        If m_szOffsetField.Length = 0 Then
            RemoveCacheRec(Nothing)
            Return
        End If
        Dim objRows As New cRecordset
        If objRows.Open("SELECT " & m_szOffsetField & " FROM " & m_szTableName & WhereClause(szKeySql), True) Then
            Do Until objRows.EOF
                RemoveCacheRec(objRows.Fields(m_szOffsetField))
                objRows.MoveNext()
            Loop
        End If
        objRows.Close()
    End Sub

    ''' <summary>
    ''' Writes a program's rows (all, or offset lOffset's when 0 or more) as StockNet update files under
    ''' szAppPath, STOCKNET_BLOCK_ROWS rows a file: a header line with the table and field names, a key
    ''' line, then an update line a row, fields split by ChrW(31). Nothing when it fails.
    ''' </summary>
    Public Function CreateStockNetProgData(ByVal szAppPath As String, ByVal objProgInfo As cProgInfo, ByVal lOffset As Long, ByVal iEcrNo As Integer) As ArrayList
        Dim szWhere As String = objProgInfo.szWhereClause
        Dim arrWhereValues() As Object = New Object() {}
        If lOffset >= 0 AndAlso m_szOffsetField.Length > 0 Then
            szWhere = If(String.IsNullOrEmpty(szWhere), String.Empty, "(" & szWhere & ") AND ") & m_szOffsetField & "=@p0"
            arrWhereValues = New Object() {lOffset}
        End If
        Dim objRows As New cRecordset
        If Not objRows.Query("SELECT * FROM " & m_szTableName & WhereClause(szWhere), True, arrWhereValues) Then
            SetError(objRows.GetLastError.Description)
            Return Nothing
        End If
        Dim arrColumns As List(Of String) = objRows.m_arrColumns.FindAll(Function(szName) Not szName.Equals("ID", StringComparison.OrdinalIgnoreCase))
        Dim szHeader As String = "H" & STOCKNET_SEPARATOR & m_szStockNetTableName & STOCKNET_SEPARATOR & String.Join(STOCKNET_SEPARATOR, arrColumns.ConvertAll(Function(szName) StockNetFieldName(szName)))
        Dim szKey As String = "K"
        If m_szOffsetField.Length > 0 Then szKey &= STOCKNET_SEPARATOR & StockNetFieldName(m_szOffsetField)
        Dim arrFiles As New ArrayList
        Dim objWriter As System.IO.StreamWriter = Nothing
        Try
            Dim iRow As Integer = 0
            Do
                If objRows.EOF AndAlso arrFiles.Count > 0 Then Exit Do
                If iRow Mod STOCKNET_BLOCK_ROWS = 0 Then
                    If objWriter IsNot Nothing Then objWriter.Close()
                    Dim objFile As New cStockNetSendFileResult
                    objFile.m_szFileName = System.IO.Path.Combine(szAppPath, m_szStockNetTableName & "-" & iEcrNo & "-" & (arrFiles.Count + 1) & ".txt")
                    objFile.m_bIsContinue = arrFiles.Count > 0
                    objFile.m_szOffsetField = StockNetFieldName(m_szOffsetField)
                    arrFiles.Add(objFile)
                    objWriter = New System.IO.StreamWriter(objFile.m_szFileName, False, New System.Text.UTF8Encoding(False))
                    objWriter.WriteLine(szHeader)
                    objWriter.WriteLine(szKey)
                End If
                If objRows.EOF Then Exit Do
                Dim arrValues As New List(Of String)
                For Each szName As String In arrColumns
                    arrValues.Add(objRows.StockNetText(szName))
                Next
                objWriter.WriteLine("1" & STOCKNET_SEPARATOR & String.Join(STOCKNET_SEPARATOR, arrValues))
                objRows.MoveNext()
                iRow += 1
            Loop
            Return arrFiles
        Catch ex As Exception
            SetError(ex.Message)
            Return Nothing
        Finally
            If objWriter IsNot Nothing Then objWriter.Close()
            objRows.Close()
        End Try
    End Function

    ''' <summary>A column of the current row as a StockNet line holds it: booleans 1/0, numbers and dates invariant, text without separators.</summary>
    Private Function StockNetText(ByVal szField As String) As String
        Dim objValue As Object = Fields(szField)
        If IsDBNull(objValue) Then Return String.Empty
        If TypeOf objValue Is Boolean Then Return If(CBool(objValue), "1", "0")
        If TypeOf objValue Is Date Then Return DateToText(CDate(objValue))
        Return Convert.ToString(objValue, Globalization.CultureInfo.InvariantCulture).Replace(STOCKNET_SEPARATOR, " "c).Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

#End Region

#Region " Program lists "

    ''' <summary>
    ''' Adds to colList a list row for each of the table's own programs (all, or those it can send when
    ''' bSendable), keyed by program number: column 1 the number, 2 the description, ItemData the cProgInfo,
    ''' ItemData2 lOffset. A number already in the list is left as it is.
    ''' </summary>
    Public Sub AddProgItem(ByVal colList As IDictionary, ByVal bSendable As Boolean, ByVal lOffset As Long)
        For Each objInfo As cProgInfo In m_arrProgInfo
            If objInfo.LinkedItem OrElse (bSendable AndAlso Not objInfo.CanSend) Then Continue For
            AddProgRow(colList, objInfo, lOffset)
        Next
    End Sub

    ''' <summary>As AddProgItem, for the programs the table sends to StockNet (none when it has no StockNet table).</summary>
    Public Sub StockNetAddProgItem(ByVal colList As IDictionary, ByVal bSendable As Boolean, ByVal lOffset As Long)
        If m_szStockNetTableName.Length = 0 Then Return
        For Each objInfo As cProgInfo In m_arrProgInfo
            If objInfo.LinkedItem OrElse Not objInfo.CanSendToStockNet OrElse (bSendable AndAlso Not objInfo.CanSend) Then Continue For
            AddProgRow(colList, objInfo, lOffset)
        Next
    End Sub

    Private Shared Sub AddProgRow(ByVal colList As IDictionary, ByVal objInfo As cProgInfo, ByVal lOffset As Long)
        Dim iKey As Integer = CInt(objInfo.ProgramNo)
        If colList.Contains(iKey) Then Return
        Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
        objItem.SetItem(1, 1, iKey)
        objItem.SetItem(2, 1, objInfo.Description)
        objItem.ItemData = objInfo
        objItem.ItemData2 = lOffset
        colList.Add(iKey, objItem)
    End Sub

    ''' <summary>
    ''' Lists in objList the rows of program eProgNo (those whose szFilterField is szFilterValue when a filter
    ''' is given), in OffsetField order: column 1 the offset, 2 the Description, ItemData the offset.
    ''' </summary>
    Public Overridable Sub InitProgramView(ByVal objList As CustomControl.RoundedListview, ByVal eProgNo As cProgramItems.enumProgramOptions,
                                           ByVal szFilterField As String, ByVal szFilterValue As String, ByVal szAppPath As String)
        objList.ClearItems()
        Dim objInfo As cProgInfo = HasProgramIncLinked(eProgNo)
        Dim arrWhere As New List(Of String)
        If objInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(objInfo.szWhereClause) Then arrWhere.Add("(" & objInfo.szWhereClause & ")")
        If Not String.IsNullOrEmpty(szFilterField) Then arrWhere.Add(szFilterField & "=@p0")
        Dim szSql As String = "SELECT * FROM " & m_szTableName & WhereClause(String.Join(" AND ", arrWhere))
        If m_szOffsetField.Length > 0 Then szSql &= " ORDER BY " & m_szOffsetField
        If Not Query(szSql, True, szFilterValue) Then
            cLog.Log(szAppPath, cLog.eLogType.GlobalError, "Program view of " & m_szTableName & ": " & m_objLastError.Description)
            Return
        End If
        Do Until EOF
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            Dim objOffset As Object = If(m_szOffsetField.Length > 0, Fields(m_szOffsetField), CObj(m_iRow + 1))
            objItem.SetItem(1, 1, objOffset)
            objItem.SetItem(2, 1, StringValue("Description"))
            objItem.ItemData = objOffset
            objList.AddItem(objItem)
            MoveNext()
        Loop
        Close()
    End Sub

    ''' <summary>Lists in objCombo each value the table holds in the filter's field (text and ItemData the value).</summary>
    Public Sub InitDistinctValues(ByVal objFilterField As cFilterField, ByVal objCombo As CustomControl.ComboBoxEx)
        objCombo.Items.Clear()
        Dim objValues As New cRecordset
        If objValues.Open("SELECT DISTINCT " & objFilterField.m_szFieldName & " FROM " & m_szTableName & " ORDER BY " & objFilterField.m_szFieldName, True) Then
            Do Until objValues.EOF
                objCombo.Items.Add(New CustomControl.ComboBoxExItem(objValues.StringValue(objFilterField.m_szFieldName), objValues.Fields(objFilterField.m_szFieldName)))
                objValues.MoveNext()
            Loop
        Else
            SetError(objValues.GetLastError.Description)
        End If
        objValues.Close()
    End Sub

#End Region

#Region " Errors "

    Protected Sub SetError(ByVal szDescription As String)
        m_objLastError = New cLastError
        m_objLastError.Description = szDescription
    End Sub

    ''' <summary>The error of the last query, write or statement (an empty Description when it succeeded).</summary>
    Public Function GetLastError() As cLastError
        Return m_objLastError
    End Function

#End Region

End Class
