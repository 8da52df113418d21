''' <summary>
''' Keeps the time the till was last in use, under its application path (LastActive.txt), so it
''' outlives a restart.
''' </summary>
Public Class cLastActive

    Private ReadOnly m_szFile As String
    Private ReadOnly m_objLock As New Object

    Public Sub New(ByVal szAppPath As String)
        m_szFile = szAppPath & "LastActive.txt"
    End Sub

    Public Sub SetLastActive(ByVal dtWhen As Date)
        SyncLock m_objLock
            Try
                IO.File.WriteAllText(m_szFile, dtWhen.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))
            Catch ex As Exception
                EposDatabase.cLog.Log(IO.Path.GetDirectoryName(m_szFile) & "\", EposDatabase.cLog.eLogType.General, "LastActive Write Error: " & ex.Message)
            End Try
        End SyncLock
    End Sub

    ''' <summary>The time kept; Date.MinValue when none has been kept.</summary>
    Public ReadOnly Property LastActive As Date
        Get
            SyncLock m_objLock
                Dim dtWhen As Date = Date.MinValue
                Try
                    If IO.File.Exists(m_szFile) Then Date.TryParseExact(IO.File.ReadAllText(m_szFile).Trim, "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtWhen)
                Catch ex As Exception
                End Try
                Return dtWhen
            End SyncLock
        End Get
    End Property

End Class
