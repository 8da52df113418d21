''' <summary>
''' A device driven through its OPOS (UnifiedPOS) control: cash drawer, receipt printer, card
''' reader or scanner, opened by the device name its OPOS service gives it. Where the control is not
''' installed (or the system has no COM) OpenPort fails with the reason.
''' </summary>
Partial Public Class cOpos

    ''' <summary>
    ''' The UnifiedPOS station number for the receipt station. PrintNormal always uses it, and
    ''' SendLogo uses it when given no station.
    ''' </summary>
    Private Const PTR_S_RECEIPT As Integer = 2
    ''' <summary>
    ''' Milliseconds that ClaimDevice waits for another application to release the device.
    ''' </summary>
    Private Const CLAIM_TIMEOUT As Integer = 1000
    ''' <summary>
    ''' A late-bound COM control object, Nothing whenever no device is open. ISOpen, DsrHolding and
    ''' CTSHolding all depend on it.
    ''' </summary>
    Private m_objControl As Object

    ''' <summary>
    ''' This name is both the registry key under ServiceOPOS and the suffix of the "OPOS." ProgID.
    ''' Any kind not listed, Scanner included, gets "Scanner".
    ''' </summary>
    Private Shared Function ProgID(ByVal eType As cOposDevice.eOposDeviceType) As String
        Select Case eType
            Case cOposDevice.eOposDeviceType.CASHDRAWER, cOposDevice.eOposDeviceType.eCashDraw : Return "CashDrawer"
            Case cOposDevice.eOposDeviceType.ePrinter : Return "POSPrinter"
            Case cOposDevice.eOposDeviceType.MicroMSR : Return "MSR"
        End Select
        Return "Scanner"
    End Function

    ''' <summary>Lists the device names the OPOS services of that kind have registered (ItemData: the name).</summary>
    Public Shared Sub FillCombo(ByVal eType As cOposDevice.eOposDeviceType, ByVal objCombo As CustomControl.ComboBoxEx)
        objCombo.Items.Clear()
        Try
            ' Each subkey name is a device name an OPOS service registered. A missing key leaves
            ' the combo empty. Any exception also stops the listing silently, keeping the items
            ' added so far.
            Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\OLEforRetail\ServiceOPOS\" & ProgID(eType))
                If objKey Is Nothing Then Return
                For Each szName As String In objKey.GetSubKeyNames()
                    objCombo.Items.Add(New CustomControl.ComboBoxExItem(szName, szName))
                Next
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Opens, claims and enables the named device; m_bOK False with the reason when it can't.</summary>
    Public Function OpenPort(ByVal szAppPath As String, ByVal eType As cOposDevice.eOposDeviceType, ByVal szDeviceName As String) As cOPOSResult
        Dim objRet As New cOPOSResult With {.m_szError = String.Empty}
        ' Only one control is held at a time, so any earlier device is released first.
        ClosePort()
        Try
            m_objControl = CreateObject("OPOS." & ProgID(eType))
            ' UnifiedPOS methods return 0 for success. ClaimDevice runs only if Open succeeded,
            ' and any other code becomes the error text.
            Dim iResult As Integer = CInt(m_objControl.Open(szDeviceName))
            If iResult = 0 Then iResult = CInt(m_objControl.ClaimDevice(CLAIM_TIMEOUT))
            If iResult = 0 Then
                m_objControl.DeviceEnabled = True
                ' Data events are enabled only for card readers and scanners. UnifiedPOS turns
                ' DataEventEnabled off after each delivery, so the read functions switch it back
                ' on.
                If eType = cOposDevice.eOposDeviceType.MicroMSR OrElse eType = cOposDevice.eOposDeviceType.Scanner Then m_objControl.DataEventEnabled = True
                objRet.m_bOK = True
            Else
                objRet.m_szError = "OPOS Result " & iResult
                ' Releases the half-opened control so ISOpen reports False.
                ClosePort()
            End If
        Catch ex As Exception
            objRet.m_szError = ex.Message
            ' On an exception the reference is dropped without calling Close.
            m_objControl = Nothing
        End Try
        ' Only failures are logged.
        If Not objRet.m_bOK Then cLog.Log(szAppPath, cLog.eLogType.Hardware, "OPOS " & szDeviceName & " Open Failed: " & objRet.m_szError)
        Return objRet
    End Function

    Public ReadOnly Property ISOpen As Boolean
        Get
            Return m_objControl IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' No line status exists for an OPOS device, so this just mirrors ISOpen.
    ''' </summary>
    Public ReadOnly Property DsrHolding As Boolean
        Get
            Return ISOpen
        End Get
    End Property

    Public ReadOnly Property CTSHolding As Boolean
        Get
            Return ISOpen
        End Get
    End Property

    Public Sub ClosePort()
        If m_objControl Is Nothing Then Return
        ' Shutdown errors are ignored, and the reference is cleared afterwards in every case.
        Try
            m_objControl.DeviceEnabled = False
            m_objControl.ReleaseDevice()
            m_objControl.Close()
        Catch ex As Exception
        End Try
        m_objControl = Nothing
    End Sub

    ''' <summary>
    ''' Shared by DrawerOpened and OpenDrawer. It runs the optional action, then reads the drawer
    ''' state. m_bOK is True only when both steps succeed, and an exception's message goes into
    ''' m_szError.
    ''' </summary>
    Private Function DrawerResult(ByVal objAction As Action) As cOPOSDrawerResult
        Dim objRet As New cOPOSDrawerResult With {.m_szError = String.Empty}
        ' With no device open, the call returns m_bOK False with "Not Open" and does no COM call.
        If m_objControl Is Nothing Then objRet.m_szError = "Not Open" : Return objRet
        Try
            If objAction IsNot Nothing Then objAction()
            objRet.m_bDrawerOpened = CBool(m_objControl.DrawerOpened)
            objRet.m_bOK = True
        Catch ex As Exception
            objRet.m_szError = ex.Message
        End Try
        Return objRet
    End Function

    Public ReadOnly Property DrawerOpened As cOPOSDrawerResult
        Get
            Return DrawerResult(Nothing)
        End Get
    End Property

    Public Function OpenDrawer() As cOPOSDrawerResult
        Return DrawerResult(Sub() m_objControl.OpenDrawer())
    End Function

    ''' <summary>The card swiped since the last call; m_bOK False when none was.</summary>
    Public Function GetMSRData() As cOPOSMSRResult
        Dim objRet As New cOPOSMSRResult
        Try
            ' DataCount greater than 0 means data is waiting. Otherwise the tracks stay Nothing
            ' and m_bOK stays False, as they also do when a COM call throws.
            If m_objControl IsNot Nothing AndAlso CInt(m_objControl.DataCount) > 0 Then
                objRet.m_szTrack1 = CStr(m_objControl.Track1Data)
                objRet.m_szTrack2 = CStr(m_objControl.Track2Data)
                objRet.m_szTrack3 = CStr(m_objControl.Track3Data)
                objRet.m_bOK = True
                m_objControl.DataEventEnabled = True
            End If
        Catch ex As Exception
        End Try
        Return objRet
    End Function

    ''' <summary>The code scanned since the last call; m_bOK False when none was.</summary>
    Public Function GetScannerData() As cOPOSScannerResult
        Dim objRet As New cOPOSScannerResult
        Try
            If m_objControl IsNot Nothing AndAlso CInt(m_objControl.DataCount) > 0 Then
                objRet.m_szData = CStr(m_objControl.ScanData)
                objRet.m_bOK = True
                ' Re-enabled so the next scan is delivered.
                m_objControl.DataEventEnabled = True
            End If
        Catch ex As Exception
        End Try
        Return objRet
    End Function

    ''' <summary>Prints the bytes (from lOffset, lCount of them; all by default) on the receipt station.</summary>
    Public Function PrintNormal(ByVal arrData() As Byte, Optional ByVal lOffset As Long = 0, Optional ByVal lCount As Long = -1) As cOposRes
        Dim objRet As New cOposRes
        If m_objControl Is Nothing OrElse arrData Is Nothing Then Return objRet
        ' A negative count means everything from lOffset onwards. For example, 100 bytes with
        ' offset 10 prints 90 bytes.
        If lCount < 0 Then lCount = arrData.Length - lOffset
        Try
            ' The bytes become text through Encoding.Default. A bad offset or count, or one too
            ' large for CInt, throws and yields m_bOK False. Otherwise success means the printer
            ' returned 0.
            objRet.m_bOK = CInt(m_objControl.PrintNormal(PTR_S_RECEIPT, System.Text.Encoding.Default.GetString(arrData, CInt(lOffset), CInt(lCount)))) = 0
        Catch ex As Exception
            objRet.m_bOK = False
        End Try
        Return objRet
    End Function

    ''' <summary>Prints the image file on the station, centred.</summary>
    Public Function SendLogo(ByVal szFile As String, ByVal iStation As Integer) As Boolean
        ' These are the UnifiedPOS values for printing the bitmap at its own width and centred.
        Const PTR_BM_ASIS As Integer = -11
        Const PTR_BM_CENTER As Integer = -2
        If m_objControl Is Nothing OrElse cUtilities.FileExists(szFile) = False Then Return False
        Try
            ' A station of 0 or less prints on the receipt station. An exception gives False.
            Return CInt(m_objControl.PrintBitmap(If(iStation > 0, iStation, PTR_S_RECEIPT), szFile, PTR_BM_ASIS, PTR_BM_CENTER)) = 0
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
