''' <summary>
''' One terminal (ECR) of the site: this till's own configuration (filled by
''' cTerminalConfig.LoadEcrRec) or another terminal as the IRC table and the IRC broadcasts
''' describe it. Flag sets are 64-bit masks: a flag's bit is its enum value (modulo 64).
''' </summary>
Partial Public Class cECRRec

    ''' <summary>
    ''' Values 0, 1 and 2 in declaration order, so a record whose ClerkLogoffAfterSale was never set
    ''' holds eNone.
    ''' </summary>
    Public Enum eClerkLogoffAfterSale
        eNone
        eAlwaysLogoff
        eNeverLogoff
    End Enum

    ''' <summary>
    ''' The first member, 0, is the default of ClerkLogonLoadsTablePlan; it shares its name with the
    ''' enum itself.
    ''' </summary>
    Public Enum eClerkLogonLoadsTablePlan
        eClerkLogonLoadsTablePlan
        eClerkLogonLoadsMenu
        eAlwaysAuto
        eAlwaysOff
    End Enum

    ''' <summary>Separates the fields of TCPSendString, the IRC broadcast of a terminal.</summary>
    Public Const PACKET_SEPARATOR As Char = ChrW(3)

    ''' <summary>
    ''' EcrNo and IPAddress together identify a terminal in EcrMatch; either alone is enough in
    ''' EcrNoOrIPSame.
    ''' </summary>
    Public Property EcrNo As Integer
    Public Property Description As String = String.Empty
    Public Property IPAddress As String = String.Empty
    Public Property MACAddress As String = String.Empty
    Public Property GateWayAddress As String = String.Empty
    Public Property BroadcastAddress As String = String.Empty
    Public Property HostName As String = String.Empty
    ''' <summary>
    ''' Compared by OnLineVlanMatch; it travels as field 6 of the broadcast and is read from the
    ''' VLanNo column.
    ''' </summary>
    Public Property VLan As Integer
    Public Property EcrLocation As Integer
    Public Property IsMaster As Boolean
    Public Property OnLine As Boolean
    Public Property IsHandHeld As Boolean
    Public Property LicenceNo As Long
    Public Property PosLinkVersion As String = String.Empty
    ''' <summary>
    ''' Sent in the broadcast as ticks (field 17), so it comes back exact to the tick; read from the
    ''' LastTrackStoredTime column.
    ''' </summary>
    Public Property LastTableStoredTime As Date
    ''' <summary>
    ''' These three enums are sent as plain integers and read back by cast, so a change to their
    ''' numeric values changes what other terminals decode.
    ''' </summary>
    Public Property Platform As eNumPlatform
    Public Property SoftwareFrameWork As SoftwareFrameWorkTypes
    Public Property EcrModel As eTillModels
    Public Property PosMode As eNumPosMode
    ''' <summary>
    ''' Date.Today is taken when the record is created, so a record made before midnight keeps that
    ''' day until BusinessDate is set.
    ''' </summary>
    Public Property BusinessDate As Date = Date.Today
    Public Property RoomSiteID As Long
    ''' <summary>
    ''' Every new record starts as needing a full IRC initialisation; InitFromEcrRec copies the
    ''' other record's value over it.
    ''' </summary>
    Public Property NeedsFullIRCInit As Boolean = True

    ''' <summary>
    ''' Of these defaults, ReceiptPrinter, DefaultPriceLevel and DefaultKeyboardLevel also travel in
    ''' the IRC table and broadcasts.
    ''' </summary>
    Public Property ReceiptPrinter As Integer
    Public Property DefaultPriceLevel As Integer
    Public Property DefaultSeatArea As Long
    Public Property DefaultKeyboardLevel As Long
    Public Property DefaultFloorPlanLevel As Long
    Public Property DefaultFunctionBarPage As Integer
    Public Property DefaultPaymentScreenPage As Long
    Public Property MainMenuKeyboard As Long
    ''' <summary>
    ''' The quick-service keyboards can be replaced for the session by OverrideQuickService, which
    ''' ignores zero.
    ''' </summary>
    Public Property QuickServiceTopKeyboard As Long
    Public Property QuickServiceBottomKeyboard As Long
    Public Property TimedKeyboard As Boolean
    Public Property KioskTableNo As Long
    ''' <summary>
    ''' A plain field rather than a property; MemberwiseClone and InitFromEcrRec's field copy take
    ''' it along with the properties' backing fields.
    ''' </summary>
    Public m_lDefaultEFTDeviceNo As Long

    Public Property ClerkLogoffAfterSale As eClerkLogoffAfterSale
    Public Property ClerkLogonLoadsTablePlan As eClerkLogonLoadsTablePlan
    Public Property ScreenSaverTimeout As Integer
    Public Property ClerkTimeOut As Integer
    Public Property HandHeldQtrScreen As Boolean
    Public Property KeyGap As Integer
    Public Property FontSize As Integer
    Public Property HeaderFontSize As Integer
    Public Property JournalFontSize As Integer
    Public Property RearJournalFontSize As Integer
    Public Property SubTotalFontSize As Integer
    Public Property KeyTextFontSize As Integer
    Public Property ButtonTheme As CustomControl.fsButton.Themes
    Public Property ThisEcrButtonTheme As CustomControl.fsButton.Themes
    Public Property LocalApp1 As String = String.Empty

    ''' <summary>Whether this terminal's sales must be on a table (TerminalConfig.CompulsoryTables).</summary>
    Public Property CompulsoryTables As cTerminalConfig.eCompulsoryTables
    Public Property BillManagerEFTSystem As eEFTBillSystem
    Public Property BillManagerClerkType As eBillMgrClerkType
    Public Property BillManagerCashMediaNo As Integer
    Public Property BillManagerEFTMediaNo As Integer
    Public Property BillManagerPrinterNo As Integer
    Public Property BillManagerIP As String = String.Empty
    Public Property BillManagerPortNo As Integer
    Public Property BillManagerTimeout As Integer
    Public Property BillManagerRetrys As Integer
    ''' <summary>The terminal's device ports by number (the receipt printer on USB is the first).</summary>
    Public Enum eComPortNum
        eNone = 0
        eUSB_Printer = 1
    End Enum

    ''' <summary>Seconds before "Release Lock" may be pressed on a bill a card terminal holds.</summary>
    Public Property BilManagerEFTBillReleaseTimeout As Integer
    Public Property MasterConnectRetrys As Integer
    Public Property SendSalesToTerminal As Integer

    ''' <summary>
    ''' Each of these codes starts as empty text rather than Nothing on a new record.
    ''' </summary>
    Public Property OciusAccountID As String = String.Empty
    Public Property OciusAccountNo As String = String.Empty
    Public Property OciusUserID As String = String.Empty
    Public Property OciusUserPin As String = String.Empty
    Public Property PepperTerminalCode As String = String.Empty

    ''' <summary>The terminal's own receipt header, lines 1 to 5, printed instead of the site's when OverrideGlobalFlagsReceipt.</summary>
    Public Property OverrideGlobalFlagsReceipt As Boolean
    ''' <summary>
    ''' Declared (5), so it has six slots, 0 to 5; slot 0 is unused and GetReceiptHeaderText reads
    ''' only 1 to 5.
    ''' </summary>
    Public m_arrReceiptHeaderText(5) As String

    ''' <summary>The flag masks (Flags1, Flags2, Flags3) and the kitchen printer and video enable masks (KPFlags, KVFlags).</summary>
    Public Property Flags1 As Long
    Public Property Flags2 As Long
    Public Property Flags3 As Long
    Public Property KPFlags As Long
    Public Property KVFlags As Long

    ''' <summary>
    ''' And 63 keeps the shift inside a 64-bit Long: value 65 gives 65 And 63 = 1, bit 1 (value 2),
    ''' the same bit as 1, and -1 gives bit 63, the sign bit.
    ''' </summary>
    Private Shared Function BitOf(ByVal iValue As Integer) As Long
        Return 1L << (iValue And 63)
    End Function

    ''' <summary>
    ''' Tests one bit: for a flag of value 3 BitOf gives 8, so Flags1 = 12 returns True and Flags1 =
    ''' 4 returns False.
    ''' </summary>
    Public Function GetFlag1(ByVal eFlag As eFlags1) As Boolean
        Return (Flags1 And BitOf(eFlag)) <> 0
    End Function

    Public Function GetFlag2(ByVal eFlag As eFlags2) As Boolean
        Return (Flags2 And BitOf(eFlag)) <> 0
    End Function

    Public Function GetFlag3(ByVal eFlag As eFlags3) As Boolean
        Return (Flags3 And BitOf(eFlag)) <> 0
    End Function

    ''' <summary>
    ''' Indexed-property form of GetFlag1, for code that reads a flag as Flag1(x).
    ''' </summary>
    Public ReadOnly Property Flag1(ByVal eFlag As eFlags1) As Boolean
        Get
            Return GetFlag1(eFlag)
        End Get
    End Property

    Public ReadOnly Property Flag2(ByVal eFlag As eFlags2) As Boolean
        Get
            Return GetFlag2(eFlag)
        End Get
    End Property

    ''' <summary>
    ''' Or sets the bit and And Not clears it, keeping the other 63 bits: clearing value 3 from 12
    ''' gives 12 And Not 8 = 4.
    ''' </summary>
    Public Sub SetFlag1(ByVal eFlag As eFlags1, ByVal bValue As Boolean)
        Flags1 = If(bValue, Flags1 Or BitOf(eFlag), Flags1 And Not BitOf(eFlag))
    End Sub

    ''' <summary>
    ''' Same pattern as SetFlag1, applied to Flags3.
    ''' </summary>
    Public Sub SetFlag3(ByVal eFlag As eFlags3, ByVal bValue As Boolean)
        Flags3 = If(bValue, Flags3 Or BitOf(eFlag), Flags3 And Not BitOf(eFlag))
    End Sub

    Public Sub SetFlag2(ByVal eFlag As eFlags2, ByVal bValue As Boolean)
        Flags2 = If(bValue, Flags2 Or BitOf(eFlag), Flags2 And Not BitOf(eFlag))
    End Sub

    ''' <summary>Whether kitchen printer iPrinter (1 to 16) takes this terminal's orders.</summary>
    Public Function GetEnabledKPs(ByVal iPrinter As Integer) As Boolean
        ' Printer numbers are 1-based and bits 0-based: printer 1 is bit 0, so printers 1 and 3
        ' enabled make KPFlags 5; numbers above 64 wrap through BitOf.
        Return (KPFlags And BitOf(iPrinter - 1)) <> 0
    End Function

    Public Sub SetEnabledKPs(ByVal iPrinter As Integer, ByVal bEnabled As Boolean)
        ' Same 1-based mapping as GetEnabledKPs; enabling printer 2 on KPFlags 5 gives 5 Or 2 = 7.
        KPFlags = If(bEnabled, KPFlags Or BitOf(iPrinter - 1), KPFlags And Not BitOf(iPrinter - 1))
    End Sub

    ''' <summary>Whether kitchen video iVideo (1 to 16) takes this terminal's orders.</summary>
    Public Function GetEnabledKVs(ByVal iVideo As Integer) As Boolean
        ' Same layout as the printer mask: video 1 is bit 0 of KVFlags.
        Return (KVFlags And BitOf(iVideo - 1)) <> 0
    End Function

    Public Sub SetEnabledKVs(ByVal iVideo As Integer, ByVal bEnabled As Boolean)
        KVFlags = If(bEnabled, KVFlags Or BitOf(iVideo - 1), KVFlags And Not BitOf(iVideo - 1))
    End Sub

    Public Function GetReceiptHeaderText(ByVal iLine As Integer) As String
        ' Line numbers outside 1 to 5 return empty text instead of indexing the array.
        If iLine < 1 OrElse iLine > 5 Then Return String.Empty
        Return cUtilities.StringtoString(m_arrReceiptHeaderText(iLine))
    End Function

    ''' <summary>The trading day after BusinessDate.</summary>
    Public ReadOnly Property NextBusinessDate As Date
        Get
            ' .Date drops any time of day first, so the result is always midnight of the following
            ' day.
            Return BusinessDate.Date.AddDays(1)
        End Get
    End Property

    ''' <summary>The business date at the business day's own time: the start of the day the options set (BusDayStartHour, BusDayStartMin).</summary>
    Public Function CurrentBusinessDateTime() As Date
        ' Only the day, month and year of BusinessDate are used; hour and minute come from the
        ' global options, so a start of 06:30 gives BusinessDate at 06:30.
        Return cUtilities.MakeDate(BusinessDate.Day, BusinessDate.Month, BusinessDate.Year, cGlobalOptions.GetOption.BusDayStartHour, cGlobalOptions.GetOption.BusDayStartMin)
    End Function

    ''' <summary>For this session only: the quick-service keyboards (0 keeps the configured one).</summary>
    Public Sub OverrideQuickService(ByVal lTopKeyboard As Long, ByVal lBottomKeyboard As Long)
        ' Zero or a negative number leaves the keyboard as configured; the override is held in the
        ' same properties, so CreateCopy carries it along.
        If lTopKeyboard > 0 Then QuickServiceTopKeyboard = lTopKeyboard
        If lBottomKeyboard > 0 Then QuickServiceBottomKeyboard = lBottomKeyboard
    End Sub

    Public Sub OverrideDefaultKeyboardLevel(ByVal lKeyboard As Long)
        ' Same rule: only a positive keyboard number replaces the level.
        If lKeyboard > 0 Then DefaultKeyboardLevel = lKeyboard
    End Sub

    Public Sub OverrideDefaultFunctionBarPage(ByVal iPage As Integer)
        If iPage > 0 Then DefaultFunctionBarPage = iPage
    End Sub

    Public ReadOnly Property FormattedDescription As String
        Get
            ' EcrNo 3 with Description Bar gives "3 - Bar".
            Return EcrNo & " - " & Description
        End Get
    End Property

    Public ReadOnly Property FormattedDescriptionWithNo As String
        Get
            Return FormattedDescription
        End Get
    End Property

    Public ReadOnly Property FormattedDescriptionWithIP As String
        Get
            ' Appends the IP address in brackets; an empty IPAddress gives empty brackets.
            Return FormattedDescription & " (" & IPAddress & ")"
        End Get
    End Property

    Public ReadOnly Property MasterSlaveString As String
        Get
            Return cUsrTxt.Txt(If(IsMaster, "Master", "Slave"))
        End Get
    End Property

    Public ReadOnly Property OnLineString As String
        Get
            Return cUsrTxt.Txt(If(OnLine, "On-Line", "Off-Line"))
        End Get
    End Property

    Public ReadOnly Property PlatFormString As String
        Get
            ' Enum.ToString gives the member name, or the bare number for a value the enum does
            ' not define.
            Return Platform.ToString()
        End Get
    End Property

    Public ReadOnly Property FrameWorkString As String
        Get
            Return SoftwareFrameWork.ToString()
        End Get
    End Property

    Public ReadOnly Property PosModeDescription As String
        Get
            Return PosMode.ToString()
        End Get
    End Property

    Public ReadOnly Property DeviceTypeString As String
        Get
            Return cUsrTxt.Txt(If(IsHandHeld, "Hand Held", "Fixed Terminal"))
        End Get
    End Property

    ''' <summary>True for the same terminal: the same number and address.</summary>
    Public Function EcrMatch(ByVal objEcr As cECRRec) As Boolean
        ' The address comparison ignores case; both number and address must agree, whereas
        ' EcrNoOrIPSame needs only one of them.
        Return objEcr IsNot Nothing AndAlso objEcr.EcrNo = EcrNo AndAlso String.Compare(objEcr.IPAddress, IPAddress, True) = 0
    End Function

    ''' <summary>True when either the number or the address is the other terminal's.</summary>
    Public Function EcrNoOrIPSame(ByVal objEcr As cECRRec) As Boolean
        ' An empty own address never matches by address, so two records without addresses match
        ' only when their numbers are equal.
        Return objEcr IsNot Nothing AndAlso (objEcr.EcrNo = EcrNo OrElse (IPAddress.Length > 0 AndAlso String.Compare(objEcr.IPAddress, IPAddress, True) = 0))
    End Function

    ''' <summary>True when this terminal is on line on the other terminal's VLAN.</summary>
    Public Function OnLineVlanMatch(ByVal objEcr As cECRRec) As Boolean
        ' Only this record's OnLine is checked; the other record may be off line.
        Return OnLine AndAlso objEcr IsNot Nothing AndAlso objEcr.VLan = VLan
    End Function

    Public Function CreateCopy() As cECRRec
        ' MemberwiseClone is shallow, so without the next line the copy and the original would
        ' share one header-text array.
        Dim objCopy As cECRRec = CType(MemberwiseClone(), cECRRec)
        objCopy.m_arrReceiptHeaderText = CType(m_arrReceiptHeaderText.Clone(), String())
        Return objCopy
    End Function

    ''' <summary>Takes every setting of another terminal record.</summary>
    Public Sub InitFromEcrRec(ByVal objEcr As cECRRec)
        If objEcr Is Nothing Then Return
        ' NonPublic brings in the hidden backing fields of the auto-properties, so the properties
        ' are copied as well as the public fields.
        For Each objField As Reflection.FieldInfo In GetType(cECRRec).GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
            objField.SetValue(Me, objField.GetValue(objEcr))
        Next
        ' The loop copied the array reference; the clone gives this record its own header lines.
        m_arrReceiptHeaderText = CType(objEcr.m_arrReceiptHeaderText.Clone(), String())
    End Sub

    ''' <summary>Reads the terminal from the current row of the IRC table (columns as in EposDatabase.sql).</summary>
    Public Sub InitFromIRCDatabase(ByVal objIRC As cRecordset)
        ' Column names differ from property names in places (IpAddress, EcrOnLine, Location,
        ' VLanNo, LastTrackStoredTime); properties not read here keep their values.
        EcrNo = objIRC.IntValue("EcrNo")
        Description = objIRC.StringValue("Description")
        IPAddress = objIRC.StringValue("IpAddress")
        HostName = objIRC.StringValue("HostName")
        OnLine = objIRC.BoolValue("EcrOnLine")
        IsMaster = objIRC.BoolValue("IsMaster")
        IsHandHeld = objIRC.BoolValue("IsHandHeld")
        EcrLocation = objIRC.IntValue("Location")
        VLan = objIRC.IntValue("VLanNo")
        LicenceNo = objIRC.LongValue("LicenceNo")
        PosLinkVersion = objIRC.StringValue("PosLinkVersion")
        ReceiptPrinter = objIRC.IntValue("ReceiptPrinter")
        LastTableStoredTime = objIRC.DateValue("LastTrackStoredTime")
        ' Integer columns are cast straight to the enums, so a number the enum does not define is
        ' kept as that number.
        Platform = CType(objIRC.IntValue("Platform"), eNumPlatform)
        SoftwareFrameWork = CType(objIRC.IntValue("SoftwareFrameWork"), SoftwareFrameWorkTypes)
        PosMode = CType(objIRC.IntValue("PosMode"), eNumPosMode)
        DefaultKeyboardLevel = objIRC.LongValue("DefaultKeyboardLevel")
        DefaultPriceLevel = objIRC.IntValue("DefaultPriceLevel")
    End Sub

    ''' <summary>
    ''' The terminal as the IRC broadcasts carry it: its fields in DecodePacket's order, separated by
    ''' PACKET_SEPARATOR.
    ''' </summary>
    Public ReadOnly Property TCPSendString As String
        Get
            ' Positions here are the indexes DecodePacket reads (0 for EcrNo up to 17 for the
            ' ticks), so a field must sit at the same index in both; booleans go as 1 or 0, enums
            ' as numbers, the date as ticks.
            Return String.Join(PACKET_SEPARATOR, New String() {CStr(EcrNo), Description, IPAddress, If(IsMaster, "1", "0"), If(OnLine, "1", "0"),
                CStr(EcrLocation), CStr(VLan), PosLinkVersion, CStr(LicenceNo), CStr(ReceiptPrinter), If(IsHandHeld, "1", "0"), HostName,
                CStr(CInt(Platform)), CStr(CInt(SoftwareFrameWork)), CStr(CInt(PosMode)), CStr(DefaultKeyboardLevel), CStr(DefaultPriceLevel),
                LastTableStoredTime.Ticks.ToString()})
        End Get
    End Property

    ''' <summary>Reads the terminal from the fields of an IRC broadcast (TCPSendString split at its separator); missing fields stay as they are.</summary>
    Public Sub DecodePacket(ByVal arrFields As IList)
        If arrFields Is Nothing Then Return
        ' Field gives Nothing for an index past the list or a Nothing item, so a 12-field packet
        ' sets fields 0 to 11 and leaves Platform onwards unchanged.
        Dim Field As Func(Of Integer, String) = Function(i) If(i < arrFields.Count AndAlso arrFields(i) IsNot Nothing, arrFields(i).ToString(), Nothing)
        If Field(0) IsNot Nothing Then EcrNo = cUtilities.StringToInt(Field(0))
        If Field(1) IsNot Nothing Then Description = Field(1)
        If Field(2) IsNot Nothing Then IPAddress = Field(2)
        ' The 1 or 0 that TCPSendString writes is turned back into a Boolean by
        ' cUtilities.StringToBool.
        If Field(3) IsNot Nothing Then IsMaster = cUtilities.StringToBool(Field(3))
        If Field(4) IsNot Nothing Then OnLine = cUtilities.StringToBool(Field(4))
        If Field(5) IsNot Nothing Then EcrLocation = cUtilities.StringToInt(Field(5))
        If Field(6) IsNot Nothing Then VLan = cUtilities.StringToInt(Field(6))
        If Field(7) IsNot Nothing Then PosLinkVersion = Field(7)
        If Field(8) IsNot Nothing Then LicenceNo = cUtilities.StringToLong(Field(8))
        If Field(9) IsNot Nothing Then ReceiptPrinter = cUtilities.StringToInt(Field(9))
        If Field(10) IsNot Nothing Then IsHandHeld = cUtilities.StringToBool(Field(10))
        If Field(11) IsNot Nothing Then HostName = Field(11)
        If Field(12) IsNot Nothing Then Platform = CType(cUtilities.StringToInt(Field(12)), eNumPlatform)
        If Field(13) IsNot Nothing Then SoftwareFrameWork = CType(cUtilities.StringToInt(Field(13)), SoftwareFrameWorkTypes)
        If Field(14) IsNot Nothing Then PosMode = CType(cUtilities.StringToInt(Field(14)), eNumPosMode)
        If Field(15) IsNot Nothing Then DefaultKeyboardLevel = cUtilities.StringToLong(Field(15))
        If Field(16) IsNot Nothing Then DefaultPriceLevel = cUtilities.StringToInt(Field(16))
        ' Field 17 is the tick count TCPSendString writes, turned back into a date.
        If Field(17) IsNot Nothing Then LastTableStoredTime = cUtilities.DateFromTicks(cUtilities.StringToLong(Field(17)))
    End Sub

    ''' <summary>Names flag set iSet's flags (1: eFlags1, 2: eFlags2, 3: eFlags3) in the flags control, each at its bit.</summary>
    Public Sub InitFlags(ByVal iSet As Integer, ByVal objFlags As CustomControl.FlagsControl)
        Dim objEnum As Type = Nothing
        Select Case iSet
            Case 1 : objEnum = GetType(eFlags1)
            Case 2 : objEnum = GetType(eFlags2)
            Case 3 : objEnum = GetType(eFlags3)
        End Select
        ' An iSet other than 1 to 3, or no control, returns before the descriptions are cleared,
        ' leaving the control as it was.
        If objEnum Is Nothing OrElse objFlags Is Nothing Then Return
        objFlags.ClearFlagDescriptions()
        ' A setting under several names shows the first name the enum declares for it.
        Dim arrNamed(63) As Boolean
        ' Public and Static select only the enum's members; its instance value__ field is left
        ' out.
        For Each objField As Reflection.FieldInfo In objEnum.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            ' The same And 63 as BitOf, so each member lands on the bit its flag tests.
            Dim iBit As Integer = CInt(objField.GetValue(Nothing)) And 63
            If Not arrNamed(iBit) Then
                ' Control positions are 1-based: bit 0 is shown at position 1.
                objFlags.SetFlagText(iBit + 1, cUsrTxt.Txt(objField.Name))
                arrNamed(iBit) = True
            End If
        Next
    End Sub

    Public Shared Sub InitPosModeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        ' Fills the combo from the enum through cUtilities.InitEnumCombo, as the next two methods
        ' do for their own enums.
        cUtilities.InitEnumCombo(objCombo, GetType(eNumPosMode))
    End Sub

    Public Shared Sub InitBillMgrClerkTYpe(ByVal objCombo As CustomControl.ComboBoxEx)
        cUtilities.InitEnumCombo(objCombo, GetType(eBillMgrClerkType))
    End Sub

    ''' <summary>The terminal settings the change-flags function can set, one item each (ItemData: the option).</summary>
    Public Sub InitChangeFlagsCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        cUtilities.InitEnumCombo(objCombo, GetType(eChangeFlagOptions))
    End Sub

End Class
