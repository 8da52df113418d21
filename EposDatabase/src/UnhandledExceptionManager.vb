''' <summary>
''' Catches the exceptions nothing else handled (UI thread and others): raises
''' BeforeExceptionCaused, logs the exception with its stack, the site and the recent custom
''' trace lines, raises AfterExceptionCaused, and ends the program when KillAppOnException.
''' </summary>
Public Class UnhandledExceptionManager

    Public Shared Event AfterExceptionCaused(ByVal sender As Object, ByVal e As EventArgs)
    Public Shared Event BeforeExceptionCaused(ByVal sender As Object, ByVal e As EventArgs)

    Private Const TRACE_LINES As Integer = 50

    Private Shared ReadOnly m_arrTrace As New Queue(Of String)
    Private Shared m_szSite As String = String.Empty
    Private Shared m_bHooked As Boolean

    ''' <summary>Ends the program after an unhandled exception is logged.</summary>
    Public Shared Property KillAppOnException As Boolean = True

    ''' <summary>Names the site, terminal, licence and version in each report.</summary>
    Public Shared Sub Init(ByVal szCompanyCode As String, ByVal szLocationCode As String, ByVal iEcrNo As Integer, ByVal lLicenceNo As Long, ByVal szVersion As String)
        m_szSite = "Company " & szCompanyCode & " Location " & szLocationCode & " Terminal " & iEcrNo & " Licence " & lLicenceNo & " Version " & szVersion
    End Sub

    ''' <summary>Hooks the handlers once; bConsole leaves out the Windows Forms thread handler.</summary>
    Public Shared Sub [AddHandler](ByVal bConsole As Boolean)
        If m_bHooked Then Return
        m_bHooked = True
        If Not bConsole Then
            Try
                Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            Catch ex As InvalidOperationException ' a window already exists: the mode stays as it is
            End Try
            AddHandler Application.ThreadException, Sub(sender, e) Report(e.Exception, False)
        End If
        AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(sender, e) Report(TryCast(e.ExceptionObject, Exception), e.IsTerminating)
    End Sub

    ''' <summary>Keeps a line of what the program was doing, for the next report (the last 50 are kept).</summary>
    Public Shared Sub AddCustomTrace(ByVal szText As String)
        SyncLock m_arrTrace
            m_arrTrace.Enqueue(DateTime.Now.ToString("HH:mm:ss.fff") & " " & szText)
            While m_arrTrace.Count > TRACE_LINES
                m_arrTrace.Dequeue()
            End While
        End SyncLock
    End Sub

    ''' <summary>One stack frame as "   at Type.Method in File: line N".</summary>
    Public Shared Function StackFrameToString(ByVal objFrame As StackFrame) As String
        If objFrame Is Nothing Then Return String.Empty
        Dim objMethod As Reflection.MethodBase = objFrame.GetMethod
        Dim szText As String = "   at " & If(objMethod Is Nothing, "?", If(objMethod.DeclaringType Is Nothing, String.Empty, objMethod.DeclaringType.FullName & ".") & objMethod.Name)
        If Not String.IsNullOrEmpty(objFrame.GetFileName) Then szText &= " in " & IO.Path.GetFileName(objFrame.GetFileName) & ": line " & objFrame.GetFileLineNumber
        Return szText & Environment.NewLine
    End Function

    Private Shared Sub Report(ByVal objException As Exception, ByVal bTerminating As Boolean)
        Try
            RaiseEvent BeforeExceptionCaused(Nothing, EventArgs.Empty)
        Catch
        End Try
        Dim objText As New Text.StringBuilder("Unhandled Exception: ")
        objText.AppendLine(If(objException Is Nothing, "(none)", objException.GetType.FullName & ": " & objException.Message))
        objText.AppendLine(m_szSite)
        If objException IsNot Nothing Then
            Dim objStack As New StackTrace(objException, True)
            For iFrame As Integer = 0 To objStack.FrameCount - 1
                objText.Append(StackFrameToString(objStack.GetFrame(iFrame)))
            Next
        End If
        objText.AppendLine("---- Trace ----")
        SyncLock m_arrTrace
            For Each szLine As String In m_arrTrace
                objText.AppendLine(szLine)
            Next
        End SyncLock
        cLog.Log(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar, cLog.eLogType.Critical, objText.ToString, cLog.SeverityLevel.Crash)
        Try
            RaiseEvent AfterExceptionCaused(Nothing, EventArgs.Empty)
        Catch
        End Try
        If KillAppOnException OrElse bTerminating Then Environment.Exit(1)
    End Sub

End Class
