' Defines the record and result shapes used by cEPOSFileImportRequests, a cSoapServiceBase
' subclass, and holds no logic beyond storing and returning values. EcrRecord keeps each terminal
' setting in a private field behind a property. Each String getter turns a stored Nothing into
' String.Empty, so readers never receive Nothing, while setters store whatever they are given.
' TerminalInfoRec carries many of the same settings as public fields, but with Platform and
' Windowsupdatestatus as Integer instead of enums and five separate receipt header strings instead
' of one array, so moving data between the two needs explicit conversion. Most of the remaining
' classes pair IsError with ErrorMessage next to a payload such as bytes, file records or
' heartbeat instructions; they share no state and need no call order.
Option Strict Off
Option Explicit On

Imports SoapServiceBase

Partial Public Class cEPOSFileImportRequests
    Inherits cSoapServiceBase

    Partial Public Class EcrRecord
        ''' <summary>
        ''' Backing field for OSVersion; like every String field in this class it starts as Nothing,
        ''' which the property hides by reading back String.Empty.
        ''' </summary>
        Private _szOSVersion As String
        ''' <summary>
        ''' Enum fields start at their zero member, so a new record reads CommsStatus as eNone and
        ''' WindowsUpdStatus as eUnknown until they are set.
        ''' </summary>
        Private _commsStatus As CommsState
        Private _windowsUpdStatus As WindowsUpdateStatus
        Private _latestFramework As String
        Private _overrideGlobalFlagsReceipt As Boolean
        ''' <summary>
        ''' Long is the 64-bit VB.NET integer, so this and the other Long fields can hold values
        ''' beyond the Integer range used by many settings below.
        ''' </summary>
        Private _loyaltyDataToSend As Long
        ''' <summary>
        ''' Starts as eUnknown, the member explicitly numbered 0 in ApplicationType.
        ''' </summary>
        Private _appType As ApplicationType
        Private _computerID As String
        Private _companyCode As String
        Private _locationCode As String
        ''' <summary>
        ''' Held as Long, while RemoteData.TerminalNo is Integer; a value such as 3,000,000,000 fits
        ''' here but not there.
        ''' </summary>
        Private _terminalNo As Long
        Private _description As String
        Private _iPAddress As String
        Private _hostName As String
        Private _receiptPrinter As Long
        Private _isMaster As Boolean
        Private _posLocation As Integer
        Private _defaultKeyboardLevel As Integer
        Private _defaultPriceLevel As Integer
        Private _defaultFloorPlanLevel As Integer
        Private _clerkTimeout As Integer
        Private _vLanNo As Integer
        Private _ecrModel As Long
        Private _enabledKPS As Long
        Private _enabledKVS As Long
        ''' <summary>
        ''' Flags1 and Flags2 are kept as whole Long values; no bit in them is read, set or tested
        ''' by this class.
        ''' </summary>
        Private _flags1 As Long
        Private _flags2 As Long
        Private _localRange As String
        Private _defaultSeatArea As Long
        Private _quickServiceTopKeyboard As Long
        Private _quickServiceBottomKeyboard As Long
        Private _defaultFunctionBarPage As Integer
        Private _screenSaverStartTime As Integer
        Private _floorPlanScreenSaverLevel As Integer
        Private _defaultPaymentScreenPage As Integer
        Private _buttonStyle As Integer
        Private _clerkLogoffAfterSale As Integer
        Private _compulsoryTables As Integer
        Private _clerkLogonLoadsTablePlan As Integer
        Private _billManagerMedia As Integer
        Private _windowsScreenSaverEnabled As Boolean
        Private _defaultEFTDevice As Integer
        Private _eFTUserID As String
        Private _eFTUserPin As String
        Private _accountNo As String
        Private _accountID As String
        Private _licenceNo As Long
        Private _currentVersion As String
        ''' <summary>
        ''' Starts as eUnknown (0); TerminalInfoRec carries its platform as a bare Integer instead
        ''' of this enum.
        ''' </summary>
        Private _platform As PlatformType
        Private _multiAddressesDetected As Boolean
        ''' <summary>
        ''' Date fields start at Date.MinValue, midnight on 1 January of year 1, so a record never
        ''' given a date reads back that value rather than Nothing.
        ''' </summary>
        Private _businessDate As Date
        Private _broadCastAddress As String
        Private _mBDiskFree As Integer
        Private _lastPostingError As String
        Private _appStartTime As Date
        Private _salesDataToSend As Long
        Private _posMode As Integer
        Private _keyGap As Integer
        Private _billManagerPrinterNo As Integer
        ''' <summary>
        ''' Array field with no default; unlike the String properties, ReceiptHeaderText returns
        ''' Nothing until assigned, and it hands back this same array, so changing an element
        ''' through the getter changes this record.
        ''' </summary>
        Private _receiptHeaderText As String()


        ''' <summary>
        ''' Reads never yield Nothing: an unset or Nothing-assigned value comes back as
        ''' String.Empty, so after OSVersion = Nothing, OSVersion.Length returns 0 instead of
        ''' throwing. The setter does no trimming or checking, and because of the guard the
        ''' difference between unset and set to empty is lost on read.
        ''' </summary>
        Public Property OSVersion As String
            Get
                If _szOSVersion Is Nothing Then
                    Return String.Empty
                Else
                    Return _szOSVersion
                End If
            End Get
            Set(value As String)
                _szOSVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Plain pass-through; an Integer cast to CommsState is stored as given, including a number
        ''' such as 7 that has no named member.
        ''' </summary>
        Public Property CommsStatus As CommsState
            Get
                Return _commsStatus
            End Get
            Set(value As CommsState)
                _commsStatus = value
            End Set
        End Property

        ''' <summary>
        ''' Same pass-through as CommsStatus; a new record reads eUnknown here because that member
        ''' is numbered 0.
        ''' </summary>
        Public Property WindowsUpdStatus As WindowsUpdateStatus
            Get
                Return _windowsUpdStatus
            End Get
            Set(value As WindowsUpdateStatus)
                _windowsUpdStatus = value
            End Set
        End Property

        Public Property LatestFramework As String
            Get
                If _latestFramework Is Nothing Then
                    Return String.Empty
                Else
                    Return _latestFramework
                End If
            End Get
            Set(value As String)
                _latestFramework = value
            End Set
        End Property

        Public Property OverrideGlobalFlagsReceipt As Boolean
            Get
                Return _overrideGlobalFlagsReceipt
            End Get
            Set(value As Boolean)
                _overrideGlobalFlagsReceipt = value
            End Set
        End Property

        Public Property LoyaltyDataToSend As Long
            Get
                Return _loyaltyDataToSend
            End Get
            Set(value As Long)
                _loyaltyDataToSend = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as the Byte-based ApplicationType, so converting a number outside 0 to 255 into
        ''' this type fails with an overflow at run time instead of being stored.
        ''' </summary>
        Public Property AppType As ApplicationType
            Get
                Return _appType
            End Get
            Set(value As ApplicationType)
                _appType = value
            End Set
        End Property

        Public Property ComputerID As String
            Get
                If _computerID Is Nothing Then
                    Return String.Empty
                Else
                    Return _computerID
                End If
            End Get
            Set(value As String)
                _computerID = value
            End Set
        End Property

        ''' <summary>
        ''' ComputerID, CompanyCode and LocationCode share the OSVersion guard, so they can be
        ''' joined directly: on a fresh record CompanyCode &amp; "/" &amp; LocationCode gives "/"
        ''' rather than raising an error.
        ''' </summary>
        Public Property CompanyCode As String
            Get
                If _companyCode Is Nothing Then
                    Return String.Empty
                Else
                    Return _companyCode
                End If
            End Get
            Set(value As String)
                _companyCode = value
            End Set
        End Property

        Public Property LocationCode As String
            Get
                If _locationCode Is Nothing Then
                    Return String.Empty
                Else
                    Return _locationCode
                End If
            End Get
            Set(value As String)
                _locationCode = value
            End Set
        End Property

        Public Property TerminalNo As Long
            Get
                Return _terminalNo
            End Get
            Set(value As Long)
                _terminalNo = value
            End Set
        End Property

        ''' <summary>
        ''' Description, IPAddress and HostName use the same guard, so a fresh record's HostName
        ''' reads "" not Nothing.
        ''' </summary>
        Public Property Description As String
            Get
                If _description Is Nothing Then
                    Return String.Empty
                Else
                    Return _description
                End If
            End Get
            Set(value As String)
                _description = value
            End Set
        End Property

        ''' <summary>
        ''' Any text is accepted; no address format is checked by the setter.
        ''' </summary>
        Public Property IPAddress As String
            Get
                If _iPAddress Is Nothing Then
                    Return String.Empty
                Else
                    Return _iPAddress
                End If
            End Get
            Set(value As String)
                _iPAddress = value
            End Set
        End Property

        Public Property HostName As String
            Get
                If _hostName Is Nothing Then
                    Return String.Empty
                Else
                    Return _hostName
                End If
            End Get
            Set(value As String)
                _hostName = value
            End Set
        End Property

        Public Property ReceiptPrinter As Long
            Get
                Return _receiptPrinter
            End Get
            Set(value As Long)
                _receiptPrinter = value
            End Set
        End Property

        ''' <summary>
        ''' Boolean settings default to False, so a new record is not marked as master until this is
        ''' set.
        ''' </summary>
        Public Property IsMaster As Boolean
            Get
                Return _isMaster
            End Get
            Set(value As Boolean)
                _isMaster = value
            End Set
        End Property

        Public Property PosLocation As Integer
            Get
                Return _posLocation
            End Get
            Set(value As Integer)
                _posLocation = value
            End Set
        End Property

        ''' <summary>
        ''' Integer settings like this default to 0, and no range is checked, so negative or very
        ''' large values are stored as given.
        ''' </summary>
        Public Property DefaultKeyboardLevel As Integer
            Get
                Return _defaultKeyboardLevel
            End Get
            Set(value As Integer)
                _defaultKeyboardLevel = value
            End Set
        End Property

        Public Property DefaultPriceLevel As Integer
            Get
                Return _defaultPriceLevel
            End Get
            Set(value As Integer)
                _defaultPriceLevel = value
            End Set
        End Property

        Public Property DefaultFloorPlanLevel As Integer
            Get
                Return _defaultFloorPlanLevel
            End Get
            Set(value As Integer)
                _defaultFloorPlanLevel = value
            End Set
        End Property

        Public Property ClerkTimeout As Integer
            Get
                Return _clerkTimeout
            End Get
            Set(value As Integer)
                _clerkTimeout = value
            End Set
        End Property

        Public Property VLanNo As Integer
            Get
                Return _vLanNo
            End Get
            Set(value As Integer)
                _vLanNo = value
            End Set
        End Property

        ''' <summary>
        ''' EcrModel, EnabledKPS and EnabledKVS are Long like TerminalNo; the class attaches no
        ''' meaning to particular values.
        ''' </summary>
        Public Property EcrModel As Long
            Get
                Return _ecrModel
            End Get
            Set(value As Long)
                _ecrModel = value
            End Set
        End Property

        Public Property EnabledKPS As Long
            Get
                Return _enabledKPS
            End Get
            Set(value As Long)
                _enabledKPS = value
            End Set
        End Property

        Public Property EnabledKVS As Long
            Get
                Return _enabledKVS
            End Get
            Set(value As Long)
                _enabledKVS = value
            End Set
        End Property

        Public Property Flags1 As Long
            Get
                Return _flags1
            End Get
            Set(value As Long)
                _flags1 = value
            End Set
        End Property

        Public Property Flags2 As Long
            Get
                Return _flags2
            End Get
            Set(value As Long)
                _flags2 = value
            End Set
        End Property

        Public Property LocalRange As String
            Get
                If _localRange Is Nothing Then
                    Return String.Empty
                Else
                    Return _localRange
                End If
            End Get
            Set(value As String)
                _localRange = value
            End Set
        End Property

        Public Property DefaultSeatArea As Long
            Get
                Return _defaultSeatArea
            End Get
            Set(value As Long)
                _defaultSeatArea = value
            End Set
        End Property

        Public Property QuickServiceTopKeyboard As Long
            Get
                Return _quickServiceTopKeyboard
            End Get
            Set(value As Long)
                _quickServiceTopKeyboard = value
            End Set
        End Property

        Public Property QuickServiceBottomKeyboard As Long
            Get
                Return _quickServiceBottomKeyboard
            End Get
            Set(value As Long)
                _quickServiceBottomKeyboard = value
            End Set
        End Property

        Public Property DefaultFunctionBarPage As Integer
            Get
                Return _defaultFunctionBarPage
            End Get
            Set(value As Integer)
                _defaultFunctionBarPage = value
            End Set
        End Property

        Public Property ScreenSaverStartTime As Integer
            Get
                Return _screenSaverStartTime
            End Get
            Set(value As Integer)
                _screenSaverStartTime = value
            End Set
        End Property

        Public Property FloorPlanScreenSaverLevel As Integer
            Get
                Return _floorPlanScreenSaverLevel
            End Get
            Set(value As Integer)
                _floorPlanScreenSaverLevel = value
            End Set
        End Property

        Public Property DefaultPaymentScreenPage As Integer
            Get
                Return _defaultPaymentScreenPage
            End Get
            Set(value As Integer)
                _defaultPaymentScreenPage = value
            End Set
        End Property

        Public Property ButtonStyle As Integer
            Get
                Return _buttonStyle
            End Get
            Set(value As Integer)
                _buttonStyle = value
            End Set
        End Property

        ''' <summary>
        ''' ClerkLogoffAfterSale, CompulsoryTables and ClerkLogonLoadsTablePlan are Integers rather
        ''' than Booleans, so they can hold more than two states.
        ''' </summary>
        Public Property ClerkLogoffAfterSale As Integer
            Get
                Return _clerkLogoffAfterSale
            End Get
            Set(value As Integer)
                _clerkLogoffAfterSale = value
            End Set
        End Property

        Public Property CompulsoryTables As Integer
            Get
                Return _compulsoryTables
            End Get
            Set(value As Integer)
                _compulsoryTables = value
            End Set
        End Property

        Public Property ClerkLogonLoadsTablePlan As Integer
            Get
                Return _clerkLogonLoadsTablePlan
            End Get
            Set(value As Integer)
                _clerkLogonLoadsTablePlan = value
            End Set
        End Property

        Public Property BillManagerMedia As Integer
            Get
                Return _billManagerMedia
            End Get
            Set(value As Integer)
                _billManagerMedia = value
            End Set
        End Property

        Public Property WindowsScreenSaverEnabled As Boolean
            Get
                Return _windowsScreenSaverEnabled
            End Get
            Set(value As Boolean)
                _windowsScreenSaverEnabled = value
            End Set
        End Property

        Public Property DefaultEFTDevice As Integer
            Get
                Return _defaultEFTDevice
            End Get
            Set(value As Integer)
                _defaultEFTDevice = value
            End Set
        End Property

        Public Property EFTUserID As String
            Get
                If _eFTUserID Is Nothing Then
                    Return String.Empty
                Else
                    Return _eFTUserID
                End If
            End Get
            Set(value As String)
                _eFTUserID = value
            End Set
        End Property

        ''' <summary>
        ''' Returned as stored text under the same Nothing-to-empty rule; the getter applies no
        ''' formatting.
        ''' </summary>
        Public Property EFTUserPin As String
            Get
                If _eFTUserPin Is Nothing Then
                    Return String.Empty
                Else
                    Return _eFTUserPin
                End If
            End Get
            Set(value As String)
                _eFTUserPin = value
            End Set
        End Property

        Public Property AccountNo As String
            Get
                If _accountNo Is Nothing Then
                    Return String.Empty
                Else
                    Return _accountNo
                End If
            End Get
            Set(value As String)
                _accountNo = value
            End Set
        End Property

        Public Property AccountID As String
            Get
                If _accountID Is Nothing Then
                    Return String.Empty
                Else
                    Return _accountID
                End If
            End Get
            Set(value As String)
                _accountID = value
            End Set
        End Property

        Public Property LicenceNo As Long
            Get
                Return _licenceNo
            End Get
            Set(value As Long)
                _licenceNo = value
            End Set
        End Property

        ''' <summary>
        ''' Free text; no version parsing happens here, so comparing two values as strings orders
        ''' "10.0" before "9.0" because "1" sorts before "9".
        ''' </summary>
        Public Property CurrentVersion As String
            Get
                If _currentVersion Is Nothing Then
                    Return String.Empty
                Else
                    Return _currentVersion
                End If
            End Get
            Set(value As String)
                _currentVersion = value
            End Set
        End Property

        Public Property Platform As PlatformType
            Get
                Return _platform
            End Get
            Set(value As PlatformType)
                _platform = value
            End Set
        End Property

        Public Property MultiAddressesDetected As Boolean
            Get
                Return _multiAddressesDetected
            End Get
            Set(value As Boolean)
                _multiAddressesDetected = value
            End Set
        End Property

        ''' <summary>
        ''' Date is a value type, so this getter never returns Nothing; an unset record returns
        ''' Date.MinValue.
        ''' </summary>
        Public Property BusinessDate As Date
            Get
                Return _businessDate
            End Get
            Set(value As Date)
                _businessDate = value
            End Set
        End Property

        Public Property BroadCastAddress As String
            Get
                If _broadCastAddress Is Nothing Then
                    Return String.Empty
                Else
                    Return _broadCastAddress
                End If
            End Get
            Set(value As String)
                _broadCastAddress = value
            End Set
        End Property

        Public Property MBDiskFree As Integer
            Get
                Return _mBDiskFree
            End Get
            Set(value As Integer)
                _mBDiskFree = value
            End Set
        End Property

        ''' <summary>
        ''' Reads as empty both when never set and when cleared with Nothing or String.Empty, so a
        ''' caller cannot tell those cases apart.
        ''' </summary>
        Public Property LastPostingError As String
            Get
                If _lastPostingError Is Nothing Then
                    Return String.Empty
                Else
                    Return _lastPostingError
                End If
            End Get
            Set(value As String)
                _lastPostingError = value
            End Set
        End Property

        Public Property AppStartTime As Date
            Get
                Return _appStartTime
            End Get
            Set(value As Date)
                _appStartTime = value
            End Set
        End Property

        Public Property SalesDataToSend As Long
            Get
                Return _salesDataToSend
            End Get
            Set(value As Long)
                _salesDataToSend = value
            End Set
        End Property

        Public Property PosMode As Integer
            Get
                Return _posMode
            End Get
            Set(value As Integer)
                _posMode = value
            End Set
        End Property

        Public Property KeyGap As Integer
            Get
                Return _keyGap
            End Get
            Set(value As Integer)
                _keyGap = value
            End Set
        End Property

        Public Property BillManagerPrinterNo As Integer
            Get
                Return _billManagerPrinterNo
            End Get
            Set(value As Integer)
                _billManagerPrinterNo = value
            End Set
        End Property

        ''' <summary>
        ''' No length rule is enforced, so the array may be Nothing, empty, or longer than the five
        ''' ReceiptHeaderText fields of TerminalInfoRec.
        ''' </summary>
        Public Property ReceiptHeaderText As String()
            Get
                Return _receiptHeaderText
            End Get
            Set(value As String())
                _receiptHeaderText = value
            End Set
        End Property

        ''' <summary>
        ''' Members take the implicit values 0, 1 and 2 in declaration order, so inserting or
        ''' reordering them changes the number any stored or converted value maps to.
        ''' </summary>
        Public Enum WindowsUpdateStatus
            eUnknown
            eRunning
            eDisabled
        End Enum
        ''' <summary>
        ''' eNone is 0 and so is the value of a new EcrRecord's CommsStatus; eUpLoadFromPos is 1 and
        ''' eDownLoadToPos is 2.
        ''' </summary>
        Public Enum CommsState
            eNone
            eUpLoadFromPos
            eDownLoadToPos
        End Enum
        ''' <summary>
        ''' Implicit numbering gives eUnknown 0, eWin32 1, ePocketPC 2 and eWindowsCE 3.
        ''' </summary>
        Public Enum PlatformType
            eUnknown
            eWin32
            ePocketPC
            eWindowsCE
        End Enum
        ''' <summary>
        ''' Numbered explicitly and stored in a Byte, so each member keeps its number even if the
        ''' list is reordered, for example ePosLink stays 1, and only values 0 to 255 fit.
        ''' </summary>
        Public Enum ApplicationType As Byte
            eUnknown = 0
            ePosLink = 1
            eKVMonitor = 2
            eClockOnClockOff = 3
            eKVMonitorV2 = 4
            eStockTakingDevice = 5
        End Enum
    End Class
    ''' <summary>
    ''' Auto-properties with no Nothing guard, so its String and Byte() members read Nothing until
    ''' assigned, unlike the strings of EcrRecord.
    ''' </summary>
    Public Class RemoteData
        Public Property CompanyCode As String
        Public Property LocationCode As String
        ''' <summary>
        ''' Integer here against Long in EcrRecord; with Option Strict Off an assignment from that
        ''' Long compiles, and it throws OverflowException at run time when the value is outside the
        ''' Integer range, for example 3,000,000,000.
        ''' </summary>
        Public Property TerminalNo As Integer
        Public Property AppType As ApplicationType
        ''' <summary>
        ''' A byte payload with no separate length field; once assigned, its size is Data.Length.
        ''' </summary>
        Public Property Data As Byte()
        Public Property Code As String
        Public Property EmailAddress As String
        ''' <summary>
        ''' IsError and ErrorMessage are independent, so nothing stops IsError False with a message
        ''' set, or True with no message.
        ''' </summary>
        Public Property IsError As Boolean
        Public Property ErrorMessage As String

    End Class
    ''' <summary>
    ''' The bare error pair on its own; a fresh instance reads IsError False and ErrorMessage
    ''' Nothing.
    ''' </summary>
    Public Class Result

        Public Property IsError As Boolean
        Public Property ErrorMessage As String

    End Class
    Public Class CheckSuspendedStatusResult

        Public Property IsError As Boolean
        ''' <summary>
        ''' Initialised to String.Empty, unlike Result.ErrorMessage, so a new instance can be read
        ''' as text without a Nothing check.
        ''' </summary>
        Public Property ErrorMessage As String = String.Empty
        ''' <summary>
        ''' Also starts as String.Empty, so both text members are safe to concatenate before
        ''' anything is assigned.
        ''' </summary>
        Public Property Message As String = String.Empty
        Public Property Status As SuspendedStatus

    End Class
    ''' <summary>
    ''' Uses public fields rather than properties, with no Nothing guard, so every String field
    ''' reads Nothing until assigned. It lacks EcrRecord's CommsStatus, AppType, CompanyCode,
    ''' LocationCode and TerminalNo, and adds DotNet4Compatable and SoftwareFrameWork.
    ''' </summary>
    Public Class TerminalInfoRec

        Public Description As String
        Public IpAddress As String
        Public HostName As String
        Public ReceiptPrinter As Long
        Public IsMaster As Boolean
        Public PosLocation As Integer
        Public DefaultKeyboardLevel As Integer
        Public DefaultPriceLevel As Integer
        Public DefaultFloorPlanLevel As Integer
        Public ClerkTimeout As Integer
        Public VLanNo As Integer
        Public EcrModel As Long
        Public EnabledKPS As Long
        Public EnabledKVS As Long
        Public Flags1 As Long
        Public Flags2 As Long
        Public LocalRange As String
        Public DefaultSeatArea As Long
        Public QuickServiceTopKeyboard As Long
        Public QuickServiceBottomKeyboard As Long
        Public DefaultFunctionBarPage As Integer
        Public ScreenSaverStartTime As Integer
        Public FloorPlanScreenSaverLevel As Integer
        Public DefaultPaymentScreenPage As Integer
        Public ButtonStyle As Integer
        Public ClerkLogoffAfterSale As Integer
        Public CompulsoryTables As Integer
        Public ClerkLogonLoadsTablePlan As Integer
        Public BillManagerMedia As Integer
        Public WindowsScreenSaverEnabled As Boolean
        Public DefaultEFTDevice As Integer
        Public EFTUserID As String
        Public EFTUserPin As String
        Public AccountNo As String
        Public AccountID As String
        Public LicenceNo As Long
        Public CurrentVersion As String
        ''' <summary>
        ''' Holds the platform as a bare Integer; PlatformType numbers eUnknown to eWindowsCE as 0
        ''' to 3, and nothing here limits the field to that range.
        ''' </summary>
        Public Platform As Integer
        Public MultiAddressesDetected As Boolean
        ''' <summary>
        ''' Defaults to Date.MinValue like the Date fields of EcrRecord.
        ''' </summary>
        Public BusinessDate As Date
        Public BroadCastAddress As String
        Public MBDiskFree As Integer
        Public LastPostingError As String
        Public AppStartTime As Date
        Public SalesDataToSend As Long
        Public PosMode As Integer
        Public KeyGap As Integer
        Public BillManagerPrinterNo As Integer
        ''' <summary>
        ''' Five fixed slots stand in for the ReceiptHeaderText array of EcrRecord, so an array of
        ''' seven lines cannot be carried in full by this record.
        ''' </summary>
        Public ReceiptHeaderText1 As String
        Public ReceiptHeaderText2 As String
        Public ReceiptHeaderText3 As String
        Public ReceiptHeaderText4 As String
        Public ReceiptHeaderText5 As String
        Public OverrideGlobalFlagsReceipt As Boolean
        Public LoyaltyDataToSend As Long
        ''' <summary>
        ''' Spelled Computerid and Latestframework; VB.NET names are case-insensitive, so VB code
        ''' that writes ComputerID still reaches this field.
        ''' </summary>
        Public Computerid As String
        Public Latestframework As String
        Public OSVersion As String
        ''' <summary>
        ''' Integer where EcrRecord uses its WindowsUpdateStatus enum (0 to 2); no range is enforced
        ''' here.
        ''' </summary>
        Public Windowsupdatestatus As Integer
        ''' <summary>
        ''' Neither DotNet4Compatable nor SoftwareFrameWork has a counterpart in EcrRecord.
        ''' </summary>
        Public DotNet4Compatable As Boolean
        Public SoftwareFrameWork As Integer

    End Class
    ''' <summary>
    ''' Public fields like TerminalInfoRec; Errormessage uses a lower-case m, but because names are
    ''' case-insensitive, ErrorMessage in VB code resolves to it.
    ''' </summary>
    Public Class HeartbeatResult

        Public IsError As Boolean
        Public Errormessage As String
        ''' <summary>
        ''' The update moment is split into four Integers rather than one Date. A fresh instance
        ''' holds 0 in all four, and 0 is not a valid month or day, so New Date(YearToUpdate,
        ''' MonthToUpdate, DayToUpdate, HourToUpdate, 0, 0) throws ArgumentOutOfRangeException until
        ''' they are set.
        ''' </summary>
        Public HourToUpdate As Integer
        Public DayToUpdate As Integer
        Public MonthToUpdate As Integer
        Public YearToUpdate As Integer
        Public UpdateToVersion As String
        ''' <summary>
        ''' TerminalCommand and the available counts are Long values with no range check; nothing in
        ''' this class interprets them.
        ''' </summary>
        Public TerminalCommand As Long
        Public PosUpdatesAvailable As Long
        Public PosCommandsAvailable As Long
        Public ClerkMessagesAvailable As Long
        Public MaxDownloadsReached As Boolean

        Public CompanyDomain As String
        Public EftDeviceUpdates As Integer
        Public ImageUpdatesAvailable As Long
        Public RouterIP As String
        Public Repatch As Boolean
        Public SetWindowsUpdate As WindowsUpdateStatus
        Public CompanyName As String
        Public LocationDesc As String
        Public LoadRemoteAssistance As Boolean
        Public StaggerDayMin As Integer
        Public SuspendTerminal As Boolean
        Public RemoteAssistanceEmail As String
        Public UpdateFrameWork As SoftwareFrameWorkTypes

    End Class
    ''' <summary>
    ''' Files starts as Nothing rather than an empty list, so a For Each over it throws
    ''' NullReferenceException unless it has been assigned.
    ''' </summary>
    Public Class BioFilesResult

        Public Property IsError As Boolean
        Public Property ErrorMessage As String
        Public Property Files As List(Of BioFileRec)

    End Class
    ''' <summary>
    ''' Written with explicit backing fields, but its getters return them unchanged, so ErrorMessage
    ''' and FileName read Nothing until set, unlike the strings of EcrRecord.
    ''' </summary>
    Public Class ClerkBioFileInfo

        Private m_lClerkIDField As Long
        Private m_lFingerIDField As Long
        Private m_arrDataField() As Byte
        Private m_bErrorField As Boolean
        Private m_szErrorField As String
        Private m_szFileNameField As String
        ''' <summary>
        ''' Stored separately from Data; nothing ties it to Data.Length, so the two can disagree,
        ''' for example FileLength 2048 with Data still Nothing.
        ''' </summary>
        Private m_lFileLengthField As Long
        ''' <summary>
        ''' Only stored here; no hash is computed or compared in this class.
        ''' </summary>
        Private m_bFileHasSameHashField As Boolean

        Public Property ClerkID As Long
            Get
                Return m_lClerkIDField
            End Get
            Set(value As Long)
                m_lClerkIDField = value
            End Set
        End Property

        Public Property FingerID As Long
            Get
                Return m_lFingerIDField
            End Get
            Set(value As Long)
                m_lFingerIDField = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the held array itself, so edits made through the getter change this object's
        ''' data.
        ''' </summary>
        Public Property Data As Byte()
            Get
                Return m_arrDataField
            End Get
            Set(value As Byte())
                m_arrDataField = value
            End Set
        End Property

        Public Property IsError As Boolean
            Get
                Return m_bErrorField
            End Get
            Set(value As Boolean)
                m_bErrorField = value
            End Set
        End Property

        Public Property ErrorMessage As String
            Get
                Return m_szErrorField
            End Get
            Set(value As String)
                m_szErrorField = value
            End Set
        End Property

        Public Property FileName As String
            Get
                Return m_szFileNameField
            End Get
            Set(value As String)
                m_szFileNameField = value
            End Set
        End Property

        Public Property FileLength As Long
            Get
                Return m_lFileLengthField
            End Get
            Set(value As Long)
                m_lFileLengthField = value
            End Set
        End Property

        Public Property FileHasSameHash As Boolean
            Get
                Return m_bFileHasSameHashField
            End Get
            Set(value As Boolean)
                m_bFileHasSameHashField = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' BioTemplatesDisabled is a separate flag from IsError, so a result can report neither, either
    ''' or both.
    ''' </summary>
    Public Class RequestBioTemplatesResult

        Private m_bErrorField As Boolean
        Private m_szErrorField As String
        Private m_arrTemplatesField() As ClerkBioFileInfo
        Private m_bBioTemplatesDisabledField As Boolean

        Public Property IsError As Boolean
            Get
                Return m_bErrorField
            End Get
            Set(value As Boolean)
                m_bErrorField = value
            End Set
        End Property

        Public Property ErrorMessage As String
            Get
                Return m_szErrorField
            End Get
            Set(value As String)
                m_szErrorField = value
            End Set
        End Property

        ''' <summary>
        ''' Stays Nothing until assigned; an empty array and Nothing are different states to a
        ''' caller that checks Length.
        ''' </summary>
        Public Property Templates As ClerkBioFileInfo()
            Get
                Return m_arrTemplatesField
            End Get
            Set(value As ClerkBioFileInfo())
                m_arrTemplatesField = value
            End Set
        End Property

        Public Property BioTemplatesDisabled As Boolean
            Get
                Return m_bBioTemplatesDisabledField
            End Get
            Set(value As Boolean)
                m_bBioTemplatesDisabledField = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Describes a file by name, CheckSum and Size without its bytes; nothing here checks the
    ''' format of CheckSum or that Size matches any data.
    ''' </summary>
    Public Class BioFileRec

        Public Property FileName As String
        Public Property CheckSum As String
        Public Property Size As Long
        Public Property ClerkID As Long
        Public Property FingerID As Long

    End Class
    ''' <summary>
    ''' Carries file bytes with a separate FileLength and a Status; as in ClerkBioFileInfo,
    ''' FileLength is not derived from Data.Length.
    ''' </summary>
    Public Class GetLicenceFileResult

        Public Property IsError As Boolean
        Public Property ErrorMessage As String
        Public Property Data As Byte()
        Public Property FileLength As Long
        Public Property Status As LicenceStatus

    End Class

    Partial Public Class LocationItem
        ''' <summary>
        ''' Private fields, so only members of LocationItem itself can read or set them; none of the
        ''' auto-properties below uses them as storage.
        ''' </summary>
        Private _AllowWebOrderCollection As Boolean
        Private _BAASiteCode As String
        ''' <summary>
        ''' Date fields here start at Date.MinValue until assigned.
        ''' </summary>
        Private _LastBAACheck As Date
        Private _ShopPic As String
        Private _CustomerWebOrderReportNum As Integer
        Private _ReportingArea As Integer
        Private _LastUpdated As Date
        Private _DeliveryChargeRule As Integer
        Private _VoucherCode As String
        Private _ExportRef As String
        Private _WebOrderingPriceLevel As Integer
        ''' <summary>
        ''' Amounts such as this are Double, a binary floating-point type, so sums like 0.1 + 0.2
        ''' are not exactly 0.3, and comparing them against a threshold with = can miss by a tiny
        ''' fraction.
        ''' </summary>
        Private _DeliveryMinSpend As Double
        Private _CollectMinSpend As Double
        Private _CollectChargeRule As Integer
        Private _DeliveryChargeThreshold As Double
        Private _DeliveryChargeAmount As Double
        Private _DeliveryNotAllowedUnder As Double
        Private _CollectChargeThreshold As Double
        Private _CollectChargeAmount As Double
        Private _CollectNotAllowedUnder As Double
        Private _DelServChgPerc As Double
        Private _ColServChgPerc As Double
        Private _MaxDeliveriesPerTimeSlot As Integer
        Private _MaxCollectionsPerTimeSlot As Integer
        Private _GiftCardExpireMonths As Integer
        Private _GiftCardCreditTimes As Integer
        Private _GiftCardDebitTimes As Integer
        Private _DepositReportNum As Integer
        Private _LedgerReportNum As Integer
        ''' <summary>
        ''' Text only; no address format is validated for this value.
        ''' </summary>
        Private _TrustedRouterIP As String
        Private _UseCPU As Integer
        Private _LocationCPU As String
        Private _AllowedMinsBeforeDelSlot As Integer
        Private _CustomerWebInvoiceReportNum As Integer
        Private _WebInvoiceStatementReportNum As Integer
        Private _DaysBefore As Integer
        Private _TimeBefore As Integer
        Private _CollectionMiles As Double
        Private _ExcludeFromWebReporting As Boolean
        Private _PNLLayoutNum As Integer
        Private _ExcludeFromTransfers As Boolean
        Private _DefaultPriceLevel As Integer
        Private _DefaultWebOrdersSeatingArea As Integer
        Private _DefaultCustomerOrdersSeatingArea As Integer
        Private _UsePLUScreenForProductSetup As Boolean
        Private _PayPalLocationID As String
        Private _Address1 As String
        Private _Address2 As String
        Private _Address3 As String
        Private _Address4 As String
        Private _CountryCode As String
        Private _MerchantOffset As Integer
        Private _InternalOrderReportNum As Integer
        Private _RTSLayoutNum As Integer
        Private _SiteEmailAddress As String
        Private _SiteEmailUsername As String
        Private _SiteEmailPassword As String
        Private _LiveResCustomerID As String
        Private _LiveResAPIKey As String
        Private _PayPalFlags As Integer
        Private _TabDuration As Integer
        Private _LogoCheckSum As String
        Private _WarnIfNumberOfInternalOrdersOutstanding As Integer
        Private _UseSeparateProductPrices As Boolean
        Private _WebOrderDeliveryOffline As Boolean
        Private _WebOrderCollectionOffline As Boolean
        Private _LastWebPollDateTime As Date
        Private _UseAddOnTax As Boolean
        Private _ImportFourthItems As Boolean
        Private _ExportFourthSales As Boolean
        Private _FourthUnitID As Integer
        Private _FourthSiteID As Integer
        Private _ExportToken As String
        Private _KVUpdateVersion As String
        Private _KVUpdateDate As Date
        Private _FourthExportType As Integer
        Private _FourthGUID As String
        Private _FourthFlags1 As Integer
        Private _TransferOutMax As Double
        Private _TransferInMax As Double
        Private _CashManagementUseSessions As Boolean
        Private _FourthMergedLocation As String
        Private _PepperLocationID As String
        Private _ExportFourthTA As Boolean
        Private _FourthUserName As String
        Private _FourthPassword As String
        Private _FourthWebServiceTimeout As Integer
        Private _FourthWebServiceURL As String
        Private _ExportFourthTeamHours As Boolean
        Private _ExportFourthPeoplesSystem As Boolean
        Private _ExportBAASales As Boolean
        Private _FourthTAExportType As Integer
        Private _PreventBulkUpdateTo As Boolean
        Private _VatNumber As String
        Private _ExportSelimaTA As Boolean
        Private _ExportSelimaSales As Boolean
        Private _CurrencyMethod As Integer
        Private _FourthTAGUID As String
        Private _SiteEmailFromName As String
        Private _DeclaredAsBanking As Integer
        Private _LockMovementsToBusinessSheetWeek As Boolean
        Private _DeliverooMediaNo As Integer
        Private _ExportCaterNetSales As Boolean
        Private _CashTransferInReportNum As Integer
        Private _CashTransferOutReportNum As Integer
        Private _DefaultWebOrdersSeatingAreaDelivery As Integer
        Private _DeliverooAdjustmentNo As Integer
        Private _SecAddress1 As String
        Private _SecAddress2 As String
        Private _SecAddress3 As String
        Private _SecAddress4 As String
        Private _SecPostcode As String
        Private _ThrAddress1 As String
        Private _ThrAddress2 As String
        Private _ThrAddress3 As String
        Private _ThrAddress4 As String
        Private _ThrPostcode As String
        Private _BulkUpdateFromGroup As Integer
        Private _POSLinkAutoSendHour As Integer
        Private _LocationTypePrev As String

        ''' <summary>
        ''' Auto-properties, each with its own implicit backing field; until assigned, Strings read
        ''' Nothing, numbers 0, Booleans False and UpdateDate Date.MinValue.
        ''' </summary>
        Public Property Location As String
        Public Property Description As String
        Public Property PadEODMins As Integer
        Public Property InUse As Boolean
        Public Property LocationType As String
        Public Property LocationGroup As Integer
        Public Property TillType As String
        Public Property FullName As String
        Public Property Address As String
        Public Property Postcode As String
        Public Property Contact As String
        Public Property Telephone As String
        Public Property Fax As String
        Public Property SiteReference As String
        Public Property ExcludeFromHomeLocation As Boolean
        Public Property RemoteSalesURL As String
        ''' <summary>
        ''' A Double with no range check, so any value, negative included, is stored as given.
        ''' </summary>
        Public Property CostPercent As Double
        Public Property MergeToLocation As String
        Public Property IsPremium As Boolean
        Public Property PurchaseOrderReportNum As Integer
        Public Property DeliveryReportNum As Integer
        Public Property ReturnReportNum As Integer
        Public Property WastageReportNum As Integer
        Public Property TransfersInReportNum As Integer
        Public Property TransfersOutReportNum As Integer
        Public Property CustomerOrderReportNum As Integer
        Public Property StockLinkLocation As String
        Public Property Area As String
        Public Property WRBDLayoutNum As Integer
        Public Property ScreenRes As Integer
        Public Property UpdateVersion As String
        Public Property UpdateHour As Integer
        Public Property UpdateDate As Date
        Public Property PayCode As String
        ''' <summary>
        ''' Any Double is accepted, including values outside the usual ±180 for longitude and ±90
        ''' for latitude.
        ''' </summary>
        Public Property Longitude As Double
        Public Property Latitude As Double
        Public Property DeliveryMiles As Double
        Public Property AllowWebOrderDelivery As Boolean

    End Class

End Class
