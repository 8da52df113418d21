''' <summary>Values under HKEY_LOCAL_MACHINE (Windows); elsewhere there is no registry and the default comes back.</summary>
Public Class cRegestry

    Private Shared Function GetValue(ByVal szKey As String, ByVal szName As String) As Object
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return Nothing
        Try
            Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(szKey.TrimEnd("\"c))
                If objKey Is Nothing Then Return Nothing
                Return objKey.GetValue(szName)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>The value as text; empty when it is missing.</summary>
    Public Function GetLocalMachineStringVal(ByVal szKey As String, ByVal szName As String) As String
        Return CStr(If(GetValue(szKey, szName), String.Empty))
    End Function

    ''' <summary>The value as a number; -1 when it is missing or not a number.</summary>
    Public Function GetLocalMachineIntVal(ByVal szKey As String, ByVal szName As String) As Integer
        Dim objValue As Object = GetValue(szKey, szName)
        Dim iValue As Integer
        If objValue IsNot Nothing AndAlso Integer.TryParse(CStr(objValue), iValue) Then Return iValue
        Return -1
    End Function

End Class
