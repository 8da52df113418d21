' Declares the plain data shapes that cEPOSFileImportRequests exchanges: a large per-location
' settings record, result envelopes for version, category, stock, program-data and image requests,
' the records those envelopes carry, and enums that classify licences, applications, suspension,
' update state and frameworks. Every class here only stores values. No member computes, validates
' or converts anything, so all rules on ranges and consistency belong to whoever fills or reads
' these objects. Most envelopes pair an IsError flag and an ErrorMessage string with one list of
' records, and nothing ties the flag to the list, so a reader checks both. Nesting is by
' containment: CategoryResult holds CategoryItem objects that hold SubCatItem lists,
' GetProgramResult holds FieldInfo and DataLine lists, and ImageResult holds ImageUpdateFileRec
' entries.
Imports System
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports System.Reflection

Partial Public Class cEPOSFileImportRequests
  Inherits cSoapServiceBase
  Implements IDisposable

  Partial Public Class LocationItem

    ''' <summary>
    ''' LocationItem holds one location's settings as flat properties. Each getter returns its
    ''' backing field and each setter overwrites it with no check, so the value read back is exactly
    ''' the value last set, and nothing here rejects a negative amount, an out-of-range number or an
    ''' empty identifier. The Boolean flags are independent of one another; for example,
    ''' AllowWebOrderCollection is not kept consistent with WebOrderCollectionOffline.
    ''' </summary>
    Public Property AllowWebOrderCollection() As Boolean
      Get
        Return _AllowWebOrderCollection
      End Get
      Set(ByVal value As Boolean)
        _AllowWebOrderCollection = value
      End Set
    End Property

    Public Property BAASiteCode() As String
      Get
        Return _BAASiteCode
      End Get
      Set(ByVal value As String)
        _BAASiteCode = value
      End Set
    End Property

    ''' <summary>
    ''' LastBAACheck is a plain Date, not a DateTimeOffset, so it carries no UTC offset. Whether it
    ''' holds local or universal time depends on whoever sets it, and this class never converts or
    ''' compares it.
    ''' </summary>
    Public Property LastBAACheck() As Date
      Get
        Return _LastBAACheck
      End Get
      Set(ByVal value As Date)
        _LastBAACheck = value
      End Set
    End Property

    Public Property ShopPic() As String
      Get
        Return _ShopPic
      End Get
      Set(ByVal value As String)
        _ShopPic = value
      End Set
    End Property

    ''' <summary>
    ''' The properties ending in ReportNum are bare Integers with no lookup behind them. A number
    ''' that matches nothing is stored as readily as a valid one, so any check has to happen where
    ''' the report is resolved.
    ''' </summary>
    Public Property CustomerWebOrderReportNum() As Integer
      Get
        Return _CustomerWebOrderReportNum
      End Get
      Set(ByVal value As Integer)
        _CustomerWebOrderReportNum = value
      End Set
    End Property

    ''' <summary>
    ''' ReportingArea is a number only. Grouping locations by it, and deciding what zero means, is
    ''' left to the readers of the value.
    ''' </summary>
    Public Property ReportingArea() As Integer
      Get
        Return _ReportingArea
      End Get
      Set(ByVal value As Integer)
        _ReportingArea = value
      End Set
    End Property

    ''' <summary>
    ''' LastUpdated is only stored here. Setting another property does not refresh it, so a writer
    ''' that changes settings must also set this value if it is relied on to spot changes.
    ''' </summary>
    Public Property LastUpdated() As Date
      Get
        Return _LastUpdated
      End Get
      Set(ByVal value As Date)
        _LastUpdated = value
      End Set
    End Property

    ''' <summary>
    ''' DeliveryChargeRule and the Delivery amounts that follow are separate settings that this
    ''' class never applies. How a rule number chooses between the threshold, the amount and the
    ''' minimum-spend values is decided by the code that reads them.
    ''' </summary>
    Public Property DeliveryChargeRule() As Integer
      Get
        Return _DeliveryChargeRule
      End Get
      Set(ByVal value As Integer)
        _DeliveryChargeRule = value
      End Set
    End Property

    Public Property VoucherCode() As String
      Get
        Return _VoucherCode
      End Get
      Set(ByVal value As String)
        _VoucherCode = value
      End Set
    End Property

    ''' <summary>
    ''' ExportRef is free text that is copied as given. Nothing makes it unique across locations, so
    ''' a lookup by ExportRef can match more than one LocationItem.
    ''' </summary>
    Public Property ExportRef() As String
      Get
        Return _ExportRef
      End Get
      Set(ByVal value As String)
        _ExportRef = value
      End Set
    End Property

    ''' <summary>
    ''' WebOrderingPriceLevel and DefaultPriceLevel are separate Integers. Setting one does not fall
    ''' back to or copy the other.
    ''' </summary>
    Public Property WebOrderingPriceLevel() As Integer
      Get
        Return _WebOrderingPriceLevel
      End Get
      Set(ByVal value As Integer)
        _WebOrderingPriceLevel = value
      End Set
    End Property

    ''' <summary>
    ''' Money and threshold values in this class, such as DeliveryMinSpend and CollectMinSpend, are
    ''' Double rather than Decimal. A value like 0.10 is held as the nearest binary fraction, so
    ''' comparing a spend total against one of these works best with a small tolerance rather than
    ''' exact equality.
    ''' </summary>
    Public Property DeliveryMinSpend() As Double
      Get
        Return _DeliveryMinSpend
      End Get
      Set(ByVal value As Double)
        _DeliveryMinSpend = value
      End Set
    End Property

    Public Property CollectMinSpend() As Double
      Get
        Return _CollectMinSpend
      End Get
      Set(ByVal value As Double)
        _CollectMinSpend = value
      End Set
    End Property

    ''' <summary>
    ''' The collection side has its own rule, threshold, amount, not-allowed-under and percentage
    ''' values, which parallel the delivery ones. Changing one set never touches the other, so a
    ''' location that offers both needs both sets filled.
    ''' </summary>
    Public Property CollectChargeRule() As Integer
      Get
        Return _CollectChargeRule
      End Get
      Set(ByVal value As Integer)
        _CollectChargeRule = value
      End Set
    End Property

    Public Property DeliveryChargeThreshold() As Double
      Get
        Return _DeliveryChargeThreshold
      End Get
      Set(ByVal value As Double)
        _DeliveryChargeThreshold = value
      End Set
    End Property

    Public Property DeliveryChargeAmount() As Double
      Get
        Return _DeliveryChargeAmount
      End Get
      Set(ByVal value As Double)
        _DeliveryChargeAmount = value
      End Set
    End Property

    ''' <summary>
    ''' DeliveryNotAllowedUnder, DeliveryMinSpend and DeliveryChargeThreshold are stored
    ''' independently, and no order between them is enforced. A threshold set below the
    ''' not-allowed-under value is accepted here without complaint.
    ''' </summary>
    Public Property DeliveryNotAllowedUnder() As Double
      Get
        Return _DeliveryNotAllowedUnder
      End Get
      Set(ByVal value As Double)
        _DeliveryNotAllowedUnder = value
      End Set
    End Property

    Public Property CollectChargeThreshold() As Double
      Get
        Return _CollectChargeThreshold
      End Get
      Set(ByVal value As Double)
        _CollectChargeThreshold = value
      End Set
    End Property

    Public Property CollectChargeAmount() As Double
      Get
        Return _CollectChargeAmount
      End Get
      Set(ByVal value As Double)
        _CollectChargeAmount = value
      End Set
    End Property

    Public Property CollectNotAllowedUnder() As Double
      Get
        Return _CollectNotAllowedUnder
      End Get
      Set(ByVal value As Double)
        _CollectNotAllowedUnder = value
      End Set
    End Property

    ''' <summary>
    ''' The service charge percentages are Doubles with no scale fixed here. Whether 12.5 means
    ''' twelve and a half percent is settled by the code that uses them, and nothing stops negative
    ''' values or values above 100.
    ''' </summary>
    Public Property DelServChgPerc() As Double
      Get
        Return _DelServChgPerc
      End Get
      Set(ByVal value As Double)
        _DelServChgPerc = value
      End Set
    End Property

    Public Property ColServChgPerc() As Double
      Get
        Return _ColServChgPerc
      End Get
      Set(ByVal value As Double)
        _ColServChgPerc = value
      End Set
    End Property

    ''' <summary>
    ''' The per-slot maximums are stored as given, with zero and negative values accepted. This
    ''' class does not say whether zero means no limit or no slots at all.
    ''' </summary>
    Public Property MaxDeliveriesPerTimeSlot() As Integer
      Get
        Return _MaxDeliveriesPerTimeSlot
      End Get
      Set(ByVal value As Integer)
        _MaxDeliveriesPerTimeSlot = value
      End Set
    End Property

    Public Property MaxCollectionsPerTimeSlot() As Integer
      Get
        Return _MaxCollectionsPerTimeSlot
      End Get
      Set(ByVal value As Integer)
        _MaxCollectionsPerTimeSlot = value
      End Set
    End Property

    ''' <summary>
    ''' The three gift card Integers are independent counts with no bounds. A reader that uses
    ''' GiftCardExpireMonths to add months to a date must guard against negative or very large
    ''' values itself.
    ''' </summary>
    Public Property GiftCardExpireMonths() As Integer
      Get
        Return _GiftCardExpireMonths
      End Get
      Set(ByVal value As Integer)
        _GiftCardExpireMonths = value
      End Set
    End Property

    Public Property GiftCardCreditTimes() As Integer
      Get
        Return _GiftCardCreditTimes
      End Get
      Set(ByVal value As Integer)
        _GiftCardCreditTimes = value
      End Set
    End Property

    Public Property GiftCardDebitTimes() As Integer
      Get
        Return _GiftCardDebitTimes
      End Get
      Set(ByVal value As Integer)
        _GiftCardDebitTimes = value
      End Set
    End Property

    Public Property DepositReportNum() As Integer
      Get
        Return _DepositReportNum
      End Get
      Set(ByVal value As Integer)
        _DepositReportNum = value
      End Set
    End Property

    Public Property LedgerReportNum() As Integer
      Get
        Return _LedgerReportNum
      End Get
      Set(ByVal value As Integer)
        _LedgerReportNum = value
      End Set
    End Property

    ''' <summary>
    ''' TrustedRouterIP is free text and is never parsed as an address here. A malformed or empty
    ''' string is kept unchanged until something tries to use it.
    ''' </summary>
    Public Property TrustedRouterIP() As String
      Get
        Return _TrustedRouterIP
      End Get
      Set(ByVal value As String)
        _TrustedRouterIP = value
      End Set
    End Property

    Public Property UseCPU() As Integer
      Get
        Return _UseCPU
      End Get
      Set(ByVal value As Integer)
        _UseCPU = value
      End Set
    End Property

    Public Property LocationCPU() As String
      Get
        Return _LocationCPU
      End Get
      Set(ByVal value As String)
        _LocationCPU = value
      End Set
    End Property

    ''' <summary>
    ''' AllowedMinsBeforeDelSlot is an Integer minute count with no range check, so a negative value
    ''' is stored as is.
    ''' </summary>
    Public Property AllowedMinsBeforeDelSlot() As Integer
      Get
        Return _AllowedMinsBeforeDelSlot
      End Get
      Set(ByVal value As Integer)
        _AllowedMinsBeforeDelSlot = value
      End Set
    End Property

    Public Property CustomerWebInvoiceReportNum() As Integer
      Get
        Return _CustomerWebInvoiceReportNum
      End Get
      Set(ByVal value As Integer)
        _CustomerWebInvoiceReportNum = value
      End Set
    End Property

    Public Property WebInvoiceStatementReportNum() As Integer
      Get
        Return _WebInvoiceStatementReportNum
      End Get
      Set(ByVal value As Integer)
        _WebInvoiceStatementReportNum = value
      End Set
    End Property

    ''' <summary>
    ''' DaysBefore and TimeBefore are plain Integers whose units are not fixed by this class. They
    ''' are stored and returned unchanged.
    ''' </summary>
    Public Property DaysBefore() As Integer
      Get
        Return _DaysBefore
      End Get
      Set(ByVal value As Integer)
        _DaysBefore = value
      End Set
    End Property

    Public Property TimeBefore() As Integer
      Get
        Return _TimeBefore
      End Get
      Set(ByVal value As Integer)
        _TimeBefore = value
      End Set
    End Property

    ''' <summary>
    ''' CollectionMiles is a Double distance stored as given. Any radius test built on it is
    ''' computed by the reader.
    ''' </summary>
    Public Property CollectionMiles() As Double
      Get
        Return _CollectionMiles
      End Get
      Set(ByVal value As Double)
        _CollectionMiles = value
      End Set
    End Property

    ''' <summary>
    ''' ExcludeFromWebReporting and ExcludeFromTransfers are separate switches; setting one has no
    ''' effect on the other.
    ''' </summary>
    Public Property ExcludeFromWebReporting() As Boolean
      Get
        Return _ExcludeFromWebReporting
      End Get
      Set(ByVal value As Boolean)
        _ExcludeFromWebReporting = value
      End Set
    End Property

    Public Property PNLLayoutNum() As Integer
      Get
        Return _PNLLayoutNum
      End Get
      Set(ByVal value As Integer)
        _PNLLayoutNum = value
      End Set
    End Property

    Public Property ExcludeFromTransfers() As Boolean
      Get
        Return _ExcludeFromTransfers
      End Get
      Set(ByVal value As Boolean)
        _ExcludeFromTransfers = value
      End Set
    End Property

    Public Property DefaultPriceLevel() As Integer
      Get
        Return _DefaultPriceLevel
      End Get
      Set(ByVal value As Integer)
        _DefaultPriceLevel = value
      End Set
    End Property

    ''' <summary>
    ''' DefaultWebOrdersSeatingArea, DefaultCustomerOrdersSeatingArea and
    ''' DefaultWebOrdersSeatingAreaDelivery are three separate numbers. None of them falls back to
    ''' another when it is zero or unset.
    ''' </summary>
    Public Property DefaultWebOrdersSeatingArea() As Integer
      Get
        Return _DefaultWebOrdersSeatingArea
      End Get
      Set(ByVal value As Integer)
        _DefaultWebOrdersSeatingArea = value
      End Set
    End Property

    Public Property DefaultCustomerOrdersSeatingArea() As Integer
      Get
        Return _DefaultCustomerOrdersSeatingArea
      End Get
      Set(ByVal value As Integer)
        _DefaultCustomerOrdersSeatingArea = value
      End Set
    End Property

    Public Property UsePLUScreenForProductSetup() As Boolean
      Get
        Return _UsePLUScreenForProductSetup
      End Get
      Set(ByVal value As Boolean)
        _UsePLUScreenForProductSetup = value
      End Set
    End Property

    Public Property PayPalLocationID() As String
      Get
        Return _PayPalLocationID
      End Get
      Set(ByVal value As String)
        _PayPalLocationID = value
      End Set
    End Property

    ''' <summary>
    ''' The four address lines are independent strings. Nothing here trims, joins or checks them, so
    ''' a blank line in the middle is kept as it is.
    ''' </summary>
    Public Property Address1() As String
      Get
        Return _Address1
      End Get
      Set(ByVal value As String)
        _Address1 = value
      End Set
    End Property

    Public Property Address2() As String
      Get
        Return _Address2
      End Get
      Set(ByVal value As String)
        _Address2 = value
      End Set
    End Property

    Public Property Address3() As String
      Get
        Return _Address3
      End Get
      Set(ByVal value As String)
        _Address3 = value
      End Set
    End Property

    Public Property Address4() As String
      Get
        Return _Address4
      End Get
      Set(ByVal value As String)
        _Address4 = value
      End Set
    End Property

    Public Property CountryCode() As String
      Get
        Return _CountryCode
      End Get
      Set(ByVal value As String)
        _CountryCode = value
      End Set
    End Property

    ''' <summary>
    ''' MerchantOffset is a plain Integer offset. Its unit and sign convention are fixed by its
    ''' readers, not here.
    ''' </summary>
    Public Property MerchantOffset() As Integer
      Get
        Return _MerchantOffset
      End Get
      Set(ByVal value As Integer)
        _MerchantOffset = value
      End Set
    End Property

    Public Property InternalOrderReportNum() As Integer
      Get
        Return _InternalOrderReportNum
      End Get
      Set(ByVal value As Integer)
        _InternalOrderReportNum = value
      End Set
    End Property

    Public Property RTSLayoutNum() As Integer
      Get
        Return _RTSLayoutNum
      End Get
      Set(ByVal value As Integer)
        _RTSLayoutNum = value
      End Set
    End Property

    ''' <summary>
    ''' The site email settings are plain strings kept exactly as set. The SiteEmailPassword getter
    ''' returns the stored text unchanged, so any code that writes out every public property of a
    ''' LocationItem writes this value as well.
    ''' </summary>
    Public Property SiteEmailAddress() As String
      Get
        Return _SiteEmailAddress
      End Get
      Set(ByVal value As String)
        _SiteEmailAddress = value
      End Set
    End Property

    Public Property SiteEmailUsername() As String
      Get
        Return _SiteEmailUsername
      End Get
      Set(ByVal value As String)
        _SiteEmailUsername = value
      End Set
    End Property

    Public Property SiteEmailPassword() As String
      Get
        Return _SiteEmailPassword
      End Get
      Set(ByVal value As String)
        _SiteEmailPassword = value
      End Set
    End Property

    Public Property LiveResCustomerID() As String
      Get
        Return _LiveResCustomerID
      End Get
      Set(ByVal value As String)
        _LiveResCustomerID = value
      End Set
    End Property

    Public Property LiveResAPIKey() As String
      Get
        Return _LiveResAPIKey
      End Get
      Set(ByVal value As String)
        _LiveResAPIKey = value
      End Set
    End Property

    ''' <summary>
    ''' PayPalFlags holds a whole Integer, and this class defines no named bits for it. Any bitwise
    ''' reading of the value is up to the caller.
    ''' </summary>
    Public Property PayPalFlags() As Integer
      Get
        Return _PayPalFlags
      End Get
      Set(ByVal value As Integer)
        _PayPalFlags = value
      End Set
    End Property

    Public Property TabDuration() As Integer
      Get
        Return _TabDuration
      End Get
      Set(ByVal value As Integer)
        _TabDuration = value
      End Set
    End Property

    ''' <summary>
    ''' LogoCheckSum is stored as text only. No checksum is calculated here, so it matches a logo
    ''' only as far as the writer kept it in step.
    ''' </summary>
    Public Property LogoCheckSum() As String
      Get
        Return _LogoCheckSum
      End Get
      Set(ByVal value As String)
        _LogoCheckSum = value
      End Set
    End Property

    Public Property WarnIfNumberOfInternalOrdersOutstanding() As Integer
      Get
        Return _WarnIfNumberOfInternalOrdersOutstanding
      End Get
      Set(ByVal value As Integer)
        _WarnIfNumberOfInternalOrdersOutstanding = value
      End Set
    End Property

    Public Property UseSeparateProductPrices() As Boolean
      Get
        Return _UseSeparateProductPrices
      End Get
      Set(ByVal value As Boolean)
        _UseSeparateProductPrices = value
      End Set
    End Property

    ''' <summary>
    ''' The two offline flags switch delivery and collection separately. A location can be online
    ''' for one and offline for the other.
    ''' </summary>
    Public Property WebOrderDeliveryOffline() As Boolean
      Get
        Return _WebOrderDeliveryOffline
      End Get
      Set(ByVal value As Boolean)
        _WebOrderDeliveryOffline = value
      End Set
    End Property

    Public Property WebOrderCollectionOffline() As Boolean
      Get
        Return _WebOrderCollectionOffline
      End Get
      Set(ByVal value As Boolean)
        _WebOrderCollectionOffline = value
      End Set
    End Property

    ''' <summary>
    ''' LastWebPollDateTime is a plain Date that is only stored here. Nothing updates it
    ''' automatically when a poll happens.
    ''' </summary>
    Public Property LastWebPollDateTime() As Date
      Get
        Return _LastWebPollDateTime
      End Get
      Set(ByVal value As Date)
        _LastWebPollDateTime = value
      End Set
    End Property

    Public Property UseAddOnTax() As Boolean
      Get
        Return _UseAddOnTax
      End Get
      Set(ByVal value As Boolean)
        _UseAddOnTax = value
      End Set
    End Property

    Public Property ImportFourthItems() As Boolean
      Get
        Return _ImportFourthItems
      End Get
      Set(ByVal value As Boolean)
        _ImportFourthItems = value
      End Set
    End Property

    Public Property ExportFourthSales() As Boolean
      Get
        Return _ExportFourthSales
      End Get
      Set(ByVal value As Boolean)
        _ExportFourthSales = value
      End Set
    End Property

    ''' <summary>
    ''' FourthUnitID and FourthSiteID are separate Integers. Nothing checks that they belong
    ''' together.
    ''' </summary>
    Public Property FourthUnitID() As Integer
      Get
        Return _FourthUnitID
      End Get
      Set(ByVal value As Integer)
        _FourthUnitID = value
      End Set
    End Property

    Public Property FourthSiteID() As Integer
      Get
        Return _FourthSiteID
      End Get
      Set(ByVal value As Integer)
        _FourthSiteID = value
      End Set
    End Property

    ''' <summary>
    ''' ExportToken is held as a plain string and returned unchanged.
    ''' </summary>
    Public Property ExportToken() As String
      Get
        Return _ExportToken
      End Get
      Set(ByVal value As String)
        _ExportToken = value
      End Set
    End Property

    ''' <summary>
    ''' KVUpdateVersion is a string, so ordering by plain string comparison puts "10" before "9".
    ''' Parse the parts as numbers before comparing if order matters. KVUpdateDate is stored
    ''' separately and is not derived from the version.
    ''' </summary>
    Public Property KVUpdateVersion() As String
      Get
        Return _KVUpdateVersion
      End Get
      Set(ByVal value As String)
        _KVUpdateVersion = value
      End Set
    End Property

    Public Property KVUpdateDate() As Date
      Get
        Return _KVUpdateDate
      End Get
      Set(ByVal value As Date)
        _KVUpdateDate = value
      End Set
    End Property

    Public Property FourthExportType() As Integer
      Get
        Return _FourthExportType
      End Get
      Set(ByVal value As Integer)
        _FourthExportType = value
      End Set
    End Property

    ''' <summary>
    ''' FourthGUID and FourthTAGUID are strings and are never parsed as Guid values here. A
    ''' malformed value only fails when a reader tries to convert it.
    ''' </summary>
    Public Property FourthGUID() As String
      Get
        Return _FourthGUID
      End Get
      Set(ByVal value As String)
        _FourthGUID = value
      End Set
    End Property

    ''' <summary>
    ''' FourthFlags1 is a whole Integer with no named bits defined in this class.
    ''' </summary>
    Public Property FourthFlags1() As Integer
      Get
        Return _FourthFlags1
      End Get
      Set(ByVal value As Integer)
        _FourthFlags1 = value
      End Set
    End Property

    ''' <summary>
    ''' TransferOutMax and TransferInMax are independent Doubles. Neither limits the other, and
    ''' negative values are accepted.
    ''' </summary>
    Public Property TransferOutMax() As Double
      Get
        Return _TransferOutMax
      End Get
      Set(ByVal value As Double)
        _TransferOutMax = value
      End Set
    End Property

    Public Property TransferInMax() As Double
      Get
        Return _TransferInMax
      End Get
      Set(ByVal value As Double)
        _TransferInMax = value
      End Set
    End Property

    Public Property CashManagementUseSessions() As Boolean
      Get
        Return _CashManagementUseSessions
      End Get
      Set(ByVal value As Boolean)
        _CashManagementUseSessions = value
      End Set
    End Property

    Public Property FourthMergedLocation() As String
      Get
        Return _FourthMergedLocation
      End Get
      Set(ByVal value As String)
        _FourthMergedLocation = value
      End Set
    End Property

    Public Property PepperLocationID() As String
      Get
        Return _PepperLocationID
      End Get
      Set(ByVal value As String)
        _PepperLocationID = value
      End Set
    End Property

    Public Property ExportFourthTA() As Boolean
      Get
        Return _ExportFourthTA
      End Get
      Set(ByVal value As Boolean)
        _ExportFourthTA = value
      End Set
    End Property

    ''' <summary>
    ''' FourthUserName and FourthPassword are plain strings returned exactly as stored, with no
    ''' masking or transformation.
    ''' </summary>
    Public Property FourthUserName() As String
      Get
        Return _FourthUserName
      End Get
      Set(ByVal value As String)
        _FourthUserName = value
      End Set
    End Property

    Public Property FourthPassword() As String
      Get
        Return _FourthPassword
      End Get
      Set(ByVal value As String)
        _FourthPassword = value
      End Set
    End Property

    ''' <summary>
    ''' FourthWebServiceTimeout has no unit fixed here, and zero or a negative number is stored as
    ''' given. FourthWebServiceURL is never validated as a URI.
    ''' </summary>
    Public Property FourthWebServiceTimeout() As Integer
      Get
        Return _FourthWebServiceTimeout
      End Get
      Set(ByVal value As Integer)
        _FourthWebServiceTimeout = value
      End Set
    End Property

    Public Property FourthWebServiceURL() As String
      Get
        Return _FourthWebServiceURL
      End Get
      Set(ByVal value As String)
        _FourthWebServiceURL = value
      End Set
    End Property

    Public Property ExportFourthTeamHours() As Boolean
      Get
        Return _ExportFourthTeamHours
      End Get
      Set(ByVal value As Boolean)
        _ExportFourthTeamHours = value
      End Set
    End Property

    Public Property ExportFourthPeoplesSystem() As Boolean
      Get
        Return _ExportFourthPeoplesSystem
      End Get
      Set(ByVal value As Boolean)
        _ExportFourthPeoplesSystem = value
      End Set
    End Property

    Public Property ExportBAASales() As Boolean
      Get
        Return _ExportBAASales
      End Get
      Set(ByVal value As Boolean)
        _ExportBAASales = value
      End Set
    End Property

    Public Property FourthTAExportType() As Integer
      Get
        Return _FourthTAExportType
      End Get
      Set(ByVal value As Integer)
        _FourthTAExportType = value
      End Set
    End Property

    ''' <summary>
    ''' PreventBulkUpdateTo is a Boolean and BulkUpdateFromGroup is a group number. This class does
    ''' not combine them; both are read separately by whatever performs bulk updates.
    ''' </summary>
    Public Property PreventBulkUpdateTo() As Boolean
      Get
        Return _PreventBulkUpdateTo
      End Get
      Set(ByVal value As Boolean)
        _PreventBulkUpdateTo = value
      End Set
    End Property

    Public Property VatNumber() As String
      Get
        Return _VatNumber
      End Get
      Set(ByVal value As String)
        _VatNumber = value
      End Set
    End Property

    Public Property ExportSelimaTA() As Boolean
      Get
        Return _ExportSelimaTA
      End Get
      Set(ByVal value As Boolean)
        _ExportSelimaTA = value
      End Set
    End Property

    Public Property ExportSelimaSales() As Boolean
      Get
        Return _ExportSelimaSales
      End Get
      Set(ByVal value As Boolean)
        _ExportSelimaSales = value
      End Set
    End Property

    ''' <summary>
    ''' CurrencyMethod is a bare Integer with no enum attached, so any number is accepted.
    ''' </summary>
    Public Property CurrencyMethod() As Integer
      Get
        Return _CurrencyMethod
      End Get
      Set(ByVal value As Integer)
        _CurrencyMethod = value
      End Set
    End Property

    Public Property FourthTAGUID() As String
      Get
        Return _FourthTAGUID
      End Get
      Set(ByVal value As String)
        _FourthTAGUID = value
      End Set
    End Property

    Public Property SiteEmailFromName() As String
      Get
        Return _SiteEmailFromName
      End Get
      Set(ByVal value As String)
        _SiteEmailFromName = value
      End Set
    End Property

    ''' <summary>
    ''' DeclaredAsBanking is an Integer, not a Boolean, so it can hold values other than 0 and 1.
    ''' </summary>
    Public Property DeclaredAsBanking() As Integer
      Get
        Return _DeclaredAsBanking
      End Get
      Set(ByVal value As Integer)
        _DeclaredAsBanking = value
      End Set
    End Property

    Public Property LockMovementsToBusinessSheetWeek() As Boolean
      Get
        Return _LockMovementsToBusinessSheetWeek
      End Get
      Set(ByVal value As Boolean)
        _LockMovementsToBusinessSheetWeek = value
      End Set
    End Property

    ''' <summary>
    ''' DeliverooMediaNo and DeliverooAdjustmentNo are separate numbers with no lookup behind them.
    ''' </summary>
    Public Property DeliverooMediaNo() As Integer
      Get
        Return _DeliverooMediaNo
      End Get
      Set(ByVal value As Integer)
        _DeliverooMediaNo = value
      End Set
    End Property

    Public Property ExportCaterNetSales() As Boolean
      Get
        Return _ExportCaterNetSales
      End Get
      Set(ByVal value As Boolean)
        _ExportCaterNetSales = value
      End Set
    End Property

    Public Property CashTransferInReportNum() As Integer
      Get
        Return _CashTransferInReportNum
      End Get
      Set(ByVal value As Integer)
        _CashTransferInReportNum = value
      End Set
    End Property

    Public Property CashTransferOutReportNum() As Integer
      Get
        Return _CashTransferOutReportNum
      End Get
      Set(ByVal value As Integer)
        _CashTransferOutReportNum = value
      End Set
    End Property

    Public Property DefaultWebOrdersSeatingAreaDelivery() As Integer
      Get
        Return _DefaultWebOrdersSeatingAreaDelivery
      End Get
      Set(ByVal value As Integer)
        _DefaultWebOrdersSeatingAreaDelivery = value
      End Set
    End Property

    Public Property DeliverooAdjustmentNo() As Integer
      Get
        Return _DeliverooAdjustmentNo
      End Get
      Set(ByVal value As Integer)
        _DeliverooAdjustmentNo = value
      End Set
    End Property

    ''' <summary>
    ''' The Sec and Thr groups each hold four address lines and a postcode, independent of Address1
    ''' to Address4. Setting one group never copies into another.
    ''' </summary>
    Public Property SecAddress1() As String
      Get
        Return _SecAddress1
      End Get
      Set(ByVal value As String)
        _SecAddress1 = value
      End Set
    End Property

    Public Property SecAddress2() As String
      Get
        Return _SecAddress2
      End Get
      Set(ByVal value As String)
        _SecAddress2 = value
      End Set
    End Property

    Public Property SecAddress3() As String
      Get
        Return _SecAddress3
      End Get
      Set(ByVal value As String)
        _SecAddress3 = value
      End Set
    End Property

    Public Property SecAddress4() As String
      Get
        Return _SecAddress4
      End Get
      Set(ByVal value As String)
        _SecAddress4 = value
      End Set
    End Property

    Public Property SecPostcode() As String
      Get
        Return _SecPostcode
      End Get
      Set(ByVal value As String)
        _SecPostcode = value
      End Set
    End Property

    Public Property ThrAddress1() As String
      Get
        Return _ThrAddress1
      End Get
      Set(ByVal value As String)
        _ThrAddress1 = value
      End Set
    End Property

    Public Property ThrAddress2() As String
      Get
        Return _ThrAddress2
      End Get
      Set(ByVal value As String)
        _ThrAddress2 = value
      End Set
    End Property

    Public Property ThrAddress3() As String
      Get
        Return _ThrAddress3
      End Get
      Set(ByVal value As String)
        _ThrAddress3 = value
      End Set
    End Property

    Public Property ThrAddress4() As String
      Get
        Return _ThrAddress4
      End Get
      Set(ByVal value As String)
        _ThrAddress4 = value
      End Set
    End Property

    Public Property ThrPostcode() As String
      Get
        Return _ThrPostcode
      End Get
      Set(ByVal value As String)
        _ThrPostcode = value
      End Set
    End Property

    Public Property BulkUpdateFromGroup() As Integer
      Get
        Return _BulkUpdateFromGroup
      End Get
      Set(ByVal value As Integer)
        _BulkUpdateFromGroup = value
      End Set
    End Property

    ''' <summary>
    ''' POSLinkAutoSendHour has no range check, so 24 or -1 is stored as readily as 0 to 23. A
    ''' reader that uses it as an hour of the day must bound it first.
    ''' </summary>
    Public Property POSLinkAutoSendHour() As Integer
      Get
        Return _POSLinkAutoSendHour
      End Get
      Set(ByVal value As Integer)
        _POSLinkAutoSendHour = value
      End Set
    End Property

    Public Property LocationTypePrev() As String
      Get
        Return _LocationTypePrev
      End Get
      Set(ByVal value As String)
        _LocationTypePrev = value
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Envelope for a version query: IsError with ErrorMessage reports failure, and Versions carries
  ''' the records. The setters use the implicit Value parameter, which behaves the same as the
  ''' explicit ByVal value form used in the other classes. Versions starts as Nothing until
  ''' assigned, so iterating it needs a null check.
  ''' </summary>
  Public Class GetVersionsResult
    Private _IsError As Boolean
    Public Property IsError() As Boolean
      Get
        Return _IsError
      End Get
      Set
        _IsError = Value
      End Set
    End Property
    Private _ErrorMessage As String
    Public Property ErrorMessage() As String
      Get
        Return _ErrorMessage
      End Get
      Set
        _ErrorMessage = Value
      End Set
    End Property
    Private _Versions As List(Of VersionRecord)
    Public Property Versions() As List(Of VersionRecord)
      Get
        Return _Versions
      End Get
      Set
        _Versions = Value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' VersionRecord is one release entry whose timestamp is split into six Integer parts instead of
  ''' a Date. The parts are never checked, so Month = 13 or Hour = 24 is stored, and building a Date
  ''' with New Date(Year, Month, Day, Hour, Min, Sec) from such parts throws
  ''' ArgumentOutOfRangeException.
  ''' </summary>
  Public Class VersionRecord
    ''' <summary>
    ''' Release starts as String.Empty rather than Nothing, so it can be compared without a null
    ''' check even when never set. The numeric fields below start at 0, the Boolean at False, and
    ''' ErrorMessage at Nothing.
    ''' </summary>
    Private _Release As String = String.Empty
    Public Property Release() As String
      Get
        Return _Release
      End Get
      Set(ByVal value As String)
        _Release = value
      End Set
    End Property

    Private _Day As Integer
    Public Property Day() As Integer
      Get
        Return _Day
      End Get
      Set(ByVal value As Integer)
        _Day = value
      End Set
    End Property

    Private _Month As Integer
    Public Property Month() As Integer
      Get
        Return _Month
      End Get
      Set(ByVal value As Integer)
        _Month = value
      End Set
    End Property

    Private _Year As Integer
    Public Property Year() As Integer
      Get
        Return _Year
      End Get
      Set(ByVal value As Integer)
        _Year = value
      End Set
    End Property

    Private _Hour As Integer
    Public Property Hour() As Integer
      Get
        Return _Hour
      End Get
      Set(ByVal value As Integer)
        _Hour = value
      End Set
    End Property

    Private _Min As Integer
    Public Property Min() As Integer
      Get
        Return _Min
      End Get
      Set(ByVal value As Integer)
        _Min = value
      End Set
    End Property

    Private _Sec As Integer
    Public Property Sec() As Integer
      Get
        Return _Sec
      End Get
      Set(ByVal value As Integer)
        _Sec = value
      End Set
    End Property

    ''' <summary>
    ''' Each VersionRecord carries its own IsError and ErrorMessage, separate from those on
    ''' GetVersionsResult. A result can be fine overall while single records are flagged, or the
    ''' other way round, and nothing keeps the two levels in step.
    ''' </summary>
    Private _IsError As Boolean
    Public Property IsError() As Boolean
      Get
        Return _IsError
      End Get
      Set(ByVal value As Boolean)
        _IsError = value
      End Set
    End Property

    Private _ErrorMessage As String
    Public Property ErrorMessage() As String
      Get
        Return _ErrorMessage
      End Get
      Set(ByVal value As String)
        _ErrorMessage = value
      End Set
    End Property

    ''' <summary>
    ''' An unset UpdateFrameWork reads as SoftwareFrameWorkTypes.Unknown, because an enum field
    ''' starts at its zero member.
    ''' </summary>
    Private _UpdateFrameWork As SoftwareFrameWorkTypes
    Public Property UpdateFrameWork() As SoftwareFrameWorkTypes
      Get
        Return _UpdateFrameWork
      End Get
      Set(ByVal value As SoftwareFrameWorkTypes)
        _UpdateFrameWork = value
      End Set
    End Property


  End Class

  ''' <summary>
  ''' CategoryResult uses the same envelope pattern: the error pair plus a Category list that stays
  ''' Nothing until assigned.
  ''' </summary>
  Public Class CategoryResult
    Private _IsError As Boolean
    Public Property IsError() As Boolean
      Get
        Return _IsError
      End Get
      Set(ByVal value As Boolean)
        _IsError = value
      End Set
    End Property
    Private _ErrorMessage As String
    Public Property ErrorMessage() As String
      Get
        Return _ErrorMessage
      End Get
      Set(ByVal value As String)
        _ErrorMessage = value
      End Set
    End Property
    Private _Category As List(Of CategoryItem)
    Public Property Category() As List(Of CategoryItem)
      Get
        Return _Category
      End Get
      Set(ByVal value As List(Of CategoryItem))
        _Category = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' SubCatItem is identified by the pair Category and SubCat, but uniqueness is not enforced, so a
  ''' list can hold two entries with the same pair. SalesNominal here is a single Integer, unlike
  ''' the array of the same name on CategoryItem.
  ''' </summary>
  Public Class SubCatItem
    Private _Category As Integer
    Public Property Category() As Integer
      Get
        Return _Category
      End Get
      Set(ByVal value As Integer)
        _Category = value
      End Set
    End Property
    Private _SubCat As Integer
    Public Property SubCat() As Integer
      Get
        Return _SubCat
      End Get
      Set(ByVal value As Integer)
        _SubCat = value
      End Set
    End Property
    Private _Description As String
    Public Property Description() As String
      Get
        Return _Description
      End Get
      Set(ByVal value As String)
        _Description = value
      End Set
    End Property
    Private _SalesNominal As Integer
    Public Property SalesNominal() As Integer
      Get
        Return _SalesNominal
      End Get
      Set(ByVal value As Integer)
        _SalesNominal = value
      End Set
    End Property
    Private _WantSubtotal As Boolean
    Public Property WantSubtotal() As Boolean
      Get
        Return _WantSubtotal
      End Get
      Set(ByVal value As Boolean)
        _WantSubtotal = value
      End Set
    End Property
    Private _LastUpdated As Date
    Public Property LastUpdated() As Date
      Get
        Return _LastUpdated
      End Get
      Set(ByVal value As Date)
        _LastUpdated = value
      End Set
    End Property
    Private _ExportRef As String
    Public Property ExportRef() As String
      Get
        Return _ExportRef
      End Get
      Set(ByVal value As String)
        _ExportRef = value
      End Set
    End Property
  End Class


  ''' <summary>
  ''' CategoryItem owns its subcategories through SubCats. Nothing checks that each
  ''' SubCatItem.Category equals this item's Category, so a mismatched child is stored without
  ''' complaint.
  ''' </summary>
  Public Class CategoryItem
    Private _Category As Integer
    Public Property Category() As Integer
      Get
        Return _Category
      End Get
      Set(ByVal value As Integer)
        _Category = value
      End Set
    End Property
    Private _Description As String
    Public Property Description() As String
      Get
        Return _Description
      End Get
      Set(ByVal value As String)
        _Description = value
      End Set
    End Property
    ''' <summary>
    ''' The parentheses after the field name make it an Integer array that starts as Nothing. The
    ''' getter hands back the same array object that was set, so changing an element through it
    ''' changes this item's stored values.
    ''' </summary>
    Private _SalesNominal() As Integer
    Public Property SalesNominal As Integer()
      Get
        Return _SalesNominal
      End Get
      Set(ByVal value As Integer())
        _SalesNominal = value
      End Set
    End Property
    Private _LayoutNum As Integer
    Public Property LayoutNum() As Integer
      Get
        Return _LayoutNum
      End Get
      Set(ByVal value As Integer)
        _LayoutNum = value
      End Set
    End Property
    ''' <summary>
    ''' Target is a Double stored as given, with no relation to any sales figure computed here.
    ''' </summary>
    Private _Target As Double
    Public Property Target() As Double
      Get
        Return _Target
      End Get
      Set(ByVal value As Double)
        _Target = value
      End Set
    End Property
    Private _LastUpdated As Date
    Public Property LastUpdated() As Date
      Get
        Return _LastUpdated
      End Get
      Set(ByVal value As Date)
        _LastUpdated = value
      End Set
    End Property
    ''' <summary>
    ''' CostCentre and NominalCode are strings kept beside the SalesNominal Integers. None of them
    ''' is derived from another.
    ''' </summary>
    Private _CostCentre As String
    Public Property CostCentre() As String
      Get
        Return _CostCentre
      End Get
      Set(ByVal value As String)
        _CostCentre = value
      End Set
    End Property
    Private _NominalCode As String
    Public Property NominalCode() As String
      Get
        Return _NominalCode
      End Get
      Set(ByVal value As String)
        _NominalCode = value
      End Set
    End Property
    Private _ExportRef As String
    Public Property ExportRef() As String
      Get
        Return _ExportRef
      End Get
      Set(ByVal value As String)
        _ExportRef = value
      End Set
    End Property
    Private _SubCats As List(Of SubCatItem)
    Public Property SubCats() As List(Of SubCatItem)
      Get
        Return _SubCats
      End Get
      Set(ByVal value As List(Of SubCatItem))
        _SubCats = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' StockItemResultRec is one stock line. ID, Category and ProductNo are Long here, while
  ''' CategoryItem.Category and SubCatItem.Category are Integer. Moving a category number from a
  ''' stock record into one of those with CInt throws OverflowException for any value above
  ''' 2147483647.
  ''' </summary>
  Public Class StockItemResultRec
    Private _ID As Long
    Public Property ID() As Long
      Get
        Return _ID
      End Get
      Set(ByVal value As Long)
        _ID = value
      End Set
    End Property
    Private _Category As Long
    Public Property Category() As Long
      Get
        Return _Category
      End Get
      Set(ByVal value As Long)
        _Category = value
      End Set
    End Property
    Private _ProductNo As Long
    Public Property ProductNo() As Long
      Get
        Return _ProductNo
      End Get
      Set(ByVal value As Long)
        _ProductNo = value
      End Set
    End Property
    Private _Description As String
    Public Property Description() As String
      Get
        Return _Description
      End Get
      Set(ByVal value As String)
        _Description = value
      End Set
    End Property
    Private _StockDescription As String
    Public Property StockDescription() As String
      Get
        Return _StockDescription
      End Get
      Set(ByVal value As String)
        _StockDescription = value
      End Set
    End Property
    Private _SKUnit As String
    Public Property SKUnit() As String
      Get
        Return _SKUnit
      End Get
      Set(ByVal value As String)
        _SKUnit = value
      End Set
    End Property
    ''' <summary>
    ''' The SK and R pairs each hold a unit string and a Double size, with no conversion between
    ''' them here. A ratio such as SKSize divided by RSize is the reader's job, and an RSize of 0
    ''' gives infinity or NaN rather than an exception, because the division is done on Doubles.
    ''' </summary>
    Private _SKSize As Double
    Public Property SKSize() As Double
      Get
        Return _SKSize
      End Get
      Set(ByVal value As Double)
        _SKSize = value
      End Set
    End Property
    Private _RUnit As String
    Public Property RUnit() As String
      Get
        Return _RUnit
      End Get
      Set(ByVal value As String)
        _RUnit = value
      End Set
    End Property
    Private _RSize As Double
    Public Property RSize() As Double
      Get
        Return _RSize
      End Get
      Set(ByVal value As Double)
        _RSize = value
      End Set
    End Property
    ''' <summary>
    ''' SKCost is a Double with no currency or unit fixed by this class.
    ''' </summary>
    Private _SKCost As Double
    Public Property SKCost() As Double
      Get
        Return _SKCost
      End Get
      Set(ByVal value As Double)
        _SKCost = value
      End Set
    End Property
    Private _SubCat As Integer
    Public Property SubCat() As Integer
      Get
        Return _SubCat
      End Get
      Set(ByVal value As Integer)
        _SubCat = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' StockItemResult uses the error pair plus a Records list that is Nothing until assigned, so an
  ''' error result may carry no list at all.
  ''' </summary>
  Public Class StockItemResult
    Private _IsError As Boolean
    Public Property IsError() As Boolean
      Get
        Return _IsError
      End Get
      Set(ByVal value As Boolean)
        _IsError = value
      End Set
    End Property
    Private _ErrorMessage As String
    Public Property ErrorMessage() As String
      Get
        Return _ErrorMessage
      End Get
      Set(ByVal value As String)
        _ErrorMessage = value
      End Set
    End Property
    Private _Records As List(Of StockItemResultRec)
    Public Property Records() As List(Of StockItemResultRec)
      Get
        Return _Records
      End Get
      Set(ByVal value As List(Of StockItemResultRec))
        _Records = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' DataLine wraps one raw byte array. The getter returns the same reference that was set, so the
  ''' bytes are not copied, and changes made through either reference are seen by both.
  ''' </summary>
  Public Class DataLine
    Private _arrBytes As Byte()

    Public Property Bytes() As Byte()
      Get
        Return _arrBytes
      End Get
      Set(ByVal value As Byte())
        _arrBytes = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' FieldInfo holds a field name and a type name, both as text. The type string is never parsed or
  ''' checked against real types here.
  ''' </summary>
  Public Class FieldInfo
    Private _Field As String
    Public Property Field() As String
      Get
        Return _Field
      End Get
      Set(ByVal value As String)
        _Field = value
      End Set
    End Property
    Private _FieldType As String
    Public Property FieldType() As String
      Get
        Return _FieldType
      End Get
      Set(ByVal value As String)
        _FieldType = value
      End Set
    End Property
  End Class
  ''' <summary>
  ''' Besides the error pair, GetProgramResult carries LastID as a Long, a list of FieldInfo
  ''' descriptions and a list of DataLine byte rows. These are independent members, and nothing here
  ''' relates the number of Fields to the contents of each DataLine.
  ''' </summary>
  Public Class GetProgramResult
    Private _IsError As Boolean
    Public Property IsError() As Boolean
      Get
        Return _IsError
      End Get
      Set(ByVal value As Boolean)
        _IsError = value
      End Set
    End Property
    Private _ErrorMessage As String
    Public Property ErrorMessage() As String
      Get
        Return _ErrorMessage
      End Get
      Set(ByVal value As String)
        _ErrorMessage = value
      End Set
    End Property
    Private _LastID As Long
    Public Property LastID() As Long
      Get
        Return _LastID
      End Get
      Set(ByVal value As Long)
        _LastID = value
      End Set
    End Property
    Private _Fields As List(Of FieldInfo)
    Public Property Fields() As List(Of FieldInfo)
      Get
        Return _Fields
      End Get
      Set(ByVal value As List(Of FieldInfo))
        _Fields = value
      End Set
    End Property
    Private _DataLines As List(Of DataLine)
    Public Property DataLines() As List(Of DataLine)
      Get
        Return _DataLines
      End Get
      Set(ByVal value As List(Of DataLine))
        _DataLines = value
      End Set
    End Property
  End Class


  ''' <summary>
  ''' ImageResult uses the error pair plus a Files list of ImageUpdateFileRec entries, which starts
  ''' as Nothing.
  ''' </summary>
  Public Class ImageResult
    Private _IsError As Boolean
    Public Property IsError() As Boolean
      Get
        Return _IsError
      End Get
      Set(ByVal value As Boolean)
        _IsError = value
      End Set
    End Property
    Private _ErrorMessage As String
    Public Property ErrorMessage() As String
      Get
        Return _ErrorMessage
      End Get
      Set(ByVal value As String)
        _ErrorMessage = value
      End Set
    End Property
    Private _Files As List(Of ImageUpdateFileRec)
    Public Property Files() As List(Of ImageUpdateFileRec)
      Get
        Return _Files
      End Get
      Set(ByVal value As List(Of ImageUpdateFileRec))
        _Files = value
      End Set
    End Property
  End Class

  Public Class ImageUpdateFileRec
    ''' <summary>
    ''' The values run None = 0, Update = 1 and Delete = 2 by implicit numbering, and a new record
    ''' starts at None. Inserting a member before Delete would renumber it and change the meaning of
    ''' any stored or sent integer.
    ''' </summary>
    Public Enum ImageUpdateType
      None
      Update
      Delete
    End Enum
    ''' <summary>
    ''' The values number from None = 0 to PLUNotes = 9 in declaration order. Adding new image types
    ''' at the end keeps the existing numbers stable.
    ''' </summary>
    Public Enum PosImageType
      None
      PrinterLogo
      RearDisplay
      ScreenSaver
      TablePlan
      Backdrop
      Kiosk
      KioskScreenSaver
      KeyboardImage
      PLUNotes
    End Enum
    Private _FileName As String
    Public Property FileName() As String
      Get
        Return _FileName
      End Get
      Set(ByVal value As String)
        _FileName = value
      End Set
    End Property
    ''' <summary>
    ''' CheckSum and Size are stored as given. No hashing or file access happens here, so they
    ''' describe a file only as far as the writer filled them in.
    ''' </summary>
    Private _CheckSum As String
    Public Property CheckSum() As String
      Get
        Return _CheckSum
      End Get
      Set(ByVal value As String)
        _CheckSum = value
      End Set
    End Property
    Private _Size As Long
    Public Property Size() As Long
      Get
        Return _Size
      End Get
      Set(ByVal value As Long)
        _Size = value
      End Set
    End Property
    Private _Folder As String
    Public Property Folder() As String
      Get
        Return _Folder
      End Get
      Set(ByVal value As String)
        _Folder = value
      End Set
    End Property
    Private _ImageType As PosImageType
    ''' <summary>
    ''' The property is spelled Imagetype while its field is _ImageType. VB ignores case in code,
    ''' but XmlSerializer and Json.NET write the property name as spelled, so renaming it would
    ''' change the element or key name they produce.
    ''' </summary>
    Public Property Imagetype() As PosImageType
      Get
        Return _ImageType
      End Get
      Set(ByVal value As PosImageType)
        _ImageType = value
      End Set
    End Property

    Private _UpdateType As ImageUpdateType
    ''' <summary>
    ''' Updatetype has the same spelling point as Imagetype: its written name follows the property
    ''' as declared, not the field.
    ''' </summary>
    Public Property Updatetype() As ImageUpdateType
      Get
        Return _UpdateType
      End Get
      Set(ByVal value As ImageUpdateType)
        _UpdateType = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' PluStockItemRec uses public fields rather than properties. XmlSerializer and Json.NET both
  ''' read and write public fields, so these members serialize under their lowercase names as
  ''' written.
  ''' </summary>
  Public Class PluStockItemRec
    ''' <summary>
    ''' An unset dateTimeChanged holds Date.MinValue, since a Date field starts at that value.
    ''' </summary>
    Public dateTimeChanged As Date
    Public pluNo As Long
    Public quantity As Double
    Public reasonCode As Long
  End Class

  ''' <summary>
  ''' PluStockRec groups item changes under one busDate and one pluStockQtyType. The plus array
  ''' starts as Nothing, so an instance with no items assigned has a null array rather than an empty
  ''' one.
  ''' </summary>
  Public Class PluStockRec
    Public pluStockQtyType As Integer
    Public busDate As Date
    Public plus As PluStockItemRec()
  End Class

  ''' <summary>
  ''' Unlike the other result types, SendAdvancedPluStockResult reports with an integer status and a
  ''' detail string instead of IsError and ErrorMessage. The meaning of each status number is fixed
  ''' by whoever sets it.
  ''' </summary>
  Public Class SendAdvancedPluStockResult
    Public status As Integer
    Public detail As String
  End Class


#Region "Member Functions"

#Region "Versioning"
  ''' <summary>
  ''' InternalError is pinned to 0, so it is the value of an unset LicenceStatus. PaymentCodePending
  ''' and PaymentCodeEntered follow as 1 and 2.
  ''' </summary>
  Public Enum LicenceStatus
    InternalError = 0
    PaymentCodePending
    PaymentCodeEntered
  End Enum

  ''' <summary>
  ''' PosLink is pinned to 1, so KVMonitor is 2, ClockOnClockOff 3, KVMonitorV2 4 and
  ''' StockTakingDevice 5. Adding a type at the end keeps these numbers stable, while inserting one
  ''' earlier would shift them.
  ''' </summary>
  Public Enum ApplicationType
    Unknown = 0
    PosLink = 1
    KVMonitor
    ClockOnClockOff
    KVMonitorV2
    StockTakingDevice
  End Enum
  ''' <summary>
  ''' None = 0 is separate from NotSuspended = 2, so an unset value is neither suspended nor not
  ''' suspended. A reader has to handle 0 on its own rather than treat it as NotSuspended.
  ''' </summary>
  Public Enum SuspendedStatus
    None = 0
    Suspended
    NotSuspended
  End Enum
  ''' <summary>
  ''' The values are eUnknown = 0, eRunning = 1 and eDisabled = 2. An unset status reads as
  ''' eUnknown.
  ''' </summary>
  Public Enum WindowsUpdateStatus
    eUnknown = 0
    eRunning
    eDisabled
  End Enum

  ''' <summary>
  ''' The values are Unknown = 0, Net20 = 1 and NetCore8 = 2. This is the type of
  ''' VersionRecord.UpdateFrameWork, so a record that never set it reports Unknown.
  ''' </summary>
  Public Enum SoftwareFrameWorkTypes
    Unknown = 0
    Net20
    NetCore8
  End Enum


#End Region

#End Region

End Class
