''' <summary>This terminal's own configuration (TerminalConfig table: one row), read into and saved from its cECRRec.</summary>
Public Class cTerminalConfig
    Inherits cRecordset

    ''' <summary>Whether sales at this terminal must be on a table.</summary>
    Public Enum eCompulsoryTables
        ''' <summary>
        ''' Stored as an integer in the CompulsoryTables column, so eNotCompulsory is 0 and
        ''' eCompulsory is 1; LoadEcrRec casts the stored number with CType, which keeps any other
        ''' number unchanged rather than rejecting it.
        ''' </summary>
        eNotCompulsory
        eCompulsory
    End Enum

    ''' <summary>The customer display at the rear of this terminal.</summary>
    Public Enum eRearLCDDisplayType
        ''' <summary>
        ''' Its values run 0 to 2; in this file it only fills the combo in InitRearLCDDisplayType,
        ''' and neither LoadEcrRec nor SaveEcrRec reads or writes a column of this type.
        ''' </summary>
        eNone
        eTwoLineDisplay
        eRearScreen
    End Enum

    Public Sub New()
        MyBase.New("TerminalConfig")
        ' Besides binding the base recordset to TerminalConfig, registers this table under the
        ' configuration program option, with frmConfig as the form that sets it up and CanSend
        ' set.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.optConfiguration, .Description = "Terminal Configuration", .SetupForm = "frmConfig", .CanSend = True})
    End Sub

    ''' <summary>Fills objEcrRec (made when Nothing) from the current row (or the row being added), the terminal's row when none is open, its address from its IRC row; objEcrRec stays Nothing when there is no row.</summary>
    Public Sub LoadEcrRec(ByVal szAppPath As String, ByRef objEcrRec As cECRRec)
        ' Find is tried only when the recordset is at EOF with nothing pending, so an open row, or
        ' a row just added with AddNew and not yet updated, is read as it stands. If Find also
        ' fails, the return happens before objEcrRec is touched, so a caller's existing record
        ' keeps all its values.
        If EOF AndAlso Not DataHasChanged() AndAlso Not Find(String.Empty, True) Then Return
        ' A record passed in is reused, not replaced, so any property this method doesn't set
        ' keeps whatever value it held before.
        If objEcrRec Is Nothing Then objEcrRec = New cECRRec
        With objEcrRec
            .EcrNo = IntValue("EcrNo")
            ' EcrNo must be read first because it keys the IRC cache lookup; when the cache has no
            ' row for it, IPAddress is left at its previous value.
            Dim objIRCRec As cECRRec = New cIRCFile().FindCache(.EcrNo)
            If objIRCRec IsNot Nothing Then .IPAddress = objIRCRec.IPAddress
            .Description = StringValue("EcrDescription")
            .IsMaster = BoolValue("IsMaster")
            .EcrLocation = IntValue("Location")
            .VLan = IntValue("VLanNo")
            .EcrModel = CType(IntValue("TillModel"), cECRRec.eTillModels)
            .PosMode = CType(IntValue("PosMode"), cECRRec.eNumPosMode)
            ' BusinessDay is read only when the field holds a value; otherwise BusinessDate keeps
            ' its earlier value. The .Date drops any time of day, so 14:30 on a day loads as
            ' midnight of that day.
            If GetField("BusinessDay", Nothing) IsNot Nothing Then .BusinessDate = DateValue("BusinessDay").Date
            .RoomSiteID = LongValue("RoomSiteID")
            .LicenceNo = LongValue("LicenceNo")
            .ReceiptPrinter = IntValue("ReceiptPrinter")
            .DefaultPriceLevel = IntValue("DefaultPriceLevel")
            .DefaultSeatArea = LongValue("DefaultSeatArea")
            .DefaultKeyboardLevel = LongValue("DefaultKeyboardLevel")
            .DefaultFloorPlanLevel = LongValue("DefaultFloorPlan")
            .DefaultFunctionBarPage = IntValue("DefaultFunctionBarPage")
            .DefaultPaymentScreenPage = LongValue("DefaultPaymentScreenPage")
            .MainMenuKeyboard = LongValue("MainMenuKeyboard")
            .QuickServiceTopKeyboard = LongValue("QSTopKeyboard")
            .QuickServiceBottomKeyboard = LongValue("QSBottomKeyboard")
            .KioskTableNo = LongValue("KioskTableNo")
            ' This value is written straight into the record's field rather than through a
            ' property, and SaveEcrRec reads the same field back.
            .m_lDefaultEFTDeviceNo = LongValue("DefaultEFTDevice")
            .ClerkLogoffAfterSale = CType(IntValue("ClerkLogoffAfterSale"), cECRRec.eClerkLogoffAfterSale)
            .ClerkLogonLoadsTablePlan = CType(IntValue("ClerkLogonLoadsTablePlan"), cECRRec.eClerkLogonLoadsTablePlan)
            ' The cast uses this class's own eCompulsoryTables, not an enum of cECRRec.
            .CompulsoryTables = CType(IntValue("CompulsoryTables"), eCompulsoryTables)
            .ScreenSaverTimeout = IntValue("ScreenSaverStartTime")
            .ClerkTimeOut = IntValue("ClerkTimeOut")
            .HandHeldQtrScreen = BoolValue("HandHeldQtrScreen")
            .KeyGap = IntValue("KeyGap")
            .FontSize = IntValue("FontSize")
            .HeaderFontSize = IntValue("HeaderFontSize")
            .JournalFontSize = IntValue("JournalFontSize")
            .RearJournalFontSize = IntValue("RearJournalFontSize")
            .SubTotalFontSize = IntValue("SubTotalFontSize")
            .KeyTextFontSize = IntValue("KeyTextFontSize")
            .ButtonTheme = CType(IntValue("ButtonTheme"), CustomControl.fsButton.Themes)
            .LocalApp1 = StringValue("LocalApp1")
            .BillManagerEFTSystem = CType(IntValue("BillManagerEFTSystem"), cECRRec.eEFTBillSystem)
            .BillManagerClerkType = CType(IntValue("BillManagerClerkType"), cECRRec.eBillMgrClerkType)
            .BillManagerCashMediaNo = IntValue("BillManagerCashMediaNo")
            ' The column name and the property name differ (BillManagerMediaNo against
            ' BillManagerEFTMediaNo); SaveEcrRec uses the same pairing, and both must change
            ' together.
            .BillManagerEFTMediaNo = IntValue("BillManagerMediaNo")
            .BillManagerPrinterNo = IntValue("BillManagerPrinterNo")
            .BillManagerIP = StringValue("BillManagerIP")
            .BillManagerPortNo = IntValue("BillManagerPortNo")
            .BillManagerTimeout = IntValue("BillManagerTimeout")
            .BillManagerRetrys = IntValue("BillManagerRetrys")
            .BilManagerEFTBillReleaseTimeout = IntValue("BilManagerEFTBillReleaseTimeout")
            .MasterConnectRetrys = IntValue("MasterConnectAutoRetrys")
            .OciusAccountID = StringValue("OciusAccountID")
            .OciusAccountNo = StringValue("OciusAccountNo")
            .OciusUserID = StringValue("OciusUserID")
            .OciusUserPin = StringValue("OciusUserPin")
            .PepperTerminalCode = StringValue("PepperTerminalCode")
            .OverrideGlobalFlagsReceipt = BoolValue("OverrideGlobalFlagsReceipt")
            For iLine As Integer = 1 To 5
                ' Fills indexes 1 to 5 of the header array from ReceiptHeader1 to ReceiptHeader5,
                ' so the array needs an upper bound of at least 5; index 0 is never touched here.
                .m_arrReceiptHeaderText(iLine) = StringValue("ReceiptHeader" & iLine)
            Next
            ' The flag columns are copied whole as longs; no bit is tested or decoded in this
            ' method.
            .Flags1 = LongValue("Flags1")
            .Flags2 = LongValue("Flags2")
            .Flags3 = LongValue("Flags3")
            .KPFlags = LongValue("EnabledPrinters")
            .KVFlags = LongValue("EnabledKVs")
        End With
    End Sub

    ''' <summary>Writes a terminal's settings to its row, adding the row when there is none.</summary>
    Public Function SaveEcrRec(ByVal objEcrRec As cECRRec) As Boolean
        ' Edits the row that Find locates and adds a row only when there is none, so saving again
        ' updates that row instead of adding another.
        If Find(String.Empty, False) Then Edit() Else AddNew()
        With objEcrRec
            ' Writing EcrNo changes which terminal the row belongs to; LoadEcrRec later uses this
            ' number to look up the IP address.
            SetFields("EcrNo", .EcrNo)
            SetFields("EcrDescription", .Description)
            SetFields("IsMaster", .IsMaster)
            SetFields("Location", .EcrLocation)
            SetFields("VLanNo", .VLan)
            SetFields("TillModel", .EcrModel)
            SetFields("PosMode", .PosMode)
            ' Written every time, while LoadEcrRec reads it back only when the field holds a
            ' value.
            SetFields("BusinessDay", .BusinessDate)
            SetFields("RoomSiteID", .RoomSiteID)
            SetFields("LicenceNo", .LicenceNo)
            SetFields("ReceiptPrinter", .ReceiptPrinter)
            SetFields("DefaultPriceLevel", .DefaultPriceLevel)
            SetFields("DefaultSeatArea", .DefaultSeatArea)
            SetFields("DefaultKeyboardLevel", .DefaultKeyboardLevel)
            SetFields("DefaultFloorPlan", .DefaultFloorPlanLevel)
            SetFields("DefaultFunctionBarPage", .DefaultFunctionBarPage)
            SetFields("DefaultPaymentScreenPage", .DefaultPaymentScreenPage)
            SetFields("MainMenuKeyboard", .MainMenuKeyboard)
            SetFields("QSTopKeyboard", .QuickServiceTopKeyboard)
            SetFields("QSBottomKeyboard", .QuickServiceBottomKeyboard)
            SetFields("KioskTableNo", .KioskTableNo)
            ' Reads the same field of the record that LoadEcrRec sets directly from
            ' DefaultEFTDevice.
            SetFields("DefaultEFTDevice", .m_lDefaultEFTDeviceNo)
            SetFields("ClerkLogoffAfterSale", .ClerkLogoffAfterSale)
            SetFields("ClerkLogonLoadsTablePlan", .ClerkLogonLoadsTablePlan)
            SetFields("CompulsoryTables", .CompulsoryTables)
            SetFields("ScreenSaverStartTime", .ScreenSaverTimeout)
            SetFields("HandHeldQtrScreen", .HandHeldQtrScreen)
            SetFields("KeyGap", .KeyGap)
            SetFields("FontSize", .FontSize)
            SetFields("HeaderFontSize", .HeaderFontSize)
            SetFields("JournalFontSize", .JournalFontSize)
            SetFields("RearJournalFontSize", .RearJournalFontSize)
            SetFields("SubTotalFontSize", .SubTotalFontSize)
            SetFields("KeyTextFontSize", .KeyTextFontSize)
            SetFields("ButtonTheme", .ButtonTheme)
            SetFields("LocalApp1", .LocalApp1)
            SetFields("BillManagerEFTSystem", .BillManagerEFTSystem)
            SetFields("BillManagerClerkType", .BillManagerClerkType)
            SetFields("BillManagerCashMediaNo", .BillManagerCashMediaNo)
            SetFields("BillManagerMediaNo", .BillManagerEFTMediaNo)
            SetFields("BillManagerPrinterNo", .BillManagerPrinterNo)
            SetFields("BillManagerIP", .BillManagerIP)
            SetFields("BillManagerPortNo", .BillManagerPortNo)
            SetFields("BillManagerTimeout", .BillManagerTimeout)
            SetFields("BillManagerRetrys", .BillManagerRetrys)
            SetFields("MasterConnectAutoRetrys", .MasterConnectRetrys)
            SetFields("OciusAccountID", .OciusAccountID)
            SetFields("OciusAccountNo", .OciusAccountNo)
            SetFields("OciusUserID", .OciusUserID)
            SetFields("OciusUserPin", .OciusUserPin)
            SetFields("PepperTerminalCode", .PepperTerminalCode)
            SetFields("OverrideGlobalFlagsReceipt", .OverrideGlobalFlagsReceipt)
            For iLine As Integer = 1 To 5
                ' Mirrors the load loop: array indexes 1 to 5 go to ReceiptHeader1 to
                ' ReceiptHeader5.
                SetFields("ReceiptHeader" & iLine, .m_arrReceiptHeaderText(iLine))
            Next
            SetFields("Flags1", .Flags1)
            SetFields("Flags2", .Flags2)
            SetFields("Flags3", .Flags3)
            SetFields("EnabledPrinters", .KPFlags)
            SetFields("EnabledKVs", .KVFlags)
        End With
        ' Update's result is kept before Close, so the recordset is closed whether or not the
        ' write succeeded, and the caller still learns the outcome.
        Dim bOK As Boolean = Update()
        Close()
        Return bOK
    End Function

    ''' <summary>Writes whether this terminal is the master after the tracking master changed.</summary>
    Public Function UpdateConfig(ByVal objEcrRec As cECRRec) As Boolean
        ' Unlike SaveEcrRec, this never adds a row: with none found it closes the recordset and
        ' reports False.
        If Not Find(String.Empty, False) Then
            Close()
            Return False
        End If
        ' IsMaster is the only column this method sets; every other column of the row is left as
        ' it was.
        SetFields("IsMaster", objEcrRec.IsMaster)
        Dim bOK As Boolean = Update()
        Close()
        Return bOK
    End Function

    Public Shared Sub InitClerkLogoff(ByVal objCombo As CustomControl.ComboBoxEx)
        ' Each of these combo fillers first calls StartCombo with an empty string and then adds
        ' the items of one enum type; a new choice list of the same kind needs only another sub of
        ' this shape.
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cECRRec.eClerkLogoffAfterSale))
    End Sub

    Public Shared Sub InitClerkLogonLoadsPlan(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cECRRec.eClerkLogonLoadsTablePlan))
    End Sub

    Public Shared Sub InitComEFTBillSystem(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cECRRec.eEFTBillSystem))
    End Sub

    Public Shared Sub InitCompulsoryTables(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eCompulsoryTables))
    End Sub

    Public Shared Sub InitRearLCDDisplayType(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eRearLCDDisplayType))
    End Sub

    Public Shared Sub InitTillModelCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cECRRec.eTillModels))
    End Sub

    ''' <summary>A till model's name in words.</summary>
    Public Shared Function ModelDisplayString(ByVal eModel As cECRRec.eTillModels) As String
        ' EnumText gives the text for the model, the same source that supplies the names for other
        ' enum values.
        Return EnumText(eModel)
    End Function

End Class
