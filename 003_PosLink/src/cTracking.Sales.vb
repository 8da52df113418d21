Imports EposDatabase

Partial Public Class cTracking

    ''' <summary>How much stronger (dBm) another access point of the same network must be to move to it.</summary>
    Private Const BETTER_AP_MARGIN As Integer = 10

    ''' <summary>
    ''' Looks for a stronger access point of the network the interface is connected to; when one is
    ''' at least BETTER_AP_MARGIN dBm stronger, the interface reconnects by its profile so that
    ''' Windows associates with the best one. True when the interface is connected afterwards.
    ''' </summary>
    Public Shared Function CheckBestAccessPoint(ByVal objInterface As WlanClient.WlanInterface) As Boolean
        Try
            If objInterface.InterfaceState <> NativeMethods.Wlan.WlanInterfaceState.Connected Then Return False
            Dim objConnection As NativeMethods.Wlan.WlanConnectionAttributes = objInterface.CurrentConnection
            Dim objAssociation As NativeMethods.Wlan.WlanAssociationAttributes = objConnection.wlanAssociationAttributes
            Dim iCurrentRSSI As Integer = objInterface.RSSI
            Dim arrBss() As NativeMethods.Wlan.WlanBssEntry = objInterface.GetNetworkBssList(objAssociation.dot11Ssid, objAssociation.dot11BssType, objConnection.wlanSecurityAttributes.securityEnabled)
            If arrBss Is Nothing OrElse arrBss.Length = 0 Then Return True
            Dim iBestRSSI As Integer = arrBss.Max(Function(b) b.rssi)
            If iBestRSSI - iCurrentRSSI >= BETTER_AP_MARGIN AndAlso Not String.IsNullOrEmpty(objConnection.profileName) Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "WifiMonitor Moving To Stronger Access Point: " & iCurrentRSSI & " dBm -> " & iBestRSSI & " dBm")
                objInterface.ConnectSynchronously(NativeMethods.Wlan.WlanConnectionMode.Profile, objAssociation.dot11BssType, objConnection.profileName, 15000)
            End If
            Return objInterface.InterfaceState = NativeMethods.Wlan.WlanInterfaceState.Connected
        Catch ex As Exception
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "CheckBestAccessPoint Error: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The totals of report eType a day's sales history (SalesHistory\yyyyMMdd.txt, kept at the
    ''' end of day) holds for this terminal, one per line; an offset of -1 takes every offset, and
    ''' iTerminal -1 this terminal. No history gives an empty list.
    ''' </summary>
    Public Function GetSalesTotals(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal eType As cReportTotals.eNumReports, ByVal lOffset As Long, ByVal lSub As Long, ByVal lSub2 As Long, ByVal iTerminal As Integer, ByVal dtBusDate As Date) As List(Of cSalesHistory.GetSalesResult)
        Dim arrResults As New List(Of cSalesHistory.GetSalesResult)
        Dim szFile As String = szAppPath & "SalesHistory\" & dtBusDate.ToString("yyyyMMdd") & ".txt"
        If Not IO.File.Exists(szFile) Then Return arrResults
        If iTerminal = -1 Then iTerminal = objThisEcr.EcrNo
        ' Each total line: report type, terminal, offset, sub offset, sub offset 2, quantity,
        ' value, stock quantity, weight, each field ending ChrW(31). The header line starts "H".
        For Each szLine As String In IO.File.ReadAllLines(szFile)
            Dim arrFields() As String = szLine.Split(ChrW(31))
            If arrFields.Length < 7 OrElse arrFields(0) = "H" Then Continue For
            If cUtilities.StringToInt(arrFields(0)) <> CInt(eType) Then Continue For
            If cUtilities.StringToInt(arrFields(1)) <> iTerminal Then Continue For
            If lOffset <> -1 AndAlso cUtilities.StringToLong(arrFields(2)) <> lOffset Then Continue For
            If lSub <> -1 AndAlso cUtilities.StringToLong(arrFields(3)) <> lSub Then Continue For
            If lSub2 <> -1 AndAlso cUtilities.StringToLong(arrFields(4)) <> lSub2 Then Continue For
            arrResults.Add(New cSalesHistory.GetSalesResult With {.m_dTotalValue = Double.Parse(arrFields(6), Globalization.CultureInfo.InvariantCulture)})
        Next
        Return arrResults
    End Function

End Class
