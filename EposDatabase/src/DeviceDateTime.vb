' Sets the local clock in one of two ways. On Windows NT it calls SetLocalTime from kernel32;
' elsewhere it runs date -s with the time as invariant yyyy-MM-dd HH:mm:ss text. The result of
' either path, or any exception, becomes one Boolean, which is also logged under szFrom.
Imports System.Runtime.InteropServices

''' <summary>Sets the machine's clock (which needs the right to: an administrator, or root elsewhere).</summary>
Public Class DeviceDateTime

    <StructLayout(LayoutKind.Sequential)>
    Private Structure SYSTEMTIME
        ''' <summary>
        ''' The field order must match the Win32 SYSTEMTIME layout, because Sequential layout passes
        ''' the fields in declaration order.
        ''' </summary>
        Public wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds As UShort
    End Structure

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function SetLocalTime(ByRef lpSystemTime As SYSTEMTIME) As Boolean
    End Function

    ''' <summary>Sets the local date and time to dtDate; False (logged, naming szFrom) when the machine refuses.</summary>
    Public Function SetDeviceTime(ByVal szAppPath As String, ByVal dtDate As Date, ByVal szFrom As String) As Boolean
        Dim bOK As Boolean
        Try
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                ' wDayOfWeek and wMilliseconds stay zero, so the clock is set to the whole second.
                Dim objTime As New SYSTEMTIME With {.wYear = CUShort(dtDate.Year), .wMonth = CUShort(dtDate.Month), .wDay = CUShort(dtDate.Day),
                                                    .wHour = CUShort(dtDate.Hour), .wMinute = CUShort(dtDate.Minute), .wSecond = CUShort(dtDate.Second)}
                bOK = SetLocalTime(objTime)
            Else
                Using objProcess As Process = Process.Start(New ProcessStartInfo("date", "-s """ & dtDate.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & """") With {.UseShellExecute = False, .CreateNoWindow = True})
                    ' A date process still running after ten seconds counts as a failure, as does
                    ' a nonzero exit code.
                    bOK = objProcess.WaitForExit(10000) AndAlso objProcess.ExitCode = 0
                End Using
            End If
        Catch ex As Exception
            bOK = False
        End Try
        cLog.Log(szAppPath, cLog.eLogType.Application, szFrom & " Set Date/Time " & dtDate.ToString("yyyy-MM-dd HH:mm:ss") & If(bOK, " OK", " Failed"), If(bOK, cLog.SeverityLevel.Information, cLog.SeverityLevel.Error))
        Return bOK
    End Function

End Class
