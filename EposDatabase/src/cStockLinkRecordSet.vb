''' <summary>
''' A recordset over the stock-control database (ledgers, balances, customers, locations, control numbers)
''' whose path the options hold: the same SQLite engine as cRecordset, on that file. The database belongs to
''' the stock-control program, so a missing file is an error here, never created. The options' user,
''' password and owner name a server login and a schema owner, which an SQLite file has not: they are
''' taken as the callers pass them and not used.
''' </summary>
Public Class cStockLinkRecordSet
    Inherits cRecordset

    Public Enum enumControlType
        ControlAccountRef
        eBillRef
        eInvoice
    End Enum

    Private Shared m_objStockConnection As Mono.Data.Sqlite.SqliteConnection
    Private Shared m_szStockFile As String = String.Empty

    Private ReadOnly m_szDataBasePath As String
    Private ReadOnly m_bAllowUpdates As Boolean

    ''' <param name="bAllowUpdates">False opens every query read-only.</param>
    Public Sub New(ByVal szDataBasePath As String, ByVal szUser As String, ByVal szPassword As String, ByVal szOwner As String, ByVal bAllowUpdates As Boolean)
        m_szDataBasePath = If(szDataBasePath, String.Empty)
        m_bAllowUpdates = bAllowUpdates
    End Sub

    ''' <summary>The stock-control database's connection, opened on first use (shared until CloseConnection).</summary>
    Protected Overrides Function GetConnection() As Mono.Data.Sqlite.SqliteConnection
        SyncLock m_objDbLock
            If m_objStockConnection IsNot Nothing AndAlso Not m_szStockFile.Equals(m_szDataBasePath, StringComparison.OrdinalIgnoreCase) Then CloseConnection()
            If m_objStockConnection Is Nothing Then
                If Not System.IO.File.Exists(m_szDataBasePath) Then Throw New System.IO.FileNotFoundException("Stock database not found: " & m_szDataBasePath)
                m_objStockConnection = OpenFile(m_szDataBasePath)
                m_szStockFile = m_szDataBasePath
            End If
            Return m_objStockConnection
        End SyncLock
    End Function

    ''' <summary>Opens the stock-control database, trying iTries times a second apart; False, with the error kept, when it can't.</summary>
    Public Function OpenConnection(ByVal iTries As Integer) As Boolean
        For iTry As Integer = 1 To Math.Max(iTries, 1)
            Try
                GetConnection()
                Return True
            Catch ex As Exception
                SetError(ex.Message)
            End Try
            If iTry < iTries Then Threading.Thread.Sleep(1000)
        Next
        Return False
    End Function

    ''' <summary>Closes the stock-control database; the next use opens it again.</summary>
    Public Shared Sub CloseConnection()
        SyncLock m_objDbLock
            If m_objStockConnection IsNot Nothing Then m_objStockConnection.Close()
            m_objStockConnection = Nothing
        End SyncLock
    End Sub

    ''' <summary>Runs a query on the stock-control database (read-only when the recordset allows no updates).</summary>
    Public Shadows Function Open(ByVal szSql As String, Optional ByVal bReadOnly As Boolean = False) As Boolean
        Return MyBase.Open(szSql, bReadOnly OrElse Not m_bAllowUpdates)
    End Function

    ''' <summary>The last error's text ("" when none).</summary>
    Public Shadows Function GetLastError() As String
        Return MyBase.GetLastError().Description
    End Function

    ''' <summary>The highest value of szField in szTable's rows that match szWhere, 0 when there is none.</summary>
    Public Overloads Function MaxNo(ByVal szTable As String, ByVal szField As String, ByVal szWhere As String) As Long
        Try
            SyncLock m_objDbLock
                Using objCmd As New Mono.Data.Sqlite.SqliteCommand("SELECT MAX(" & szField & ") FROM " & szTable & If(String.IsNullOrEmpty(szWhere), String.Empty, " WHERE " & szWhere), GetConnection())
                    Dim objValue As Object = objCmd.ExecuteScalar()
                    If objValue Is Nothing OrElse IsDBNull(objValue) Then Return 0
                    Return Convert.ToInt64(objValue)
                End Using
            End SyncLock
        Catch ex As Exception
            SetError(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Takes the next number of a kind from the Control table (the row whose SeqType names it) and moves
    ''' it on by one; a kind with no row starts at 1. The recordset's own rows are left as they are.
    ''' </summary>
    Public Function NextControlRef(ByVal eType As enumControlType) As Long
        Dim szSeqType As String
        Select Case eType
            Case enumControlType.ControlAccountRef
                szSeqType = "AccountRef"
            Case enumControlType.eBillRef
                szSeqType = "BillRef"
            Case Else
                szSeqType = "Invoice"
        End Select
        Try
            SyncLock m_objDbLock
                Dim objConn As Mono.Data.Sqlite.SqliteConnection = GetConnection()
                Using objTrans As Mono.Data.Sqlite.SqliteTransaction = CType(objConn.BeginTransaction(), Mono.Data.Sqlite.SqliteTransaction)
                    Dim lNext As Long = 1
                    Using objCmd As New Mono.Data.Sqlite.SqliteCommand("SELECT NextNo FROM Control WHERE SeqType=@p0", objConn)
                        objCmd.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter("@p0", szSeqType))
                        Dim objValue As Object = objCmd.ExecuteScalar()
                        If objValue IsNot Nothing AndAlso Not IsDBNull(objValue) Then lNext = Math.Max(Convert.ToInt64(objValue), 1)
                        objCmd.CommandText = If(objValue Is Nothing, "INSERT INTO Control (SeqType, NextNo) VALUES (@p0, @p1)", "UPDATE Control SET NextNo=@p1 WHERE SeqType=@p0")
                        objCmd.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter("@p1", lNext + 1))
                        objCmd.ExecuteNonQuery()
                    End Using
                    objTrans.Commit()
                    Return lNext
                End Using
            End SyncLock
        Catch ex As Exception
            SetError(ex.Message)
            Return 0
        End Try
    End Function

End Class
