' Stand-in for the Honeywell barcode scanner driver (HoneywellDriver.cHoneywellDriver), outside code
' for a device that can't be had here. No scanner is ever found, so InitScanner answers False and the
' till carries on without one, as it does when the device is missing.

''' <summary>
''' One Honeywell scanner. InitScanner opens it; ScanBarcode starts a scan and CancelScanBarcode
''' stops it; InScan tells whether a scan is under way; CloseScanner releases it.
''' </summary>
Public Class cHoneywellDriver

    Private m_bOpened As Boolean = False
    Private m_bInScan As Boolean = False

    ''' <summary>
    ''' No scanner device is present in this stand-in, so the open always fails.
    ''' </summary>
    Public Function InitScanner() As Boolean
        m_bOpened = False
        Return m_bOpened
    End Function

    Public Sub CloseScanner()
        m_bInScan = False
        m_bOpened = False
    End Sub

    Public ReadOnly Property InScan() As Boolean
        Get
            Return m_bInScan
        End Get
    End Property

    ''' <summary>
    ''' A scan can only start on an opened scanner.
    ''' </summary>
    Public Sub ScanBarcode()
        If m_bOpened Then m_bInScan = True
    End Sub

    Public Sub CancelScanBarcode()
        m_bInScan = False
    End Sub

End Class
