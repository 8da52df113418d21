''' <summary>
''' Gives access to the EFTDevices table and answers device lookups from a shared cache, keyed by
''' EFT number, that every instance uses. Each lookup starts from GetAllDevices, which copies the
''' cache's records into a new ArrayList, and then filters by system, address, mode or whether the
''' device is offered for selection. RemoveCacheRec empties the whole cache, whatever key it is
''' given. The second constructor fills the setup screen's lists from this file's enums and names
''' the bits of flag set 1. SetUserPass writes the last logon both to the cached record and to the
''' table row.
''' </summary>
Public Class cEFTDevices
    Inherits cRecordset

    ''' <summary>
    ''' Members have no explicit values, so they count from 0 in declaration order and eStandAlone
    ''' is 3. Moving a member changes the value of every member after it.
    ''' </summary>
    Public Enum eEftMode
        eEftModeCreditSale
        eManual
        ePreAuth
        eStandAlone
        eTest
        Netreveal_EFT
        PayAtTableMode
        PC
        ServerActive
    End Enum

    ''' <summary>
    ''' An implicit member takes the previous member's value plus one, even when that member is an
    ''' alias, so the explicit numbers after the aliases set where counting resumes. For example,
    ''' EFTNone = eNone is 0, so without "= 18" EFTv3 would be 1 and clash with Adyen_BFC; with it,
    ''' eGeneric_Smart_Pay follows as 19. Aliases share their target's value, so ePaySense,
    ''' ePayScence and PayScense all equal ePaymentSense (33) and match the same devices.
    ''' </summary>
    Public Enum eEFTSystem
        eNone
        Adyen_BFC
        eAdyen
        eAdyenCloud
        eCardSave
        eCASHE
        eChipDNA
        eCommidea
        eCyberShildTRX3
        eDeviceVerifonePayAtTable
        eDigitalRiverSS30
        eDojo
        eEFTConnect
        eElavon
        eeService
        eEServiceEFT = eeService
        EFT_PAYSENSE_HOSPITALITY = 16
        EFTNone = eNone
        EFTv3 = 18
        eGeneric_Smart_Pay
        eGlobalPay
        eGuardian
        eGuestPay
        eHosted
        eIngenicoBlueMini
        eIntegratedPDQ
        eIsGate
        eManual
        eOcius
        eOciusHosted
        eOnlinePayments
        eOTTEmvSpectre
        ePAXEFT
        ePaymentSense
        ePaymentSenseConnect
        ePayScence = ePaymentSense
        ePaySenceConnect = ePaymentSenseConnect
        ePaySense = ePaymentSense
        ePayStation = 38
        ePayWareCloud
        ePayWareCloudUk
        eSagem
        eSentinel
        eSentinelHosted
        eService5
        eServiceEFT = eeService
        eSquare = 46
        eStandalone
        eStratus
        eSumUp
        eTeya
        eTeyaConnect
        eTower
        eTyro
        eVerifone
        eVerifoneEngage
        eVerifoneEngageHosted
        eVerifonePoint
        eWallMountMax
        eWorldPay
        eWorldPayAtTable
        eWorldPayFixedPed
        eZettle
        ieChipAndPin
        PayScense = ePaymentSense
        RMS = 65
        Verifone_CP
        Verifone_Engage5_Taste_Hosp
        VeriFoneCtlsPsdk
        WorldPay = eWorldPay
        WorldPayPosDriver = 70
    End Enum

    Public Enum ePaySenseTerminalType
        ePayPoint
        Hospitality
        Terminal23
    End Enum

    Public Enum eCommsType
        eSerial
        eTCPIP
        eIDIP
    End Enum

    Public Enum eLogoffType
        None
        LogoffBefore
        LogoffAfter
        LogoffBeforeAndAfter
    End Enum

    ''' <summary>The option each bit of an EFT device's Flags1 holds, bit 1 first (read by cEFTDeviceRec).</summary>
    Private Shared ReadOnly m_arrFlags1() As String = {"Prompt For Cash Back", "Confirm Cash Back", "Prompt For EFT Customer Receipt", "Prompt For EFT Merchant Receipt",
        "Prompt For Gratuity On POS", "Prompt For Gratuity On PED", "Prompt For Customer Present", "Disable Cancel Transaction", "Disable New Transaction",
        "Send Off Line Transactions At Boot And EOD", "Disable Chip And Pin Confirm", "Enable Pin ByPass", "Enable Keyed Transaction"}

    ''' <summary>
    ''' The cache is Shared, so every cEFTDevices sees the same records. To load, it builds a fresh
    ''' cEFTDevices, keys each record by m_EFTNo and fills the record from its row through
    ''' InitFromDatabase.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cEFTDeviceRec)(Function() New cEFTDevices, Function(objRec) objRec.m_EFTNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("EFTDevices")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramEFTDevices, .Description = "EFT Devices", .SetupForm = "frmEFTDevices", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        ' EFTNo is the offset column, the same column that FindDevice and SetUserPass look rows up
        ' by.
        m_szOffsetField = "EFTNo"
    End Sub

    ''' <summary>A recordset for the EFT device screen: fills its lists of logoff modes, systems, printing, PaySense terminals, comms types and modes, and names the bits of its flags control iFlagsNo.</summary>
    Public Sub New(ByVal comLogoffMode As CustomControl.ComboBoxEx, ByVal comEFTSystem As CustomControl.ComboBoxEx, ByVal comEFTPrinting As CustomControl.ComboBoxEx, ByVal comPaySenseTerminal As CustomControl.ComboBoxEx,
                   ByVal iFlagsNo As Integer, ByVal objFlags As CustomControl.FlagsControl, ByVal comCommsType As CustomControl.ComboBoxEx, ByVal comEftMode As CustomControl.ComboBoxEx)
        ' Runs the plain constructor first so the table and program info are set up before the
        ' lists are filled.
        Me.New()
        ' The dictionary only pairs each combo with its enum. Its keys must be distinct and not
        ' Nothing, so passing one combo for two lists, or Nothing, throws before any list is
        ' filled.
        For Each objList As KeyValuePair(Of CustomControl.ComboBoxEx, Type) In New Dictionary(Of CustomControl.ComboBoxEx, Type) From {
                {comLogoffMode, GetType(eLogoffType)}, {comEFTSystem, GetType(eEFTSystem)}, {comEFTPrinting, GetType(cEFTDeviceRec.eEFTPrinting)},
                {comPaySenseTerminal, GetType(ePaySenseTerminalType)}, {comCommsType, GetType(eCommsType)}, {comEftMode, GetType(eEftMode)}}
            ' Each list gets an empty first entry and then the enum's members.
            StartCombo(objList.Key.Items, String.Empty)
            AddEnumItems(objList.Key.Items, objList.Value)
        Next
        ' Only flag set 1 has names; for any other iFlagsNo, objFlags is left as it was.
        If iFlagsNo = 1 Then SetFlagTexts(objFlags, m_arrFlags1)
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' Clears every cached device rather than only the one for objKey.
        m_objCache.Clear()
    End Sub

    ''' <summary>The device, Nothing when there is none.</summary>
    Public Function FindDevice(ByVal lEFTNo As Long) As cEFTDeviceRec
        Return m_objCache.Find(lEFTNo)
    End Function

    ''' <summary>The device of the system at the address, Nothing when there is none.</summary>
    Public Function FindDevice(ByVal eSystem As eEFTSystem, ByVal szIP As String) As cEFTDeviceRec
        ' Returns the first cached device whose system matches and whose IP equals szIP exactly as
        ' a string.
        Return GetAllDevices().Cast(Of cEFTDeviceRec).FirstOrDefault(Function(objRec) objRec.m_eEftSystem = eSystem AndAlso objRec.IP = szIP)
    End Function

    ''' <summary>The devices of the system (in that mode when one is given).</summary>
    Public Function FindDevices(ByVal eSystem As eEFTSystem, Optional ByVal eMode As eEftMode? = Nothing) As ArrayList
        ' When eMode is Nothing, a device of any mode matches. The result is a new list, so
        ' callers can change it without touching the cache.
        Return New ArrayList(GetAllDevices().Cast(Of cEFTDeviceRec).Where(Function(objRec) objRec.m_eEftSystem = eSystem AndAlso (Not eMode.HasValue OrElse objRec.EftMode = eMode.Value)).ToList())
    End Function

    ''' <summary>The device with the lowest number; with bSelectable, only one offered for selection (not hidden, or not stand-alone).</summary>
    Public Function FindFirstDevice(ByVal bSelectable As Boolean) As cEFTDeviceRec
        ' With bSelectable, a device is skipped only when it is both hidden from selection and
        ' stand-alone. For example, a hidden eManual device still qualifies, while a hidden
        ' eStandAlone device does not. Without bSelectable, the first device is returned.
        Return GetAllDevices().Cast(Of cEFTDeviceRec).FirstOrDefault(Function(objRec) Not bSelectable OrElse Not objRec.m_bDontShowInDeviceSelection OrElse objRec.EftMode <> eEftMode.eStandAlone)
    End Function

    ''' <summary>Every device, by number.</summary>
    Public Function GetAllDevices() As ArrayList
        ' The new ArrayList holds the same record objects as the cache, so adding or removing
        ' entries leaves the cache alone, but changing a record changes the cached one.
        Return New ArrayList(m_objCache.Items.Values)
    End Function

    ''' <summary>The devices the till drives itself (every one but the stand-alone ones).</summary>
    Public Function GetAllSoftwareDevices() As ArrayList
        Return New ArrayList(GetAllDevices().Cast(Of cEFTDeviceRec).Where(Function(objRec) objRec.EftMode <> eEftMode.eStandAlone).ToList())
    End Function

    ''' <summary>The receipt pickup folders of the devices that have one.</summary>
    Public Function GetAllPrinterPickupFolders() As ArrayList
        ' Devices with an empty folder are left out, and Distinct keeps one entry when several
        ' devices share a folder.
        Return New ArrayList(GetAllDevices().Cast(Of cEFTDeviceRec).Where(Function(objRec) objRec.PrinterPickupFolder.Length > 0).Select(Function(objRec) objRec.PrinterPickupFolder).Distinct().ToList())
    End Function

    ''' <summary>Keeps the user and password device lEFTNo was last logged on with (its row and the cached record).</summary>
    Public Function SetUserPass(ByVal lEFTNo As Long, ByVal szUser As String, ByVal szPass As String) As Boolean
        ' The cached record is updated first, so it holds the new logon even when the row is then
        ' not found and the function returns False.
        Dim objRec As cEFTDeviceRec = FindDevice(lEFTNo)
        If objRec IsNot Nothing Then
            objRec.LastLoggedInUser = szUser
            objRec.LastLoggedInPass = szPass
        End If
        ' A separate recordset is used, so this instance's own position is not moved.
        Dim objRs As New cEFTDevices
        If Not MoveToRow(objRs, "EFTNo", lEFTNo) Then Return False
        objRs.SetFields("LastLoggedInUser", szUser)
        objRs.SetFields("LastLoggedInPass", szPass)
        Dim bResult As Boolean = objRs.Update()
        ' Closed whether or not the update succeeded; the update's result is what is returned.
        objRs.Close()
        Return bResult
    End Function

    ''' <summary>
    ''' Fills the combo with szNoneText first, then each device's description, with the EFT number
    ''' as a Long in the item data.
    ''' </summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cEFTDeviceRec In GetAllDevices()
            AddComboItem(objCombo.Items, objRec.Description, CLng(objRec.m_EFTNo))
        Next
    End Sub

    ''' <summary>Lists the devices (number, description) in a RoundedListview.</summary>
    Public Sub InitRoundedListView(ByVal objList As CustomControl.RoundedListview)
        StartList(objList)
        For Each objRec As cEFTDeviceRec In GetAllDevices()
            ' Each row shows the EFT number and the description, in cache order.
            AddListItem(objList, objRec.m_EFTNo, objRec.Description)
        Next
    End Sub

End Class
