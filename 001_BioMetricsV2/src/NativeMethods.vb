' Declares the Windows kernel32 Beep function so code in this assembly can call it.
Imports System.Runtime.InteropServices

Friend NotInheritable Class NativeMethods
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Beep takes its frequency in hertz and its duration in milliseconds.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="Beep")> _
     Friend Shared Function BeepAPI(ByVal dwFreq As Integer, ByVal dwDuration As Integer) As Integer
    End Function
End Class
