''' <summary>
''' The till's loyalty-service client: card, customer and scheme look-ups and postings made through
''' the loyalty web service for this company, location and terminal.
''' </summary>
Public Class cPosLinkLoyaltyRequests
    Inherits cSoapServiceBase

    ''' <summary>
    ''' Set only by the constructor and held for the life of the client. Nothing in the members
    ''' shown reads it.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_objLicenceInfo As EposDatabase.cLicenceInfo = Nothing

    ''' <summary>
    ''' Shorter overload that passes Nothing for the proxy and otherwise defers to the full
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal objLicenceInfo As EposDatabase.cLicenceInfo, ByVal szVersionString As String)
        Me.New(objThisEcr, szAppPath, szCompanyCode, szLocation, szUserName, szPassword, objLicenceInfo, szVersionString, Nothing)
    End Sub

    ''' <summary>
    ''' Each argument is stored in the base class's properties before MakeKey runs. MakeKey
    ''' therefore sees every value already assigned.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal objLicenceInfo As EposDatabase.cLicenceInfo, ByVal szVersionString As String, ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)
        m_objThisEcr = objThisEcr
        m_objLicenceInfo = objLicenceInfo
        Me.AppPath = szAppPath
        Me.CompanyCode = szCompanyCode
        Me.LocationCode = szLocation
        Me.UserName = szUserName
        Me.Password = szPassword
        Me.VersionString = szVersionString
        ' May be Nothing, which is what the shorter overload always passes.
        Me.Proxy = objProxy
        MakeKey()
    End Sub

    ''' <summary>The customer a loyalty card belongs to, with balances and today's spend.</summary>
    Public Class CustomerRec
        Public Property Customer As Long
        ''' <summary>
        ''' The string properties here and in the other records start as String.Empty, so reading
        ''' one before it is assigned gives an empty string rather than Nothing.
        ''' </summary>
        Public Property Title As String = String.Empty
        Public Property Forename As String = String.Empty
        Public Property Surname As String = String.Empty
        Public Property CompanyName As String = String.Empty
        Public Property Address1 As String = String.Empty
        Public Property Address2 As String = String.Empty
        Public Property Address3 As String = String.Empty
        Public Property Address4 As String = String.Empty
        Public Property PostCode As String = String.Empty
        Public Property Email As String = String.Empty
        Public Property MobileNo As String = String.Empty
        Public Property EMailValidated As Boolean
        ''' <summary>
        ''' A Date left unset holds Date.MinValue (1 January 0001), not Nothing. A caller that needs
        ''' to know whether the date was supplied has to compare against that value.
        ''' </summary>
        Public Property SignUpDate As Date
        Public Property LoyaltyPoints As Double
        Public Property CashValue As Double
        Public Property DailyCreditValue As Double
        Public Property DailyDebitValue As Double
        Public Property TotalSpendToday As Double
        ''' <summary>
        ''' PicBytes and CustomerDietRec have no initializer, so they stay Nothing until assigned
        ''' and need a Nothing check before use.
        ''' </summary>
        Public Property PicBytes As Byte()
        Public Property CustomerDietRec As List(Of DietRequirementRec)
    End Class

    ''' <summary>A dietary requirement (allergen offset) and how the customer holds it.</summary>
    Public Class DietRequirementRec
        Public Property Offset As Long
        Public Property DietRule As Integer
    End Class

    ''' <summary>A loyalty card: its scheme, customer, rewards, stamp cards and restrictions.</summary>
    Public Class LoyaltyCardRec
        Public Property CardNo As String = String.Empty
        Public Property SchemeNo As Long
        Public Property Enabled As Boolean
        Public Property DateExpired As Date
        Public Property ActivationCode As String = String.Empty
        ''' <summary>
        ''' Like the lists below, this array is Nothing until filled, not an empty collection.
        ''' </summary>
        Public Property SignUpMessage As String()
        Public Property SpendToDateReset As Double
        Public Property SchemeDetails As LoyaltySchemeRec
        Public Property CustomerDetails As CustomerRec
        Public Property Rewards As List(Of RewardRec)
        Public Property StampCards As List(Of StampCardRec)
        Public Property StampCardRewards As List(Of StampCardRewardRec)
        Public Property LoyaltyUseRestrictions As List(Of CounterRec)
        Public Property AdjustmentRewards As List(Of CounterRec)
    End Class

    ''' <summary>A points reward the card can take, between its dates when UseDates.</summary>
    Public Class RewardRec
        Public Property RewardNo As Long
        Public Property Title As String = String.Empty
        Public Property Details As String = String.Empty
        ''' <summary>
        ''' The start and end dates are kept as separate day, month and year integers rather than
        ''' Date values, and each reads 0 until set.
        ''' </summary>
        Public Property UseDates As Boolean
        Public Property Points As Integer
        Public Property StartDay As Integer
        Public Property StartMonth As Integer
        Public Property StartYear As Integer
        Public Property EndDay As Integer
        Public Property EndMonth As Integer
        Public Property EndYear As Integer
        Public Property AdjustmentNo As Long
    End Class

    ''' <summary>A stamp card of the card's scheme and the items that earn its stamps.</summary>
    Public Class StampCardRec
        Public Property Offset As Long
        Public Property Description As String = String.Empty
        Public Property StampDescription As String = String.Empty
        ''' <summary>
        ''' The two stamp counts are Long, while TotalStamps and the reward limits below are
        ''' Integer.
        ''' </summary>
        Public Property PeriodStampCount As Long
        Public Property OpeningStampCount As Long
        Public Property TotalStamps As Integer
        Public Property RewardValidDays As Integer
        Public Property MaxRewardsPerVisit As Integer
        Public Property MaxRewardsPerQty As Integer
        Public Property MaxRewardStartOffset As Integer
        Public Property MaxRewardMethod As Integer
        Public Property QualifyMethod As Integer
        Public Property Flags1 As Integer
        Public Property MinSpend As Double
        Public Property RewardActiveFromDay As Integer
        Public Property RewardActiveFromMonth As Integer
        Public Property RewardActiveFromYear As Integer
        Public Property RewardActiveToDay As Integer
        Public Property RewardActiveToMonth As Integer
        Public Property RewardActiveToYear As Integer
        Public Property LoyaltyStampCardQualifyItems As List(Of StampCardQualifyItemRec)
    End Class

    ''' <summary>
    ''' One item whose sale can count towards a stamp card, identified by a type and an offset.
    ''' StampCardRec.LoyaltyStampCardQualifyItems holds a list of these.
    ''' </summary>
    Public Class StampCardQualifyItemRec
        Public Property ItemType As Integer
        Public Property ItemOffset As Long
    End Class

    ''' <summary>A full stamp card's reward: the adjustments it gives and the stamps left.</summary>
    Public Class StampCardRewardRec
        Public Property ID As Long
        Public Property StampOffset As Long
        Public Property StampsRemain As Long
        ''' <summary>
        ''' A two-level list: each StampRewardAdjustmentRec entry carries its own list of adjustment
        ''' numbers.
        ''' </summary>
        Public Property Adjustments As List(Of StampRewardAdjustmentRec)
    End Class

    ''' <summary>
    ''' Exists only to wrap a list, so each entry in StampCardRewardRec.Adjustments can group
    ''' several adjustment numbers.
    ''' </summary>
    Public Class StampRewardAdjustmentRec
        Public Property Adjustments As List(Of StampRewardAdjustmentDetailRec)
    End Class

    Public Class StampRewardAdjustmentDetailRec
        Public Property AdjustmentNo As Long
    End Class

    ''' <summary>
    ''' Outcome of a single card look-up: the card, a flag for an offline record, and an error flag
    ''' with its message. LoyaltyCard is Nothing until assigned.
    ''' </summary>
    Public Class GetCardDetailsResult
        Public Property LoyaltyCard As LoyaltyCardRec
        Public Property OffLineRecord As Boolean
        Public Property IsError As Boolean
        ''' <summary>
        ''' Empty by default, so a result built without an error has IsError False and no message.
        ''' </summary>
        Public Property ErrorMessage As String = String.Empty
    End Class

    ''' <summary>A customer's cards and dietary requirements.</summary>
    Public Class GetCardsResult
        ''' <summary>
        ''' Both lists are Nothing until assigned, so a result with no cards may hold Nothing rather
        ''' than an empty list.
        ''' </summary>
        Public Property Cards As List(Of LoyaltyCardRec)
        Public Property DietRequirements As List(Of DietRequirementRec)
    End Class

    ''' <summary>How often an adjustment may be used on the card, and how often it has been.</summary>
    Public Class CounterRec
        Public Property AdjustMentNo As Long
        ''' <summary>
        ''' Allowed and Used are both Long and start at 0, so an unset record shows no uses allowed
        ''' and none made.
        ''' </summary>
        Public Property Allowed As Long
        Public Property Used As Long
        Public Property ApplyTypes As Integer
        Public Property DateTypes As Integer
        ''' <summary>
        ''' DateFrom and DateTo default to Date.MinValue when not supplied.
        ''' </summary>
        Public Property DateFrom As Date
        Public Property DateTo As Date
        Public Property LongData As Long
        Public Property OnlyAllowedIfSignedUp As Boolean
    End Class

    ''' <summary>A loyalty scheme's rules: points and cash values, limits, allowances and messages.</summary>
    Public Class LoyaltySchemeRec
        Public Property SchemeNo As Long
        Public Property Description As String = String.Empty
        ''' <summary>
        ''' Defaults to Unknown, because that is the enum's first member and therefore 0.
        ''' </summary>
        Public Property LoyaltySchemeType As SchemeItemType
        Public Property Flags1 As Long
        Public Property MinSpend As Double
        Public Property AmountSpent As Double
        Public Property Points As Double
        Public Property RedValue As Double
        Public Property MaxPoints As Long
        Public Property MaxPointsPerTrans As Integer
        Public Property MaxRedeemPerTrans As Double
        Public Property SchemeRule1 As Long
        Public Property PointsRule1 As Double
        Public Property SchemeChange1 As Long
        Public Property SchemeRule2 As Long
        Public Property PointsRule2 As Double
        Public Property SchemeChange2 As Long
        Public Property PriceLevel As Integer
        Public Property CashDailyAllowance As Double
        Public Property CashDailyTolerance As Double
        ''' <summary>
        ''' Defaults to Daily, the first member of CashDailyAllowanceResetPeriodType.
        ''' </summary>
        Public Property CashPeriod As CashDailyAllowanceResetPeriodType
        Public Property MaxDailySpend As Double
        Public Property MaxCreditLimit As Double
        Public Property AdjustmentNo As Long
        Public Property PercOfSaleAllowedToRedeem As Double
        Public Property EmailMustBeValidated As Boolean
        Public Property AddPointsOnRedeem As Boolean
        Public Property RedeemBasketNo As Integer
        Public Property PeriodAllowancePlu As Long
        ''' <summary>
        ''' Both period allowance bounds are full Date values and hold Date.MinValue until set.
        ''' </summary>
        Public Property PeriodAllowanceFromTime As Date
        Public Property PeriodAllowanceToTime As Date
        ''' <summary>
        ''' Message and NotSignedUpMessage are string arrays and stay Nothing until assigned.
        ''' </summary>
        Public Property Message As String()
        Public Property NotSignedUpMessage As String()

        ''' <summary>
        ''' Members take the values 0 to 4 in declaration order. Inserting or reordering members
        ''' changes the integer behind every later name.
        ''' </summary>
        Public Enum SchemeItemType
            Unknown
            Points
            SpendReachesXGetXPoints
            CashLess
            CashLessAdjusmentsAtZeroBalance
        End Enum

        ''' <summary>
        ''' Members run from 0 for Daily to 3 for Yearly in declaration order, so a new scheme
        ''' record reads as Daily.
        ''' </summary>
        Public Enum CashDailyAllowanceResetPeriodType
            Daily
            Weekly
            Monthly
            Yearly
        End Enum

    End Class

End Class
