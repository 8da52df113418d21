''' <summary>
''' The cash drawers and card reader built into a Micros workstation. They are reached only through
''' the workstation's own device driver, which this system does not have: Open reports that, the
''' port stays closed, drawers read as in error (which every caller treats as no drawer to wait on)
''' and no card is ever read.
''' </summary>
Partial Public Class cMicrosComms

    Public Enum DrawerStatusResult
        [Error]
        Closed
        Opened
    End Enum

    Partial Public Class cReadMSRResult
        Public m_arrTrackData() As String = {String.Empty, String.Empty, String.Empty}
    End Class

    Partial Public Class OpenDrawerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Private Const NO_DRIVER As String = "Micros Workstation Device Driver Not Available"

    Public ReadOnly Property PortOpen As Boolean
        Get
            Return False
        End Get
    End Property

    Public Function Open(ByVal szAppPath As String, ByVal bMSR As Boolean) As cOpenResult
        cLog.Log(szAppPath, cLog.eLogType.Hardware, "Micros Open" & If(bMSR, " MSR", String.Empty) & ": " & NO_DRIVER)
        Return New cOpenResult With {.m_bError = True, .m_szError = NO_DRIVER}
    End Function

    ''' <summary>Nothing is open, so there is nothing to close.</summary>
    Public Sub Close()
    End Sub

    Public Function DrawerStatus(ByVal iDrawer As Integer) As DrawerStatusResult
        Return DrawerStatusResult.Error
    End Function

    Public Function OpenDrawer(ByVal iDrawer As Integer) As OpenDrawerResult
        Return New OpenDrawerResult With {.m_bError = True, .m_szError = NO_DRIVER}
    End Function

    Public Function ReadMSR() As cReadMSRResult
        Return New cReadMSRResult
    End Function

End Class
