''' <summary>
''' One bill of a sale: its lines in sale order. A sale has one bill until it is split.
''' </summary>
Public Class cTransactionItems

    <Newtonsoft.Json.JsonProperty> Friend m_arrLines As New List(Of cTransItem)

    Public Property TransPos As Integer
    Public Property CashedOff As Boolean
    Public Property MediaSeqNo As Long
    Public Property PayAtTableRef As String = String.Empty
    Public Property TrackName As String = String.Empty
    Public Property FiscalPrintMessage As String = String.Empty
    Public Property FiscalQrCodeDataString As String = String.Empty
    Public Property Basketref As String = String.Empty
    Public Property NeedSubAdjustmentRecalc As Boolean
    Public Property LastBillPrintTime As Date

    ' What is still to pay on this bill: sales and adjustments less the media, change given back.
    Public ReadOnly Property SubTotal As Double
        Get
            Dim dTotal As Double = 0
            For Each objLine As cTransItem In m_arrLines
                If objLine.ErrorCorrected Then Continue For
                Select Case objLine.LineType
                    Case cTransItem.eLineTypes.eMedia : dTotal -= objLine.TotalValue
                    Case cTransItem.eLineTypes.eChange : dTotal += objLine.TotalValue
                    Case Else : If objLine.AddToSubTotal Then dTotal += objLine.TotalValue
                End Select
            Next
            Return Math.Round(dTotal, 2)
        End Get
    End Property

    Public Class cLoyaltyInfo

        Public m_bAddPointsOnRedeem As Boolean
        Public m_bEMailValidated As Boolean
        Public m_bOffLine As Boolean
        Public m_bOffLineSchemeType As Boolean
        Public m_dAmountSpent As Double
        Public m_dAwardedCash As Double
        Public m_dCashDailyTolerance As Double
        Public m_dDailyDebitValue As Double
        Public m_dMaxCreditLimit As Double
        Public m_dMaxDailySpend As Double
        Public m_dMinSpend As Double
        Public m_dOpeningCash As Double
        Public m_dPointValue As Double
        Public m_dSpendToDateReset As Double
        Public m_dTodaysTotalSpend As Double
        Public m_dUsedCash As Double
        Public m_lAdjustmentNo As Long
        Public m_lAwardedPoints As Long
        Public m_lBonusPoints As Long
        Public m_lClerkID As Long
        Public m_lCustomerNo As Long
        Public m_lFlags1 As Long
        Public m_lRedeemBasketNo As Long
        Public m_lRewardUsedPoints As Long
        Public m_lSchemeNo As Long
        Public m_lUsedPoints As Long
        Public m_szMessage As String
        Public m_szSignUpMessage As String

        Public Class cCounterResult

            Public Property Description As String = String.Empty
            Public Property ID As String = String.Empty
            Public Property RedemptionType As String = String.Empty
            Public Property RewardType As String = String.Empty
            Public m_eNumApplyTypes As eApplyTypes
            Public m_eNumDateTypes As eDateTypes
            Public m_bAutoApply As Boolean
            Public m_bMulti As Boolean
            Public m_bOnlyAllowedIfEmailValidated As Boolean
            Public m_dtDateFrom As Date
            Public m_dtDateTo As Date
            Public m_dValueAllowed As Double
            Public m_dValueUsed As Double
            Public m_lAdjustMentNo As Long
            Public m_lCost As Long
            Public m_lLongData As Long
            Public m_lQtyAllowed As Long
            Public m_lQtyUsed As Long
            Public m_lStampOffset As Long

        End Class

        Public Class cPointsRewardRec

            Public m_bUseDates As Boolean
            Public m_dtFromDate As Date
            Public m_dtToDate As Date
            Public m_iPoints As Integer
            Public m_lAdjustmentNo As Long
            Public m_lRewardNo As Long
            Public m_szDetails As String
            Public m_szTitle As String

        End Class

        Public Class cStampRec

            Public m_dMinSpend As Double
            Public m_dtRewardActiveFrom As Date
            Public m_dtRewardActiveTo As Date
            Public m_iFlags1 As Integer
            Public m_iMaxRewardStartOffset As Integer
            Public m_iMaxStampsPerQty As Integer
            Public m_iMaxStampsPerVisit As Integer
            Public m_iRewardVaildDays As Integer
            Public m_iTotalStamps As Integer
            Public m_lOffset As Long
            Public m_lOpeningStampCount As Long
            Public m_lPeriodStampCount As Long
            Public m_szDescription As String
            Public m_szStampDescription As String

        End Class

        Public Enum eApplyTypes
            ePrompt
            eStart
        End Enum

        Public Enum eDateTypes
            Days
            eAfterLastOccurancePlus
            eDates
            eLastOccurance
            ePrePurchase
            eSinceMidnight
            Months
            Period
            Weeks
            Years
        End Enum

        Public Enum eNumSchemeType
            eNone
            Unknown
            eBarcodeReduction
            eCash
            eCashFreeSpend
            eDays
            eMultiStampSchemeType
            eNoLoyaltyScheme
            ePoints
            eRewardPoints
            eSchemeCentral
            eSpend_over_X
            eStamps
            eStreet_cred_Points
            Matrix
            SB360
            SpentToPoints
            TPS
        End Enum

    End Class

End Class
