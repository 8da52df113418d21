' Reads the machine's network adapters through System.Net.NetworkInformation into a list of
' cInterfaceInfoRec, and fills an adapter picker from that list. GetInterfaceInfo clears and
' rebuilds the shared list on each call. GetInterfaces hands out that same list.
' initNetworkCardCombo calls GetInterfaceInfo itself before listing the adapters. If the adapters
' can't be enumerated, the error is logged, False is returned, and the list keeps whatever
' adapters were read before the error.
Imports System.Net.NetworkInformation

Namespace AdapterInfo

    ''' <summary>The machine's network adapters: their kind, state and addresses.</summary>
    Public Class IPInfo

        Public Class cInterfaceInfoRec

            Public Enum eOperationalStatus
                Operational
                NotOperational
                Unknown
            End Enum

            Public Property Name As String = String.Empty
            Public Property Description As String = String.Empty
            Public Property WireLess As Boolean
            Public Property OperationalStatus As eOperationalStatus = eOperationalStatus.Unknown
            Public Property MACAddress As String = String.Empty
            ''' <summary>The adapter's IPv4 addresses.</summary>
            Public Property IPAddresses As New List(Of String)

        End Class

        Public Class cIPInfoRec
        End Class

        ''' <summary>
        ''' GetInterfaces returns this instance itself, so a caller holding it sees it cleared and
        ''' refilled by the next GetInterfaceInfo.
        ''' </summary>
        Private ReadOnly m_arrInterfaces As New ArrayList

        ''' <summary>Reads the adapters (loopback and tunnels left out); False, logged under eLogType, when they can't be read.</summary>
        Public Function GetInterfaceInfo(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType) As Boolean
            m_arrInterfaces.Clear()
            Try
                For Each objAdapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
                    ' Loopback and tunnel adapters are skipped; every other kind gets a record,
                    ' whether it is up or down.
                    If objAdapter.NetworkInterfaceType = NetworkInterfaceType.Loopback OrElse objAdapter.NetworkInterfaceType = NetworkInterfaceType.Tunnel Then Continue For
                    ' Up maps to Operational and Unknown to Unknown; every other state, such as
                    ' Down or Dormant, maps to NotOperational. The MAC is the address bytes as
                    ' two-digit hex joined by colons, e.g. 00:1A:2B:3C:4D:5E, and is empty when
                    ' the adapter reports no bytes.
                    Dim objRec As New cInterfaceInfoRec With {
                        .Name = objAdapter.Name, .Description = objAdapter.Description,
                        .WireLess = objAdapter.NetworkInterfaceType = NetworkInterfaceType.Wireless80211,
                        .OperationalStatus = If(objAdapter.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up, cInterfaceInfoRec.eOperationalStatus.Operational,
                                                If(objAdapter.OperationalStatus = Net.NetworkInformation.OperationalStatus.Unknown, cInterfaceInfoRec.eOperationalStatus.Unknown, cInterfaceInfoRec.eOperationalStatus.NotOperational)),
                        .MACAddress = String.Join(":", objAdapter.GetPhysicalAddress.GetAddressBytes.Select(Function(b) b.ToString("X2")))}
                    ' If an adapter's IP properties can't be read, it keeps its record with no
                    ' addresses instead of failing the whole scan.
                    Try
                        ' Only IPv4 (InterNetwork) unicast addresses are kept, as dotted text.
                        objRec.IPAddresses.AddRange(objAdapter.GetIPProperties.UnicastAddresses.Where(Function(a) a.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork).Select(Function(a) a.Address.ToString))
                    Catch ex As NetworkInformationException
                    End Try
                    m_arrInterfaces.Add(objRec)
                Next
                Return True
            Catch ex As Exception
                cLog.Log(szAppPath, eLogType, "GetInterfaceInfo: " & ex.Message, cLog.SeverityLevel.Error)
                Return False
            End Try
        End Function

        ''' <summary>The adapters GetInterfaceInfo read (cInterfaceInfoRec).</summary>
        Public Function GetInterfaces() As ArrayList
            Return m_arrInterfaces
        End Function

        ''' <summary>Lists the adapters by name (ItemData the name), after "Any" (ItemData empty).</summary>
        Public Sub initNetworkCardCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szAppPath As String)
            objCombo.Items.Clear()
            ' The Any entry is added before reading, so it stays even when reading fails; its
            ' ItemData is empty.
            objCombo.Items.Add(New CustomControl.ComboBoxExItem(cUsrTxt.Txt("Any"), String.Empty))
            If Not GetInterfaceInfo(szAppPath, cLog.eLogType.Application) Then Return
            For Each objRec As cInterfaceInfoRec In m_arrInterfaces
                ' Each entry is the adapter name followed by its first IPv4 address in brackets
                ' when it has one; the ItemData is the bare name.
                objCombo.Items.Add(New CustomControl.ComboBoxExItem(objRec.Name & If(objRec.IPAddresses.Count > 0, " (" & objRec.IPAddresses(0) & ")", String.Empty), objRec.Name))
            Next
        End Sub

    End Class

End Namespace
