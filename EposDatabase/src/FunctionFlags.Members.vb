' Declares the option classes of the function keys; each record constructor calls Map to tie its
' public fields to the record's six slots: two drop-downs, two numbers and two texts. The
' parameterless constructor passes Nothing, so Map only registers the slots and the fields keep
' their defaults, the state the setup screen starts from for a new key. Given a record, each
' mapped field is filled at once. Drop-downs store an enum member's number, so a member's position
' is what saved records mean by it. A nested enum named Flags names the bits the flags control
' shows.
Namespace FunctionFlags

    Partial Public Class cAddBarcode
        ''' <summary>
        ''' MyClass.New runs this class's record constructor with Nothing, so a key made without a
        ''' record still registers its slots, which the setup screen's Init methods and SetDefaults
        ''' look up.
        ''' </summary>
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Map looks the field up by this exact name with Type.GetField, which finds public
            ' fields only; a renamed or misspelt field gives Nothing, and Map fails on
            ' objField.FieldType when the key is built.
            Map(eSlot.eDropDown1, "m_iSalesGroup", "Sales Group")
        End Sub

    End Class

    Partial Public Class cAddBill
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            ' With no Map call, FindMap returns Nothing for every slot, so ShowSlot hides each
            ' value input with its label and SetDefaults selects nothing in either drop-down.
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cAddCustomer
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            ' The record supplies only m_lFlag1, through the base constructor, so GetFlag still
            ' answers from the record's flag mask.
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cAddGiftCard
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Chosen in drop-down 1 by its number: a record with m_lDropDownVal1 = 1 gives eToggle and
        ''' 2 gives StockLink; 0, or a key without a record, gives eCommerceOne.
        ''' </summary>
        Public m_eGiftCardType As eGiftCardType

        Public Enum eGiftCardType
            eCommerceOne
            eToggle
            StockLink
        End Enum

        ''' <summary>
        ''' The Flags attribute makes InitFlags1 number each member by its bit position, log2 of the
        ''' value plus one, so eDiscountFromOtherPayment (1) shows as flag 1, and GetFlag with mask
        ''' 1 tests that bit of m_lFlag1.
        ''' </summary>
        <Flags> Public Enum Flags
            eDiscountFromOtherPayment = 1
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' The record's first number goes into m_dValue through Convert.ChangeType with the
            ' invariant culture; the order of the two Map calls doesn't matter, because each slot
            ' is looked up by its eSlot value.
            Map(eSlot.eDoubleValue1, "m_dValue", "Value")
            Map(eSlot.eDropDown1, "m_eGiftCardType", "Gift Card Type")
        End Sub

    End Class

    Partial Public Class cAddLoyaltyPoints
        Inherits cBaseFunctionFlags

        Public m_ePointsSystem As enumPointsSystem

        ''' <summary>
        ''' Points systems are stored by position: Birdi 0, Pepper 1, WiserCard 2. Enum.ToObject
        ''' doesn't check the range, so a stored 5 still converts, to a value with no member name.
        ''' </summary>
        Public Enum enumPointsSystem
            Birdi
            Pepper
            WiserCard
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_ePointsSystem", "Points System")
        End Sub

    End Class

    Partial Public Class cAddMember
        Inherits cBaseFunctionFlags

        Public m_eMemberType As eMemberTypes

        ''' <summary>
        ''' eLogicGroupLoyalty is 0 and eThankQ is 1; appending members keeps what saved records
        ''' mean, while inserting or reordering members shifts it.
        ''' </summary>
        Public Enum eMemberTypes
            eLogicGroupLoyalty
            eThankQ
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eMemberType", "Member Type")
        End Sub

    End Class

    Partial Public Class cAllocateBioMetricDevice
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' No choice type is passed, so InitCombo takes the list from m_iFingers' declared
            ' type: the members for an enum, No and Yes (0 and 1) for a Boolean, else the numbers
            ' 0 to 99.
            Map(eSlot.eDropDown1, "m_iFingers", "Fingers")
        End Sub

    End Class

    Partial Public Class cAllocateClerkDevice
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cAllocateClerkPin
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' A stored m_lDropDownVal1 of 4 reaches m_iMinDigits converted to the field's type,
            ' and InitSetupScreen selects the item whose ItemData is 4.
            Map(eSlot.eDropDown1, "m_iMinDigits", "Min Digits")
        End Sub

    End Class

    Partial Public Class cAllocateClerkSettings
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' DrawerFlags is passed as the choices, so the drop-down lists its members whatever
            ' m_iOpensDrawer's own type is; Map and ComboChanged convert the chosen number to the
            ' field's type.
            Map(eSlot.eDropDown1, "m_iOpensDrawer", "Opens Drawer", GetType(DrawerFlags))
        End Sub

    End Class

    Partial Public Class cAllocatePLUToKeyboardFlags
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' ComboChanged writes a choice made on the setup screen straight into
            ' m_lAdjustmentGroup; it does not touch the function record.
            Map(eSlot.eDropDown1, "m_lAdjustmentGroup", "Adjustment Group")
        End Sub

    End Class

    Partial Public Class cAutoSetPrinterGroup
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' A key built without a record leaves m_lPrinterGroup at the field's default, because
            ' Map returns before it reads any slot.
            Map(eSlot.eDropDown1, "m_lPrinterGroup", "Printer Group")
        End Sub

    End Class

    ''' <summary>The program backup key: the folder the backup is written to (the key's first text value).</summary>
    Public Class cBackupProgram
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Starts empty, and stays empty for a key made without a record, because Map returns
        ''' before it reads any slot.
        ''' </summary>
        Public m_szFolder As String = String.Empty

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' The text slot goes through Convert.ChangeType to String, so the record's
            ' m_szStringVal1 is taken as it is; InitStringValue1 shows the input captioned Folder.
            Map(eSlot.eStringValue1, "m_szFolder", "Folder")
        End Sub

    End Class

    ''' <summary>The database backup key: like the program backup key, the folder the backup is written to.</summary>
    Public Class cBackupSQLDatabase
        Inherits cBackupProgram

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            ' Passing the record up runs cBackupProgram's Map, and GetField finds the inherited
            ' public m_szFolder, so this kind shows the same Folder input.
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cBrightNess
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' The combo offers whatever list m_iLevel's type calls for, and SetDefaults selects
            ' its first item for a new key.
            Map(eSlot.eDropDown1, "m_iLevel", "Level")
        End Sub

    End Class

    Partial Public Class cBuzzPager
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPager", "Pager")
        End Sub

    End Class

    Partial Public Class cCaptureCreditCardDetails
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Two number slots: the record's first number becomes m_dPreAuthIncrement and its
            ' second becomes m_dPreAuthValue.
            Map(eSlot.eDoubleValue1, "m_dPreAuthIncrement", "Pre Auth Increment")
            Map(eSlot.eDoubleValue2, "m_dPreAuthValue", "Pre Auth Value")
        End Sub

    End Class

    Partial Public Class cCashDec
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' This is the same DrawerFlags list as in cAllocateClerkSettings, cCashLift,
            ' cEnterFloat and cNOSale, so a member added to DrawerFlags appears in all five
            ' drop-downs.
            Map(eSlot.eDropDown1, "m_iOpensDrawer", "Opens Drawer", GetType(DrawerFlags))
        End Sub

    End Class

    Partial Public Class cCashLift
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iOpensDrawer", "Opens Drawer", GetType(DrawerFlags))
        End Sub

    End Class

    Partial Public Class cChangeDefaultKeyboard
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lKeyboard", "Keyboard")
        End Sub

    End Class

    Partial Public Class cChangeLanguage
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The field is an enum from cUsrTxt, so InitCombo hands cUsrTxt.eCountrys to
        ''' InitEnumCombo, and the record's number selects a member of that enum.
        ''' </summary>
        Public m_eCountry As cUsrTxt.eCountrys

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eCountry", "Country")
        End Sub

    End Class

    Partial Public Class cChangePrintGroup
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPrintGroup", "Print Group")
        End Sub

    End Class

    Partial Public Class cChangeQuickServiceKeyboards
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lBottomKeyboard", "Bottom Keyboard")
            ' Drop-down 1 holds the bottom keyboard and drop-down 2 the top one, so the record's
            ' m_lDropDownVal1 is the bottom keyboard.
            Map(eSlot.eDropDown2, "m_lTopKeyboard", "Top Keyboard")
        End Sub

    End Class

    Partial Public Class cChangeTrackOwner
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cCharityDonation
        Inherits cBaseFunctionFlags

        Public m_eRoundMethod As eRoundMethod
        Public m_dValue As Double

        ''' <summary>
        ''' AddValue is stored as 0 and RoundUp as 1.
        ''' </summary>
        Public Enum eRoundMethod
            AddValue
            RoundUp
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eRoundMethod", "Round Method")
            ' The record's first number, e.g. 0.5, becomes m_dValue unchanged through
            ' Convert.ChangeType to Double.
            Map(eSlot.eDoubleValue1, "m_dValue", "Value")
        End Sub

    End Class

    Partial Public Class cCheckCashLessBalance
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The choices come from cOptionsRec.eCashLessSystem, so this key and the options record
        ''' read the same numbers.
        ''' </summary>
        Public m_eCashLessType As cOptionsRec.eCashLessSystem

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eCashLessType", "Cash Less Type")
        End Sub

    End Class

    Partial Public Class cCheckGiftCardBalance
        Inherits cBaseFunctionFlags

        Public m_eGiftCardType As eGiftCardSystem

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' The type comes from eGiftCardSystem, a differently named enum from cAddGiftCard's
            ' nested eGiftCardType, so the same stored number can mean different systems in the
            ' two keys.
            Map(eSlot.eDropDown1, "m_eGiftCardType", "Gift Card Type")
        End Sub

    End Class

    Partial Public Class cCheckLoyaltyBalance
        Public m_eLoyaltyType As eLoyaltyType

        ''' <summary>
        ''' Five loyalty systems are stored by position: e5 0, eAtreemo 1, eCDS 2, eGivex 3,
        ''' ePlayTechNeon 4.
        ''' </summary>
        Public Enum eLoyaltyType
            e5
            eAtreemo
            eCDS
            eGivex
            ePlayTechNeon
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eLoyaltyType", "Loyalty Type")
        End Sub

    End Class

    Partial Public Class cCheckRoomBalance
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cCheckStockBalance
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iSalesGroup", "Sales Group")
        End Sub

    End Class

    Partial Public Class cComplimentary
        Public m_eValueType As eCompValueType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iCompReason", "Comp Reason")
            ' Drop-down 2 holds the value type and drop-down 1 the comp reason; Map converts each
            ' to its own field's type.
            Map(eSlot.eDropDown2, "m_eValueType", "Value Type")
        End Sub

    End Class

    Partial Public Class cCustomerAllergens
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cCustomerValidation
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cDeductEmployeeBalance
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lMediaNo", "Media No")
        End Sub

    End Class

    Partial Public Class cDepositTaken
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Preset Value is the record's first number; InitDoubleValue1 shows its input, while
            ' the second number's input stays hidden.
            Map(eSlot.eDoubleValue1, "m_dPresetValue", "Preset Value")
        End Sub

    End Class

    Partial Public Class cDRSPaidOut
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDoubleValue1, "m_dValue", "Value")
            ' m_dValue fills from the first number and m_lMediaRestriction from drop-down 1;
            ' drop-down 2 and both texts stay hidden.
            Map(eSlot.eDropDown1, "m_lMediaRestriction", "Media Restriction")
        End Sub

    End Class

    Partial Public Class cDutchPrint
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cEditPluFlags
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cEditTerminalConfig
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Drop-down 1 picks one of cECRRec.eChangeFlagOptions, and the record's number is turned
        ''' into that enum.
        ''' </summary>
        Public m_eOption As cECRRec.eChangeFlagOptions
        ''' <summary>The option's text value (the value it sets, where the option takes text).</summary>
        Public m_szStringVal1 As String = String.Empty

        <Flags> Public Enum Flags
            ''' <summary>
            ''' ePermanentChange is bit value 1, shown as flag 1 and tested by GetFlag with mask 1
            ''' against the record's m_lFlag1.
            ''' </summary>
            ePermanentChange = 1
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eOption", "Option")
            ' The record's first text value fills this field when the key is built; ComboChanged
            ' never writes to it.
            Map(eSlot.eStringValue1, "m_szStringVal1", "Value")
        End Sub

    End Class

    Partial Public Class cEFTBillLodging
        Public m_eEFTSystem As eEFTBillSystem

        Public Enum eEFTBillSystem
            ''' <summary>
            ''' A single member, Verifone, stored as 0, which is also the field's default for a key
            ''' built without a record.
            ''' </summary>
            Verifone
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lMediaNo", "Media No")
            ' Server IP is a text slot, so the record's first text value lands in m_szServerIP as
            ' it is.
            Map(eSlot.eStringValue1, "m_szServerIP", "Server IP")
            Map(eSlot.eDropDown2, "m_eEFTSystem", "EFTSystem")
        End Sub

    End Class

    Partial Public Class cEMailReport
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' The batch report number comes from drop-down 1, and the address comes from the first
            ' text value as stored, with no check of its form.
            Map(eSlot.eDropDown1, "m_lBatchReportNo", "Batch Report No")
            Map(eSlot.eStringValue1, "m_szEmailToAddress", "Email To Address")
        End Sub

    End Class

    Partial Public Class cEmployeeRewards
        Inherits cBaseFunctionFlags

        Public m_eSearchType As eEmployeeSearchType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eSearchType", "Search Type")
        End Sub

    End Class

    Partial Public Class cEnableDisableTimedEvent
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iType", "Type")
            Map(eSlot.eDropDown2, "m_lEventNo", "Event No")
        End Sub

    End Class

    Partial Public Class cEnterFloat
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iOpensDrawer", "Opens Drawer", GetType(DrawerFlags))
        End Sub

    End Class

    Partial Public Class cErrorCorrect
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class ceServiceEFTReport
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Shares cOciusReport.eOciusReports with cOciusReport, cPaySenseReport, cSagePayReport and
        ''' cWorldPayReport, so a change to that enum changes the report each of these keys stores.
        ''' </summary>
        Public m_eReportType As cOciusReport.eOciusReports

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eReportType", "Report Type")
        End Sub

    End Class

    Partial Public Class cExternalAPIFunction
        Inherits cBaseFunctionFlags

        Public m_eMethod As eAPIMethod

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eMethod", "Method")
        End Sub

    End Class

    Partial Public Class cExtraCharge
        Public m_eValueType As ePromptType

        ''' <summary>
        ''' AlwaysUseFunctionValue is stored as 0 and PromptQty as 1; m_dValue comes from the first
        ''' number slot.
        ''' </summary>
        Public Enum ePromptType
            AlwaysUseFunctionValue
            PromptQty
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDoubleValue1, "m_dValue", "Value")
            Map(eSlot.eDropDown1, "m_eValueType", "Value Type")
        End Sub

    End Class

    Partial Public Class cHoldResume
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Printer group goes in drop-down 1 and type in drop-down 2; InitSetupScreen sets each
            ' only when its combo was passed to InitCombo1 or InitCombo2 and its slot is mapped.
            Map(eSlot.eDropDown1, "m_iPrinterGroup", "Printer Group")
            Map(eSlot.eDropDown2, "m_iType", "Type")
        End Sub

    End Class

    Partial Public Class cInstantKPMessage
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iKPMessageNo", "KPMessage No")
            ' Override Printer Enablement has no choice type, so a numeric field lists 0 to 99 and
            ' a Boolean field lists No and Yes.
            Map(eSlot.eDropDown2, "m_iOverridePrinterEnablement", "Override Printer Enablement")
        End Sub

    End Class

    Partial Public Class cIntelligentMedia
        Inherits cBaseFunctionFlags

        Public m_eType As eIntelligentTypes

        ''' <summary>
        ''' These ten members are distinct stored values, even where two names look alike: a
        ''' record's 2 gives Next100, while its 6 gives eNext100.
        ''' </summary>
        Public Enum eIntelligentTypes
            Exact
            Next10
            Next100
            Next500
            Next1000
            eNext10
            eNext100
            eNext500
            eNext1000
            eNextNote
        End Enum

        <Flags> Public Enum Flags
            ''' <summary>
            ''' GetFlag(Flags.fUseCurrencySymbol) tests bit value 1 of the record's flag mask.
            ''' </summary>
            fUseCurrencySymbol = 1
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lMediaNo", "Media No")
            ' InitSetupScreen selects the media number from m_lDropDownVal1 and the type from
            ' m_lDropDownVal2.
            Map(eSlot.eDropDown2, "m_eType", "Type")
        End Sub

    End Class

    Partial Public Class cKPRedirect
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cKVCourseAway
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPrintGroup", "Print Group")
        End Sub

    End Class

    Partial Public Class cKVRedirect
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cLaunchApp
        Public m_eOSKType As eOSKType

        ''' <summary>
        ''' Methods is used here only as the choice list for m_iMethod, so MANUAL_ENTRY is stored as
        ''' 0 and LOCAL_APP1 as 1.
        ''' </summary>
        Public Enum Methods
            MANUAL_ENTRY
            LOCAL_APP1
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iMethod", "Method", GetType(Methods))
            Map(eSlot.eStringValue1, "m_szAppPath", "App Path")
            Map(eSlot.eStringValue2, "m_szArgs", "Args")
            ' All four of these slots are used: method and on-screen keyboard type in the
            ' drop-downs, application path and arguments in the two text values.
            Map(eSlot.eDropDown2, "m_eOSKType", "OSKType")
        End Sub

    End Class

    Partial Public Class cLedgerSettlement
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cLinkCheckedInCustomer
        Inherits cBaseFunctionFlags

        Public m_eMode As cMediaRec.eNumMediaTypes

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Mode choices come from cMediaRec.eNumMediaTypes, so that enum's numbering is what
            ' the record stores here.
            Map(eSlot.eDropDown1, "m_eMode", "Mode")
        End Sub

    End Class

    Partial Public Class cLockTerminal
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' It has no initializer, so the code is Nothing for a key made without a record; with a
        ''' record, it is the record's first text value.
        ''' </summary>
        Public LockCode As String

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eStringValue1, "LockCode", "Lock Code")
        End Sub

    End Class

    Partial Public Class cLoyalty
        Public m_eLoyaltyCardType As eLoyaltyType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eLoyaltyCardType", "Loyalty Card Type")
        End Sub

    End Class

    Partial Public Class cLoyaltyCustomerSearch
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cLoyaltyRewards
        Inherits cBaseFunctionFlags

        Public m_eLoyaltyCardType As eLoyaltyType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eLoyaltyCardType", "Loyalty Card Type")
        End Sub

    End Class

    Partial Public Class cMakeBackupAMaster
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eStringValue1, "m_szEmailTo", "Email To")
        End Sub

    End Class

    Partial Public Class cMobileNumber
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lSeatingArea", "Seating Area")
        End Sub

    End Class

    Partial Public Class cNextSeat
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' No choices are passed, so if m_lSeatNo is numeric its drop-down offers only 0 to 99.
            Map(eSlot.eDropDown1, "m_lSeatNo", "Seat No")
        End Sub

    End Class

    Partial Public Class cNOSale
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iOpensDrawer", "Opens Drawer", GetType(DrawerFlags))
        End Sub

    End Class

    Partial Public Class cNutritionInfo
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cOciusOffLine
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Off Line Minutes has no choice type, so for a numeric field the drop-down stops at
            ' 99.
            Map(eSlot.eDropDown1, "m_iOffLineMinutes", "Off Line Minutes")
        End Sub

    End Class

    Partial Public Class cOciusReport
        Inherits cBaseFunctionFlags

        Public m_eReportType As eOciusReports

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eReportType", "Report Type")
        End Sub

    End Class

    Partial Public Class cOnAccount
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cOpenTable
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cOpenTrackWithPasscode
        Inherits cBaseFunctionFlags

        Public m_eEntryType As enumEntryType

        ''' <summary>
        ''' KeyPadENTRY is stored as 0 and AlphaNumericENTRY as 1 in the record's first drop-down
        ''' value.
        ''' </summary>
        Public Enum enumEntryType
            KeyPadENTRY
            AlphaNumericENTRY
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eEntryType", "Entry Type")
        End Sub

    End Class

    Partial Public Class cPagerNumber
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lSeatingArea", "Seating Area")
        End Sub

    End Class

    Partial Public Class cPaidIn
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' InitDoubleValue1 shows this input captioned Max Value, and the other value slots
            ' stay hidden.
            Map(eSlot.eDoubleValue1, "m_dMaxValue", "Max Value")
        End Sub

    End Class

    Partial Public Class cPaidOut
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDoubleValue1, "m_dMaxValue", "Max Value")
            Map(eSlot.eDropDown1, "m_lMediaRestriction", "Media Restriction")
        End Sub

    End Class

    Partial Public Class cPaySenseReport
        Inherits cBaseFunctionFlags

        Public m_eReportType As cOciusReport.eOciusReports

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eReportType", "Report Type")
        End Sub

    End Class

    Partial Public Class cPLUInfo
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cPluSearch
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iSalesGroup", "Sales Group")
        End Sub

    End Class

    Partial Public Class cPluShift
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Map converts the value to m_lShiftBy's type when the key is built, and ComboChanged
            ' converts it again when the choice is changed.
            Map(eSlot.eDropDown1, "m_lShiftBy", "Shift By")
        End Sub

    End Class

    Partial Public Class cPluStockQtyReport
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cPreBookedTransaction
        ''' <summary>
        ''' The filter text comes from the first text slot; like LockCode, it has no initializer.
        ''' </summary>
        Public FilterRef As String

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lDatesRange", "Dates Range")
            Map(eSlot.eStringValue1, "FilterRef", "Filter Ref")
        End Sub

    End Class

    Partial Public Class cPreFixPLU
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The prefix is the record's first text value, and Nothing for a key built without a
        ''' record.
        ''' </summary>
        Public Prefix As String

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eStringValue1, "Prefix", "Prefix")
        End Sub

    End Class

    Partial Public Class cPresetTender
        Inherits cBaseFunctionFlags

        <Flags> Public Enum Flags
            ''' <summary>
            ''' With the Flags attribute, fShowAmount (1) is flag 1 and fUseDescription (2) is flag
            ''' 2 in the flags control: log2 of the value plus one.
            ''' </summary>
            fShowAmount = 1
            fUseDescription = 2
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDoubleValue1, "m_dPresetAmount", "Preset Amount")
            Map(eSlot.eDropDown1, "m_lCIDNo", "CIDNo")
            ' Three slots are used: amount in the first number, CID number in drop-down 1 and
            ' media number in drop-down 2.
            Map(eSlot.eDropDown2, "m_lMediaNo", "Media No")
        End Sub

    End Class

    Partial Public Class cPresetTrackPickup
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPresetNo", "Preset No")
        End Sub

    End Class

    Partial Public Class cPriceCheck
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cPriceLevels
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Both fields are Long and no choices are given, so each drop-down lists 0 to 99, and a
        ''' stored 5 becomes 5L through Convert.ChangeType.
        ''' </summary>
        Public m_lPriceLevel As Long
        Public m_lChangeMethod As Long

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPriceLevel", "Price Level")
            Map(eSlot.eDropDown2, "m_lChangeMethod", "Change Method")
        End Sub

    End Class

    Partial Public Class cPrintBill
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPrinter", "Printer")
        End Sub

    End Class

    Partial Public Class cPrintLabels
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPriceLevel", "Price Level")
            ' Three slots are used: price level in drop-down 1, printer number in drop-down 2 and
            ' the label header in the first text value.
            Map(eSlot.eDropDown2, "m_lPrinterNo", "Printer No")
            Map(eSlot.eStringValue1, "m_szLabelHeaderText", "Label Header Text")
        End Sub

    End Class

    Partial Public Class cPrintReceipt
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPrinter", "Printer")
        End Sub

    End Class

    Partial Public Class cPrintReceiptWithTemplate
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPrinter", "Printer")
            ' ComboChanged learns which drop-down changed from iCombo: 2 means the template, and
            ' any other value means the printer.
            Map(eSlot.eDropDown2, "m_lTemplate", "Template")
        End Sub

    End Class

    Partial Public Class cPrintReport
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iNoOfCopies", "No Of Copies")
            Map(eSlot.eDropDown2, "m_lBatchReportNo", "Batch Report No")
        End Sub

    End Class

    Partial Public Class cPrintStockCount
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lCategory", "Category")
            Map(eSlot.eDropDown2, "m_lLevelNum", "Level Num")
        End Sub

    End Class

    Partial Public Class cPrintVoucher
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lVoucherNo", "Voucher No")
        End Sub

    End Class

    Partial Public Class cRedeemWebVoucher
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' Drop-down 1 chooses the voucher system, and VoucherDescription turns the chosen member
        ''' into its display name.
        ''' </summary>
        Public m_enumVoucherSystem As enumVoucherSystem

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_enumVoucherSystem", "Num Voucher System")
        End Sub

        ''' <summary>The voucher system's name as the till shows it: eVoucherSystemFlyPay gives "FlyPay"; none gives an empty name.</summary>
        Public Shared Function VoucherDescription(ByVal eSystem As enumVoucherSystem) As String
            ' eNone gives an empty name before any text is worked on.
            If eSystem = enumVoucherSystem.eNone Then Return String.Empty
            ' The longer prefix has to be removed first: eVoucherSystemFlyPay gives FlyPay,
            ' whereas removing eVoucher first would leave SystemFlyPay. Replace works anywhere in
            ' the name, not only at its start.
            Dim szName As String = eSystem.ToString().Replace("eVoucherSystem", String.Empty).Replace("eVoucher", String.Empty)
            ' A leftover one-letter lower-case prefix is dropped, so a name such as eAbc, which
            ' neither replacement touches, gives Abc; a value with no member name gives its digits
            ' unchanged.
            If szName.Length > 1 AndAlso Char.IsLower(szName(0)) AndAlso Char.IsUpper(szName(1)) Then szName = szName.Substring(1)
            Return szName
        End Function

    End Class

    Partial Public Class cRefund
        Public m_eRefundMethod As eRefundMethod

        ''' <summary>
        ''' Stored as eVoid 0, eBackToStock 1 and eBackToStockOrVoid 2 in drop-down 1.
        ''' </summary>
        Public Enum eRefundMethod
            eVoid
            eBackToStock
            eBackToStockOrVoid
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eRefundMethod", "Refund Method")
        End Sub

    End Class

    Partial Public Class cRefundTransaction
        Public m_eSearchMethod As eTransSearchType

        ''' <summary>
        ''' The four search methods are stored 0 to 3; the two Pepper searches are 2 and 3.
        ''' </summary>
        Public Enum eTransSearchType
            eItemsSearch
            eReceiptRefSearch
            ePepperOrderNumberSearch
            ePepperPresentSearch
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eSearchMethod", "Search Method")
        End Sub

    End Class

    Partial Public Class cRemoteAssistance
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eStringValue1, "m_szEmailToAddress", "Email To Address")
        End Sub

    End Class

    Partial Public Class cReOrder
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iMajorGroup", "Major Group")
            Map(eSlot.eDropDown2, "m_iPrimaryGroup", "Primary Group")
        End Sub

    End Class

    Partial Public Class cReprintEFTReceipt
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' The field is an Integer rather than an enum and no choices are passed, so the drop-down
        ''' lists the numbers 0 to 99, and the stored value goes in through Convert.ChangeType.
        ''' </summary>
        Public m_ePrintType As Integer

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_ePrintType", "Print Type")
        End Sub

    End Class

    Partial Public Class cSagePayReport
        Inherits cBaseFunctionFlags

        Public m_eReportType As cOciusReport.eOciusReports

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eReportType", "Report Type")
        End Sub

    End Class

    Partial Public Class cSeatingAreaDefaultKeyboard
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iDefaultKeyboardPos", "Default Keyboard Pos")
        End Sub

    End Class

    Partial Public Class cSeatingAreas
        ''' <summary>
        ''' The field is a Long with no choice type, so the Seating Area drop-down lists 0 to 99,
        ''' and an area numbered above 99 can't be picked there.
        ''' </summary>
        Public m_lSeatingArea As Long

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lSeatingArea", "Seating Area")
        End Sub

    End Class

    Partial Public Class cSeatView
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cSendToKPS
        ''' <summary>
        ''' One of four keys that choose from cTransaction.eTrackType; the others are
        ''' cStoreToFixedTableTab, cStoreToNextTableOrTab and cViewTracks.
        ''' </summary>
        Public m_eTrackType As cTransaction.eTrackType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eTrackType", "Track Type")
        End Sub

    End Class

    Partial Public Class cSetPLUStockQty
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cSetTerminalKPEnabled
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

        ''' <summary>Whether the key turns kitchen printer iSlot (1 to 16) on: flag bit iSlot, 1 the lowest.</summary>
        Public Overloads Function GetFlag(ByVal iSlot As Integer) As Boolean
            ' An Integer argument picks this overload and is read as a slot number, while a Long
            ' argument reaches the base mask test. Slot 3 shifts 1L left by 2, giving mask 4, so
            ' the result is True when bit value 4 of m_lFlag1 is set.
            Return MyBase.GetFlag(1L << (iSlot - 1))
        End Function

    End Class

    Partial Public Class cSetTerminalKVEnabled
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

        ''' <summary>Whether the key turns kitchen video iSlot (1 to 16) on: flag bit iSlot, 1 the lowest.</summary>
        Public Overloads Function GetFlag(ByVal iSlot As Integer) As Boolean
            ' Same slot arithmetic as cSetTerminalKPEnabled: slot 1 is mask 1 and slot 16 is mask
            ' 32768.
            Return MyBase.GetFlag(1L << (iSlot - 1))
        End Function

    End Class

    Partial Public Class cShowAdjustments
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cShowTableInfo
        Inherits cBaseFunctionFlags

        Public m_eMode As eMode

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eMode", "Mode")
        End Sub

    End Class

    Partial Public Class cShowWebOrders
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cSplitBill
        Public m_eSplitType As eSplitType

        ''' <summary>
        ''' Stored as Simple 0, Advanced 1 and BySeat 2 in drop-down 2; drop-down 1 holds the bill
        ''' limit.
        ''' </summary>
        Public Enum eSplitType
            Simple
            Advanced
            BySeat
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iMaxBills", "Max Bills")
            Map(eSlot.eDropDown2, "m_eSplitType", "Split Type")
        End Sub

    End Class

    Partial Public Class cStockNetEOD
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iHoursTolarence", "Hours Tolarence")
            Map(eSlot.eDropDown2, "m_lBatchReportNo", "Batch Report No")
        End Sub

    End Class

    Partial Public Class cStockNetEOS
        Public m_eTerminalSelection As eTerminalSelection

        ''' <summary>
        ''' The five terminal choices are stored 0 to 4 in drop-down 2, and the batch report number
        ''' is in drop-down 1.
        ''' </summary>
        Public Enum eTerminalSelection
            eUseThisECR_POSLINK
            eAutoSelectAllECRs
            eAllECRsAndPOSLINKThisOneTop
            eChooseInput
            eNoneSameLocation
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lBatchReportNo", "Batch Report No")
            Map(eSlot.eDropDown2, "m_eTerminalSelection", "Terminal Selection")
        End Sub

    End Class

    Partial Public Class cStockTaking
        Inherits cBaseFunctionFlags

        Public m_eModule As eStockTakingType
        ''' <summary>The units counts are entered in.</summary>
        Public m_eEntryMethod As eEntryMethod

        Public Enum eStockTakingType
            eStockCount
            eDelivery
            eTransfer
        End Enum

        <Flags> Public Enum Flags
            ''' <summary>
            ''' Bit value 1, shown as flag 1 because the enum carries the Flags attribute.
            ''' </summary>
            eShowTransferContents = 1
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Module and entry method fill drop-downs 1 and 2; eStockCount is stored as 0,
            ' eDelivery as 1 and eTransfer as 2.
            Map(eSlot.eDropDown1, "m_eModule", "Module")
            Map(eSlot.eDropDown2, "m_eEntryMethod", "Entry Method")
        End Sub

    End Class

    Partial Public Class cStoreTable
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cStoreToFixedTableTab
        Inherits cBaseFunctionFlags

        Public m_eTrackType As cTransaction.eTrackType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eTrackType", "Track Type")
        End Sub

    End Class

    Partial Public Class cStoreToNextTableOrTab
        Public m_eTrackType As cTransaction.eTrackType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eTrackType", "Track Type")
        End Sub

    End Class

    Partial Public Class cSuffixPLU
        Inherits cBaseFunctionFlags

        Public Suffix As String

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Same text handling as Prefix in cPreFixPLU: the record's first text value, or
            ' Nothing without a record.
            Map(eSlot.eStringValue1, "Suffix", "Suffix")
        End Sub

    End Class

    Partial Public Class cTablePlanLevel
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lTablePlanLevel", "Table Plan Level")
        End Sub

    End Class

    Partial Public Class cTableReservationFunction
        Inherits cBaseFunctionFlags

        Public m_eFunctionType As enumFunctionType

        ''' <summary>
        ''' eKeyboard is stored as 0 and ePreBooking as 1 in drop-down 1.
        ''' </summary>
        Public Enum enumFunctionType
            eKeyboard
            ePreBooking
        End Enum

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eFunctionType", "Function Type")
        End Sub

    End Class

    Partial Public Class cTALogonLogoff
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iType", "Type")
        End Sub

    End Class

    Partial Public Class cTaxShift
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_iTaxShiftNo", "Tax Shift No")
        End Sub

    End Class

    Partial Public Class cTrackSpendLimit
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lPercentWarning", "Percent Warning")
        End Sub

    End Class

    Partial Public Class cTransactionName
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' The transaction name is the record's first text value; a key built without a record
            ' leaves m_szTransactionName at the field's default.
            Map(eSlot.eStringValue1, "m_szTransactionName", "Transaction Name")
        End Sub

    End Class

    Partial Public Class cUpdateTableStatus
        Inherits cBaseFunctionFlags

        Public m_eStatus As cTransaction.eNumResStatus

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eStatus", "Status")
        End Sub

    End Class

    Partial Public Class cVerifonePointReport
        Inherits cBaseFunctionFlags

        Public m_eReportType As eReport

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eReportType", "Report Type")
        End Sub

    End Class

    Partial Public Class cViewKitchenOrders
        Inherits cBaseFunctionFlags

        Public m_eOrderType As enumShowOrders

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' Seating area goes in drop-down 1, and the order type from enumShowOrders goes in
            ' drop-down 2.
            Map(eSlot.eDropDown1, "m_lSeatingArea", "Seating Area")
            Map(eSlot.eDropDown2, "m_eOrderType", "Order Type")
        End Sub

    End Class

    Partial Public Class cViewReceipts
        Inherits cBaseFunctionFlags

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_lClerk", "Clerk")
        End Sub

    End Class

    Partial Public Class cViewTimeAttendance
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cViewTracks
        Public m_eTrackType As cTransaction.eTrackType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eTrackType", "Track Type")
        End Sub

    End Class

    Partial Public Class cVoidTransaction
        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
        End Sub

    End Class

    Partial Public Class cWaitingList
        Inherits cBaseFunctionFlags

        ''' <summary>
        ''' An Integer despite its name, so with no choices passed the Page Type drop-down lists 0
        ''' to 99.
        ''' </summary>
        Public m_ePageType As Integer
        Public m_lSeatingArea As Long

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_ePageType", "Page Type")
            Map(eSlot.eDropDown2, "m_lSeatingArea", "Seating Area")
        End Sub

    End Class

    Partial Public Class cWastage
        ''' <summary>
        ''' Of these fields, Map ties only m_eWastageMethod to the record; the others hold the
        ''' running wastage mode and start at their defaults.
        ''' </summary>
        Public m_eWastageMethod As eWastageMethod
        Public m_bDontShowPricesOnReceipt As Boolean
        Public m_bExtraReceipt As Boolean
        Public m_bPromptForComments As Boolean
        Public m_iMethod As Integer
        Public m_lPosReference As Long
        Public m_lSelectedReason As Long
        Public m_lWastageNo As Long
        Public m_szReasonDesc As String

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eWastageMethod", "Wastage Method")
        End Sub

        ''' <summary>Whether the transaction is in wastage mode.</summary>
        Public Property IsWastage As Boolean

        ''' <summary>Tells apart the wastage requests sent while the mode was on.</summary>
        Public Property RequestGuid As String = String.Empty

        ''' <summary>The journal's mode text while wastage mode is on: "WASTAGE", with the reason when one was chosen.</summary>
        Public ReadOnly Property JournalText As String
            Get
                ' An empty or Nothing reason adds nothing; with the reason Broken, the text is the
                ' translated WASTAGE followed by " - Broken".
                Return cUsrTxt.Txt("WASTAGE") & If(String.IsNullOrEmpty(m_szReasonDesc), String.Empty, " - " & m_szReasonDesc)
            End Get
        End Property

        ''' <summary>Leaves wastage mode: every setting of the mode back to its start.</summary>
        Public Sub Reset()
            ' Reset clears the mode's own state but leaves m_eWastageMethod, which came from the
            ' key's record, so the key keeps its method after leaving the mode.
            IsWastage = False
            RequestGuid = String.Empty
            m_bDontShowPricesOnReceipt = False
            m_bExtraReceipt = False
            m_bPromptForComments = False
            m_iMethod = 0
            m_lPosReference = 0
            m_lSelectedReason = 0
            m_lWastageNo = 0
            m_szReasonDesc = String.Empty
        End Sub

    End Class

    Partial Public Class cWebBrowser
        Public m_eOSKType As eOSKType

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            ' The URL comes from the first text value, and the on-screen keyboard type from
            ' drop-down 1, the same eOSKType choice that cLaunchApp keeps in drop-down 2.
            Map(eSlot.eStringValue1, "m_szURL", "URL")
            Map(eSlot.eDropDown1, "m_eOSKType", "OSKType")
        End Sub

    End Class

    Partial Public Class cWorldPayReport
        Inherits cBaseFunctionFlags

        Public m_eReportType As cOciusReport.eOciusReports

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            MyBase.New(objRec)
            Map(eSlot.eDropDown1, "m_eReportType", "Report Type")
        End Sub

    End Class

End Namespace
