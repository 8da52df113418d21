Imports System.Runtime.InteropServices

''' <summary>Gives memory back after heavy work (a web page, an end of day): a full collection and, on Windows, the working set trimmed.</summary>
Public Class MemoryManagement

    <DllImport("kernel32.dll")>
    Private Shared Function SetProcessWorkingSetSize(ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As IntPtr, ByVal dwMaximumWorkingSetSize As IntPtr) As Boolean
    End Function

    Public Shared Sub FlushAllMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return
        Try
            SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, New IntPtr(-1), New IntPtr(-1))
        Catch ex As Exception
        End Try
    End Sub

End Class
