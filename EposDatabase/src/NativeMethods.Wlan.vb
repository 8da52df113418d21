' Declares the Windows Native Wifi API for managed code: P/Invoke signatures, the enums whose
' numbers the API passes, and structures laid out to match the native ones byte for byte. Every
' call opens or uses a client handle from WlanOpenHandle, and the handle must be closed with
' WlanCloseHandle. Lists, profile text and query results come back as native buffers through
' IntPtr out parameters. The caller reads a list header with Marshal.PtrToStructure, walks the
' items that follow it, and then frees the buffer with WlanFreeMemory.
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class NativeMethods

    ''' <summary>
    ''' Declarations of the Windows Native Wifi API (wlanapi.dll) that the till's WlanClient calls:
    ''' handles, interface and network lists, profiles, connect and disconnect, and the structures
    ''' and codes they pass. Where wlanapi.dll is missing the calls throw DllNotFoundException.
    ''' </summary>
    Public Class Wlan

        ''' <summary>
        ''' Each Wlan function returns a Win32 error code, and only this value means the call
        ''' worked. The caller has to test the result, because none of these declarations throw when
        ''' a call fails.
        ''' </summary>
        Public Const ERROR_SUCCESS As Integer = 0
        ''' <summary>
        ''' This equals the SizeConst of 256 on every profile and description name field below. With
        ''' the Unicode charset that is 512 bytes per name.
        ''' </summary>
        Public Const WLAN_MAX_NAME_LENGTH As Integer = 256

#Region "Functions"
        ''' <summary>
        ''' The caller asks for a client version, and negotiatedVersion returns the version the
        ''' service agreed to. clientHandle stays valid until it is passed to WlanCloseHandle.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanOpenHandle(ByVal clientVersion As UInteger, ByVal pReserved As IntPtr, ByRef negotiatedVersion As UInteger, ByRef clientHandle As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' This releases the handle from WlanOpenHandle. Any other call made with the same handle
        ''' afterwards fails.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanCloseHandle(ByVal clientHandle As IntPtr, ByVal pReserved As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' ppInterfaceList receives a buffer that the API allocates. It holds a
        ''' WlanInterfaceInfoListHeader followed by that many WlanInterfaceInfo items, and it must
        ''' be freed with WlanFreeMemory.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanEnumInterfaces(ByVal clientHandle As IntPtr, ByVal pReserved As IntPtr, ByRef ppInterfaceList As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' This frees every buffer the functions here return through IntPtr: interface, network,
        ''' BSS and profile lists, profile XML, and WlanQueryInterface data. Those buffers must not
        ''' be freed any other way.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Sub WlanFreeMemory(ByVal pMemory As IntPtr)
        End Sub

        ''' <summary>
        ''' bufferSize counts characters, not bytes. The StringBuilder needs at least that capacity,
        ''' because the API writes wide text into it.
        ''' </summary>
        <DllImport("wlanapi.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function WlanReasonCodeToString(ByVal reasonCode As WlanReasonCode, ByVal bufferSize As Integer, ByVal stringBuffer As StringBuilder, ByVal pReserved As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' ByRef passes the GUID and the parameter structure by pointer, which is what the native
        ''' call expects. The result only shows that the request was accepted; the connection's
        ''' outcome is reported later as ACM notifications.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanConnect(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByRef connectionParameters As WlanConnectionParameters, ByVal pReserved As IntPtr) As Integer
        End Function

        <DllImport("wlanapi.dll")>
        Public Shared Function WlanDisconnect(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal pReserved As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' The profile name is passed as wide text because of the Unicode charset. An interface
        ''' GUID together with that name selects a single profile.
        ''' </summary>
        <DllImport("wlanapi.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function WlanDeleteProfile(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal profileName As String, ByVal pReserved As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' The result buffer starts with a WlanAvailableNetworkListHeader, followed by
        ''' WlanAvailableNetworkListHeader.numberOfItems WlanAvailableNetwork entries. Like the
        ''' other buffers, it is freed with WlanFreeMemory.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanGetAvailableNetworkList(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal flags As WlanGetAvailableNetworkFlags, ByVal pReserved As IntPtr, ByRef availableNetworkListPtr As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' dataSize and ppData return a buffer whose type depends on opCode. For example,
        ''' CurrentConnection gives a WlanConnectionAttributes and RSSI gives an Integer.
        ''' wlanOpcodeValueType reports who set the value, and the buffer must be freed with
        ''' WlanFreeMemory.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanQueryInterface(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal opCode As WlanIntfOpcode, ByVal pReserved As IntPtr, ByRef dataSize As Integer, ByRef ppData As IntPtr, ByRef wlanOpcodeValueType As WlanOpcodeValueType) As Integer
        End Function

        ''' <summary>
        ''' Here the caller owns pData and must allocate dataSize bytes that match the opCode. The
        ''' API only reads that buffer during the call.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanSetInterface(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal opCode As WlanIntfOpcode, ByVal dataSize As UInteger, ByVal pData As IntPtr, ByVal pReserved As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Passing IntPtr.Zero for dot11SsidInt asks for the BSS entries of all networks. The
        ''' returned buffer is a WlanBssListHeader followed by WlanBssEntry items. The Boolean
        ''' parameter marshals as a 4-byte Win32 BOOL.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanGetNetworkBssList(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal dot11SsidInt As IntPtr, ByVal dot11BssType As Dot11BssType, ByVal securityEnabled As Boolean, ByVal reservedPtr As IntPtr, ByRef wlanBssList As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' profileList receives a WlanProfileInfoListHeader followed by WlanProfileInfo items. The
        ''' buffer must be freed with WlanFreeMemory.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanGetProfileList(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal pReserved As IntPtr, ByRef profileList As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' profileXml receives a native wide string, which is read with Marshal.PtrToStringUni and
        ''' then freed with WlanFreeMemory. flags is in/out, and grantedAccess returns WlanAccess
        ''' bits.
        ''' </summary>
        <DllImport("wlanapi.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function WlanGetProfile(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal profileName As String, ByVal pReserved As IntPtr, ByRef profileXml As IntPtr, ByRef flags As WlanProfileFlags, ByRef grantedAccess As WlanAccess) As Integer
        End Function

        ''' <summary>
        ''' When the call fails, reasonCode says why the XML was rejected, for example
        ''' INVALID_PROFILE_SCHEMA (&amp;H80001). WlanReasonCodeToString can turn that code into
        ''' text. Passing False for overwrite keeps an existing profile that has the same name.
        ''' </summary>
        <DllImport("wlanapi.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function WlanSetProfile(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal flags As WlanProfileFlags, ByVal profileXml As String, ByVal allUserProfileSecurity As String, ByVal overwrite As Boolean, ByVal pReserved As IntPtr, ByRef reasonCode As WlanReasonCode) As Integer
        End Function

        ''' <summary>
        ''' The call returns as soon as the scan has been requested. Its result arrives as the ACM
        ''' ScanComplete or ScanFail notification.
        ''' </summary>
        <DllImport("wlanapi.dll")>
        Public Shared Function WlanScan(ByVal clientHandle As IntPtr, ByRef interfaceGuid As Guid, ByVal pDot11Ssid As IntPtr, ByVal pIeData As IntPtr, ByVal pReserved As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Signature of the callback that WlanRegisterNotification calls.
        ''' </summary>
        Public Delegate Sub WlanNotificationCallbackDelegate(ByRef notificationData As WlanNotificationData, ByVal context As IntPtr)
#End Region

#Region "Enums"
        ''' <summary>
        ''' The UInteger base lets the vendor range from IHV_Start (&amp;H80000000) to IHV_End
        ''' (&amp;HFFFFFFFF) be stored without going negative. Any value inside that range is
        ''' vendor-defined.
        ''' </summary>
        Public Enum Dot11AuthAlgorithm As UInteger
            IEEE80211_Open = 1
            IEEE80211_SharedKey = 2
            WPA = 3
            WPA_PSK = 4
            WPA_None = 5
            RSNA = 6
            RSNA_PSK = 7
            IHV_Start = &H80000000UI
            IHV_End = &HFFFFFFFFUI
        End Enum

        ''' <summary>
        ''' WPA_UseGroup and RSN_UseGroup share &amp;H100, so ToString on that value may return
        ''' either name. A comparison matches both.
        ''' </summary>
        Public Enum Dot11CipherAlgorithm As UInteger
            None = &H0
            WEP40 = &H1
            TKIP = &H2
            CCMP = &H4
            WEP104 = &H5
            WPA_UseGroup = &H100
            RSN_UseGroup = &H100
            WEP = &H101
            IHV_Start = &H80000000UI
            IHV_End = &HFFFFFFFFUI
        End Enum

        ''' <summary>
        ''' Any (3) lets a filter such as WlanGetNetworkBssList accept both infrastructure and
        ''' independent networks.
        ''' </summary>
        Public Enum Dot11BssType
            Infrastructure = 1
            Independent = 2
            Any = 3
        End Enum

        ''' <summary>
        ''' Unknown and Any are both 0, so they compare equal. The HT (7) and VHT (8) values follow
        ''' the older PHY types in sequence.
        ''' </summary>
        Public Enum Dot11PhyType As UInteger
            Unknown = 0
            Any = 0
            FHSS = 1
            DSSS = 2
            IrBaseband = 3
            OFDM = 4
            HRDSSS = 5
            ERP = 6
            HT = 7
            VHT = 8
            IHV_Start = &H80000000UI
            IHV_End = &HFFFFFFFFUI
        End Enum

        ''' <summary>
        ''' Only the top bit marks NetworkMonitor. The other modes use single low bits.
        ''' </summary>
        Public Enum Dot11OperationMode As UInteger
            Unknown = &H0
            Station = &H1
            AP = &H2
            ExtensibleStation = &H4
            NetworkMonitor = &H80000000UI
        End Enum

        ''' <summary>
        ''' Each wider access includes the narrower one's bits. ReadAccess is &amp;H20001,
        ''' ExecuteAccess is &amp;H20021 and WriteAccess is &amp;H70023, so HasFlag(ReadAccess) is
        ''' true for write access.
        ''' </summary>
        <Flags()>
        Public Enum WlanAccess
            ReadAccess = &H20000 Or &H1
            ExecuteAccess = ReadAccess Or &H20000 Or &H20
            WriteAccess = ReadAccess Or ExecuteAccess Or &H2 Or &H10000 Or &H40000
        End Enum

        ''' <summary>
        ''' The values combine as bits. A network that is both connected and has a profile reports
        ''' flags = 3.
        ''' </summary>
        <Flags()>
        Public Enum WlanAvailableNetworkFlags
            None = 0
            Connected = 1
            HasProfile = 2
        End Enum

        <Flags()>
        Public Enum WlanConnectionFlags
            HiddenNetwork = 1
            AdhocJoinOnly = 2
            IgnorePrivacyBit = 4
            EapolPassThrough = 8
        End Enum

        ''' <summary>
        ''' Values after Profile count up from 0, so TemporaryProfile is 1 and Invalid is 5. Profile
        ''' mode treats the parameter's profile field as a stored profile name.
        ''' </summary>
        Public Enum WlanConnectionMode
            Profile = 0
            TemporaryProfile
            DiscoverySecure
            DiscoveryUnsecure
            Auto
            Invalid
        End Enum

        <Flags()>
        Public Enum WlanGetAvailableNetworkFlags
            IncludeAllAdhocProfiles = 1
            IncludeAllManualHiddenProfiles = 2
        End Enum

        Public Enum WlanInterfaceState
            NotReady = 0
            Connected = 1
            AdHocNetworkFormed = 2
            Disconnecting = 3
            Disconnected = 4
            Associating = 5
            Discovering = 6
            Authenticating = 7
        End Enum

        ''' <summary>
        ''' Values count up from 1, so CurrentOperationMode is 12. Statistics and RSSI jump to a
        ''' separate range starting at &amp;H10000101.
        ''' </summary>
        Public Enum WlanIntfOpcode
            AutoconfEnabled = 1
            BackgroundScanEnabled
            MediaStreamingMode
            RadioState
            BssType
            InterfaceState
            CurrentConnection
            ChannelNumber
            SupportedInfrastructureAuthCipherPairs
            SupportedAdhocAuthCipherPairs
            SupportedCountryOrRegionStringList
            CurrentOperationMode
            Statistics = &H10000101
            RSSI = &H10000102
        End Enum

        ''' <summary>
        ''' These values are what WlanNotificationData.notificationCode means when the source is
        ''' ACM. They count up from 1, so ConnectionComplete is 10 and Disconnected is 21.
        ''' </summary>
        Public Enum WlanNotificationCodeAcm
            AutoconfEnabled = 1
            AutoconfDisabled
            BackgroundScanEnabled
            BackgroundScanDisabled
            BssTypeChange
            PowerSettingChange
            ScanComplete
            ScanFail
            ConnectionStart
            ConnectionComplete
            ConnectionAttemptFail
            FilterListChange
            InterfaceArrival
            InterfaceRemoval
            ProfileChange
            ProfileNameChange
            ProfilesExhausted
            NetworkNotAvailable
            NetworkAvailable
            Disconnecting
            Disconnected
            AdhocNetworkStateChange
        End Enum

        ''' <summary>
        ''' These apply when the source is MSM. Counting from 1, Connected is 4 and
        ''' SignalQualityChange is 8.
        ''' </summary>
        Public Enum WlanNotificationCodeMsm
            Associating = 1
            Associated
            Authenticating
            Connected
            RoamingStart
            RoamingEnd
            RadioStateChange
            SignalQualityChange
            Disassociating
            Disconnected
            PeerJoin
            PeerLeave
            AdapterRemoval
            AdapterOperationModeChange
        End Enum

        ''' <summary>
        ''' All (&amp;HFFFF) covers every bit listed here. Sources can be combined, so ACM Or MSM
        ''' gives &amp;H18.
        ''' </summary>
        <Flags()>
        Public Enum WlanNotificationSource
            None = 0
            All = &HFFFF
            OneX = &H4
            ACM = &H8
            MSM = &H10
            Security = &H20
            IHV = &H40
        End Enum

        ''' <summary>
        ''' WlanQueryInterface returns one of these to say who set a value. For example,
        ''' SetByGroupPolicy means group policy set it rather than the user.
        ''' </summary>
        Public Enum WlanOpcodeValueType
            QueryOnly = 0
            SetByGroupPolicy = 1
            SetByUser = 2
            Invalid = 3
        End Enum

        <Flags()>
        Public Enum WlanProfileFlags
            AllUser = 0
            GroupPolicy = 1
            User = 2
        End Enum

        Public Enum WlanReasonCode
            ''' <summary>
            ''' Codes are grouped into ranges of RANGE_SIZE (&amp;H10000). For example, NOT_VISIBLE
            ''' (&amp;H28002) falls between AC_CONNECT_BASE (&amp;H28000) and AC_END (&amp;H2FFFF),
            ''' and a code minus its group base gives its position in that group.
            ''' </summary>
            Success = 0
            UNKNOWN = &H10001
            RANGE_SIZE = &H10000
            BASE = &H20000
            AC_BASE = &H20000
            AC_CONNECT_BASE = &H28000
            AC_END = &H2FFFF
            PROFILE_BASE = &H80000
            PROFILE_CONNECT_BASE = &H88000
            PROFILE_END = &H8FFFF
            MSM_BASE = &H30000
            MSM_CONNECT_BASE = &H38000
            MSM_END = &H3FFFF
            MSMSEC_BASE = &H40000
            MSMSEC_CONNECT_BASE = &H48000
            MSMSEC_END = &H4FFFF
            NETWORK_NOT_COMPATIBLE = &H20001
            PROFILE_NOT_COMPATIBLE = &H20002
            NO_AUTO_CONNECTION = &H28001
            NOT_VISIBLE = &H28002
            GP_DENIED = &H28003
            USER_DENIED = &H28004
            BSS_TYPE_NOT_ALLOWED = &H28005
            IN_FAILED_LIST = &H28006
            IN_BLOCKED_LIST = &H28007
            SSID_LIST_TOO_LONG = &H28008
            CONNECT_CALL_FAIL = &H28009
            SCAN_CALL_FAIL = &H2800A
            NETWORK_NOT_AVAILABLE = &H2800B
            PROFILE_CHANGED_OR_DELETED = &H2800C
            KEY_MISMATCH = &H2800D
            USER_NOT_RESPOND = &H2800E
            INVALID_PROFILE_SCHEMA = &H80001
            PROFILE_MISSING = &H80002
            INVALID_PROFILE_NAME = &H80003
            INVALID_PROFILE_TYPE = &H80004
            INVALID_PHY_TYPE = &H80005
            MSM_SECURITY_MISSING = &H80006
            IHV_SECURITY_NOT_SUPPORTED = &H80007
            IHV_OUI_MISMATCH = &H80008
            IHV_OUI_MISSING = &H80009
            IHV_SETTINGS_MISSING = &H8000A
            CONFLICT_SECURITY = &H8000B
            SECURITY_MISSING = &H8000C
            INVALID_BSS_TYPE = &H8000D
            INVALID_ADHOC_CONNECTION_MODE = &H8000E
            NON_BROADCAST_SET_FOR_ADHOC = &H8000F
            AUTO_SWITCH_SET_FOR_ADHOC = &H80010
            AUTO_SWITCH_SET_FOR_MANUAL_CONNECTION = &H80011
            IHV_SECURITY_ONEX_MISSING = &H80012
            PROFILE_SSID_INVALID = &H80013
            TOO_MANY_SSID = &H80014
            UNSUPPORTED_SECURITY_SET_BY_OS = &H30001
            UNSUPPORTED_SECURITY_SET = &H30002
            BSS_TYPE_UNMATCH = &H30003
            PHY_TYPE_UNMATCH = &H30004
            DATARATE_UNMATCH = &H30005
            USER_CANCELLED = &H38001
            ASSOCIATION_FAILURE = &H38002
            ASSOCIATION_TIMEOUT = &H38003
            PRE_SECURITY_FAILURE = &H38004
            START_SECURITY_FAILURE = &H38005
            SECURITY_FAILURE = &H38006
            SECURITY_TIMEOUT = &H38007
            ROAMING_FAILURE = &H38008
            ROAMING_SECURITY_FAILURE = &H38009
            ADHOC_SECURITY_FAILURE = &H3800A
            DRIVER_DISCONNECTED = &H3800B
            DRIVER_OPERATION_FAILURE = &H3800C
            IHV_NOT_AVAILABLE = &H3800D
            IHV_NOT_RESPONDING = &H3800E
            DISCONNECT_TIMEOUT = &H3800F
            INTERNAL_FAILURE = &H38010
            UI_REQUEST_TIMEOUT = &H38011
            TOO_MANY_SECURITY_ATTEMPTS = &H38012
        End Enum
#End Region

#Region "Structures"
        ''' <summary>
        ''' Only the first SSIDLength bytes of SSID are valid, and the name is not null-terminated.
        ''' For example, a four-letter SSID has SSIDLength 4 and ignores the remaining 28 bytes. Its
        ''' marshalled size is 36 bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
        Public Structure Dot11Ssid
            Public SSIDLength As UInteger
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)>
            Public SSID As Byte()
        End Structure

        ''' <summary>
        ''' The private fields are never read, but they must stay so that each later field sits at
        ''' its native offset. A struct Boolean marshals as a 4-byte BOOL by default, matching the
        ''' native layout.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public Structure WlanAvailableNetwork
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
            Public profileName As String
            Public dot11Ssid As Dot11Ssid
            Public dot11BssType As Dot11BssType
            Public numberOfBssids As UInteger
            Public networkConnectable As Boolean
            Public wlanNotConnectableReason As WlanReasonCode
            ''' <summary>
            ''' Only the first numberOfPhyTypes of the eight dot11PhyTypes entries are filled in.
            ''' morePhyTypes is true when the network has more than eight.
            ''' </summary>
            Private numberOfPhyTypes As UInteger
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
            Private dot11PhyTypes As Dot11PhyType()
            Public morePhyTypes As Boolean
            Public wlanSignalQuality As UInteger
            Public securityEnabled As Boolean
            Public dot11DefaultAuthAlgorithm As Dot11AuthAlgorithm
            Public dot11DefaultCipherAlgorithm As Dot11CipherAlgorithm
            Public flags As WlanAvailableNetworkFlags
            Private reserved As UInteger
        End Structure

        ''' <summary>
        ''' In a list buffer this 8-byte header comes first. Item i then starts at SizeOf(header)
        ''' plus i times SizeOf(WlanAvailableNetwork).
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanAvailableNetworkListHeader
            Public numberOfItems As UInteger
            Public index As UInteger
        End Structure

        ''' <summary>
        ''' This is held privately so that WlanBssEntry's later fields, including ieOffset and
        ''' ieSize, stay at their native offsets.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanRateSet
            Private rateSetLength As UInteger
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=126)>
            Private rateSet As UShort()
        End Structure

        ''' <summary>
        ''' rssi is signed because signal strength is reported as a negative number. ieOffset is
        ''' counted from the start of this entry, and the information-element bytes run for ieSize
        ''' bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanBssEntry
            Public dot11Ssid As Dot11Ssid
            Public phyId As UInteger
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)>
            Public dot11Bssid As Byte()
            Public dot11BssType As Dot11BssType
            Public dot11BssPhyType As Dot11PhyType
            Public rssi As Integer
            Public linkQuality As UInteger
            Public inRegDomain As Boolean
            Public beaconPeriod As UShort
            Public timestamp As ULong
            Public hostTimestamp As ULong
            Public capabilityInformation As UShort
            Public chCenterFrequency As UInteger
            Public wlanRateSet As WlanRateSet
            Public ieOffset As UInteger
            Public ieSize As UInteger
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanBssListHeader
            Public totalSize As UInteger
            Public numberOfItems As UInteger
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanAssociationAttributes
            Public dot11Ssid As Dot11Ssid
            Public dot11BssType As Dot11BssType
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)>
            Public dot11Bssid As Byte()
            Public dot11PhyType As Dot11PhyType
            Public dot11PhyIndex As UInteger
            Public wlanSignalQuality As UInteger
            Public rxRate As UInteger
            Public txRate As UInteger
        End Structure

        ''' <summary>
        ''' UnmanagedType.Bool makes each flag 4 bytes, the same as the default for a struct
        ''' Boolean, so the auth and cipher values land at their native offsets.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanSecurityAttributes
            <MarshalAs(UnmanagedType.Bool)>
            Public securityEnabled As Boolean
            <MarshalAs(UnmanagedType.Bool)>
            Public oneXEnabled As Boolean
            Public dot11AuthAlgorithm As Dot11AuthAlgorithm
            Public dot11CipherAlgorithm As Dot11CipherAlgorithm
        End Structure

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public Structure WlanConnectionAttributes
            Public isState As WlanInterfaceState
            Public wlanConnectionMode As WlanConnectionMode
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
            Public profileName As String
            Public wlanAssociationAttributes As WlanAssociationAttributes
            Public wlanSecurityAttributes As WlanSecurityAttributes
        End Structure

        ''' <summary>
        ''' profileXml is the first character of the profile text that follows the fixed part;
        ''' WlanClient reads the whole text from its offset.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public Structure WlanConnectionNotificationData
            Public wlanConnectionMode As WlanConnectionMode
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
            Public profileName As String
            Public dot11Ssid As Dot11Ssid
            Public dot11BssType As Dot11BssType
            Public securityEnabled As Boolean
            Public wlanReasonCode As WlanReasonCode
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1)>
            Public profileXml As String
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanConnectionParameters
            Public wlanConnectionMode As WlanConnectionMode
            <MarshalAs(UnmanagedType.LPWStr)>
            Public profile As String
            Public dot11SsidPtr As IntPtr
            Public desiredBssidListPtr As IntPtr
            Public dot11BssType As Dot11BssType
            Public flags As WlanConnectionFlags
        End Structure

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public Structure WlanInterfaceInfo
            Public interfaceGuid As Guid
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
            Public interfaceDescription As String
            Public isState As WlanInterfaceState
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanInterfaceInfoListHeader
            Public numberOfItems As UInteger
            Public index As UInteger
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanNotificationData
            Public notificationSource As WlanNotificationSource
            Public notificationCode As Integer
            Public interfaceGuid As Guid
            Public dataSize As Integer
            Public dataPtr As IntPtr
        End Structure

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public Structure WlanProfileInfo
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
            Public profileName As String
            Public profileFlags As WlanProfileFlags
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure WlanProfileInfoListHeader
            Public numberOfItems As UInteger
            Public index As UInteger
        End Structure
#End Region

    End Class

End Class
