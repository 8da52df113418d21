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

    Public Class cProgInfo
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

    Private Shared m_szAppPath As String = String.Empty
    Private Shared m_szDatabaseName As String = "PosLink"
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

    ''' <summary>Reads the database name from dbconfig.txt under the app path ("DatabaseName=..." lines).</summary>
    Public Shared Sub LoadConfig()
        Dim szFile As String = System.IO.Path.Combine(AppPath, CONFIG_FILE)
        If Not System.IO.File.Exists(szFile) Then Return
        For Each szLine As String In System.IO.File.ReadAllLines(szFile)
            Dim iPos As Integer = szLine.IndexOf("="c)
            If iPos > 0 AndAlso szLine.Substring(0, iPos).Trim().Equals("DatabaseName", StringComparison.OrdinalIgnoreCase) Then
                Dim szName As String = szLine.Substring(iPos + 1).Trim()
                If szName.Length > 0 Then m_szDatabaseName = szName
            End If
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
                Dim objConn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & szFile & ";Version=3;Default Timeout=30")
                objConn.Open()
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

    Private Shared m_colSchema As Dictionary(Of String, String)

    ''' <summary>
    ''' The CREATE TABLE statement of each table in EposDatabase.sql (embedded), by table name. The file holds
    ''' one "CREATE TABLE Name (" block a table, one column a line, each line ending with a comma; the
    ''' comma before the closing ");" is dropped here.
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
                    Dim szColumns As String = objMatch.Groups(2).Value.TrimEnd()
                    If szColumns.EndsWith(",") Then szColumns = szColumns.Substring(0, szColumns.Length - 1)
                    colSchema(objMatch.Groups(1).Value) = "CREATE TABLE IF NOT EXISTS " & objMatch.Groups(1).Value & " (" & szColumns & vbLf & ")"
                Next
                m_colSchema = colSchema
            End If
            Return m_colSchema
        End SyncLock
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
        Close()
        m_bReadOnly = bReadOnly
        Dim objFrom As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(szSql, "\bFROM\s+\[?(\w+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        m_szOpenTable = If(objFrom.Success, objFrom.Groups(1).Value, String.Empty)
        Try
            SyncLock m_objDbLock
                Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(Connection(), szSql, New Object() {})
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
    Public Function Find(ByVal szWhere As String, Optional ByVal bReadOnly As Boolean = False) As Boolean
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

    ''' <summary>A column of the current row (with any value set since AddNew/Edit); setting it is SetFields.</summary>
    Public Property Fields(ByVal szField As String) As Object
        Get
            Dim objValue As Object = Nothing
            If m_colPending IsNot Nothing AndAlso m_colPending.TryGetValue(szField, objValue) Then
                Return If(objValue, DBNull.Value)
            End If
            If m_bAdding Then Return DBNull.Value
            Dim iCol As Integer = ColumnIndex(szField, False)
            If iCol < 0 OrElse m_iRow >= m_arrRows.Count Then
                If iCol < 0 Then SetError("No column " & szField)
                Return DBNull.Value
            End If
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
        Try
            SyncLock m_objDbLock
                Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(Connection(), szSql, New Object() {})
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

    ''' <summary>Writes the row being added or changed to the table; the row stays current.</summary>
    Public Function Update() As Boolean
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
                Dim objConn As Mono.Data.Sqlite.SqliteConnection = Connection()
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
    Public Function DeleteALL(ByVal szWhere As String) As Boolean
        Return Execute("DELETE FROM " & WriteTable & WhereClause(szWhere))
    End Function

    ''' <summary>Runs SQL that returns no rows; False, with the error kept (and logged when bLogError), when it fails.</summary>
    Public Function Execute(ByVal szSql As String, Optional ByVal bLogError As Boolean = False) As Boolean
        Try
            SyncLock m_objDbLock
                Using objCmd As Mono.Data.Sqlite.SqliteCommand = MakeCommand(Connection(), szSql, New Object() {})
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

#Region " Errors "

    Protected Sub SetError(ByVal szDescription As String)
        m_objLastError = New cLastError
        m_objLastError.Description = szDescription
    End Sub

    ''' <summary>The last error this recordset met (an empty Description when none).</summary>
    Public Function GetLastError() As cLastError
        Return m_objLastError
    End Function

#End Region

End Class
