''' <summary>
''' Watches folders for text files (a folder and a file pattern each, added by AddListener). While
''' listening, every half second each finished file (one no writer holds open) is read and raised
''' through GotFile with its lines, then deleted unless DontDeleteFile is set; a file kept is raised
''' again only once it has changed.
''' </summary>
Public Class cTextFileListener

    Public Event GotFile(sender As Object, e As cTextFileListener.TextFileEventArgs)

    Public Class TextFileEventArgs
        Inherits EventArgs

        Public Sub New(ByVal szFileName As String, ByVal arrLines As ArrayList)
            FileName = szFileName
            LinesArray = arrLines
        End Sub

        ''' <summary>The file's full path.</summary>
        Public ReadOnly Property FileName As String
        Public ReadOnly Property LinesArray As ArrayList
    End Class

    Private Const POLL_MS As Integer = 500

    Private ReadOnly m_arrListeners As New List(Of KeyValuePair(Of String, String))
    Private ReadOnly m_dictRaised As New Dictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)
    Private m_objTimer As Threading.Timer
    Private m_bBusy As Boolean

    ''' <summary>Leaves each file in place once raised (the handler removes it).</summary>
    Public Property DontDeleteFile As Boolean

    Public Sub AddListener(ByVal szFolder As String, ByVal szPattern As String)
        SyncLock m_arrListeners
            m_arrListeners.Add(New KeyValuePair(Of String, String)(szFolder, szPattern))
        End SyncLock
    End Sub

    Public Sub StartListen()
        If m_objTimer Is Nothing Then m_objTimer = New Threading.Timer(AddressOf Poll, Nothing, 0, POLL_MS)
    End Sub

    Public Sub StopListen()
        If m_objTimer IsNot Nothing Then
            m_objTimer.Dispose()
            m_objTimer = Nothing
        End If
    End Sub

    Private Sub Poll(ByVal objState As Object)
        If m_bBusy Then Return
        m_bBusy = True
        Try
            Dim arrListeners As KeyValuePair(Of String, String)()
            SyncLock m_arrListeners
                arrListeners = m_arrListeners.ToArray
            End SyncLock
            For Each objListener In arrListeners
                If Not IO.Directory.Exists(objListener.Key) Then Continue For
                For Each szFile As String In IO.Directory.GetFiles(objListener.Key, objListener.Value)
                    If m_objTimer Is Nothing Then Return
                    ReadAndRaise(szFile)
                Next
            Next
        Catch ex As Exception
        Finally
            m_bBusy = False
        End Try
    End Sub

    Private Sub ReadAndRaise(ByVal szFile As String)
        Dim dtWritten As DateTime = IO.File.GetLastWriteTimeUtc(szFile)
        Dim dtRaised As DateTime
        If m_dictRaised.TryGetValue(szFile, dtRaised) AndAlso dtRaised = dtWritten Then Return
        Dim arrLines As New ArrayList
        Try
            Using objReader As New IO.StreamReader(New IO.FileStream(szFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None))
                Do While objReader.Peek >= 0
                    arrLines.Add(objReader.ReadLine)
                Loop
            End Using
        Catch ex As IO.IOException
            Return ' still being written
        End Try
        RaiseEvent GotFile(Me, New TextFileEventArgs(szFile, arrLines))
        If DontDeleteFile Then
            If IO.File.Exists(szFile) Then m_dictRaised(szFile) = IO.File.GetLastWriteTimeUtc(szFile)
        Else
            cUtilities.DeleteFile(szFile)
        End If
    End Sub

End Class
