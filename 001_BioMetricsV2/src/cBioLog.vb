Imports System.IO

''' <summary>
''' The library's log: each line is appended, with its time, to LogFiles\BioMetrics-yyyyMMdd.log
''' under the application path. Logging never throws; a line that cannot be written is dropped, and
''' nothing is written while the application path is not known.
''' </summary>
Public Class cBioLog
    Private Shared ReadOnly m_objLock As New Object

    Public Shared Sub Log(ByVal szAppPath As String, ByVal szText As String)
        If szAppPath Is Nothing OrElse szAppPath.Length = 0 Then Exit Sub
        SyncLock m_objLock
            Try
                Dim szFolder As String = Path.Combine(szAppPath, "LogFiles")
                Directory.CreateDirectory(szFolder)
                File.AppendAllText(Path.Combine(szFolder, "BioMetrics-" & Now.ToString("yyyyMMdd") & ".log"), Now.ToString("HH:mm:ss.fff") & " " & szText & vbCrLf)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
End Class
