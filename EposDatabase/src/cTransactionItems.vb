''' <summary>
''' One bill of a sale: its lines in sale order. A sale has one bill until it is split.
''' </summary>
Public Class cTransactionItems

    ''' <summary>
    ''' Friend field that holds this bill's lines; the JsonProperty attribute makes Newtonsoft.Json
    ''' serialize it even though it is not public, and Items below is JsonIgnore, so the lines are
    ''' written out only once, through this list.
    ''' </summary>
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

    ' The bill's lines, in sale order, by key.
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property Items As cCollection
        Get
            ' Built anew on each read from m_arrLines, keyed by each line's Key, so m_arrLines
            ' stays the only store of the lines.
            Return cTransaction.ToCollection(m_arrLines, Function(o) o.Key)
        End Get
    End Property

    ' What is still to pay on this bill: sales and adjustments less the media, change given back.
    Public ReadOnly Property SubTotal As Double
        Get
            ' Worked case: an item of 10.00, a media line of 20.00 and change of 10.00 give 10 -
            ' 20 + 10 = 0, so the bill is settled.
            Dim dTotal As Double = 0
            For Each objLine As cTransItem In m_arrLines
                ' Error-corrected lines are left out whatever their type, so a voided media or
                ' item line no longer moves the total.
                If objLine.ErrorCorrected Then Continue For
                Select Case objLine.LineType
                    Case cTransItem.eLineTypes.eMedia : dTotal -= objLine.MediaBaseValue
                    Case cTransItem.eLineTypes.eChange : dTotal += objLine.TotalValue
                    ' Lines other than media and change count only when AddToSubTotal is set, and
                    ' then by SaleValue.
                    Case Else : If objLine.AddToSubTotal Then dTotal += objLine.SaleValue
                End Select
            Next
            ' Rounding to two places keeps floating-point residue such as 0.0000001 from leaving a
            ' settled bill looking unpaid.
            Return Math.Round(dTotal, 2)
        End Get
    End Property

    ''' <summary>
    ''' Card and scheme state for the sale, kept mostly in public fields that the calculations below
    ''' read directly.
    ''' </summary>
    Public Class cLoyaltyInfo

        ''' <summary>
        ''' Both message arrays take MESSAGE_LINES - 1 as their upper bound, so changing this
        ''' constant resizes both.
        ''' </summary>
        Public Const MESSAGE_LINES As Integer = 5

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
        ' The scheme's message and sign-up lines for the receipt, a slot a line (as many as a scheme's five message lines).
        Public m_szMessage(MESSAGE_LINES - 1) As String
        Public m_szSignUpMessage(MESSAGE_LINES - 1) As String
        Public m_dpercOfSaleAllowedToRedeem As Double
        Public m_eLoyaltySchemeType As eNumSchemeType
        ''' <summary>
        ''' These reward and record arrays start as Nothing; AddReward and AddStamp accept that and
        ''' build the first element.
        ''' </summary>
        Public m_arrAdjustments() As cCounterResult
        Public m_arrLoyaltyRewards() As cCounterResult
        Public m_arrStampRewards() As cCounterResult
        Public m_arrPointsRewardRecs() As cPointsRewardRec
        Public m_arrStampRecs() As cStampRec

        Public Property CardNo As String = String.Empty
        Public Property ActivationCode As String = String.Empty
        Public Property Title As String = String.Empty
        Public Property FirstName As String = String.Empty
        Public Property LastName As String = String.Empty
        Public Property PhoneNo As String = String.Empty
        Public Property DietReqData As String = String.Empty
        Public Property SignUpDate As Date
        ''' <summary>
        ''' Defaults to the moment the object is created, not to any stored value.
        ''' </summary>
        Public Property CustomerAddedTime As Date = Date.Now
        Public Property OpeningPoints As Long
        Public Property MaxPointsPerTrans As Long
        Public Property MaxRedeemPerTrans As Double
        Public Property CashDailyLimit As Double
        Public Property CashPeriod As Integer
        Public Property DailyCreditValue As Double
        Public Property IgnoreDailyCreditValue As Boolean
        Public Property OnlyRedeemIfSignedUp As Boolean
        Public Property PeriodAllowancePlu As Long
        Public Property PeriodAllowanceFromTime As Date
        Public Property PeriodAllowanceToTime As Date

        Public ReadOnly Property Name As String
            Get
                ' Empty parts are dropped before joining, so an empty title gives "First Last"
                ' with a single space and no leading blank; a part set to Nothing would throw on
                ' Length.
                Return String.Join(" ", {Title, FirstName, LastName}.Where(Function(s) s.Length > 0))
            End Get
        End Property

        Public ReadOnly Property OpeningCashBalance As Double
            Get
                Return m_dOpeningCash
            End Get
        End Property

        ' Spent today on the card, this sale's spend on it included, and what the daily limit leaves.
        Public ReadOnly Property TodaysTotalSpend As Double
            Get
                Return Math.Round(m_dTodaysTotalSpend + m_dUsedCash, 2)
            End Get
        End Property

        Public ReadOnly Property BalanceRemainingToday As Double
            Get
                ' Clamped at zero: a limit of 50 against 55 spent gives 0, not -5.
                Return Math.Max(0, Math.Round(m_dMaxDailySpend - TodaysTotalSpend, 2))
            End Get
        End Property

        ' The period the cash allowance runs for (CashPeriod 0 to 3).
        Public ReadOnly Property CashPeriodString As String
            Get
                Dim arrPeriods() As String = {"Daily", "Weekly", "Monthly", "Yearly"}
                ' An out-of-range CashPeriod falls back to "Daily": 2 gives "Monthly", 7 or -1
                ' give "Daily"; the chosen word is then passed through cUsrTxt.Txt.
                Return cUsrTxt.Txt(If(CashPeriod >= 0 AndAlso CashPeriod < arrPeriods.Length, arrPeriods(CashPeriod), "Daily"))
            End Get
        End Property

        Public ReadOnly Property NoActivationDetails As Boolean
            Get
                ' True only when ActivationCode is empty; it defaults to String.Empty, so a new
                ' card reports no details.
                Return ActivationCode.Length = 0
            End Get
        End Property

        Public ReadOnly Property CashGained As Double
            Get
                Return m_dAwardedCash
            End Get
        End Property

        ' The cash on the card: what it opened with, gained and used in this sale.
        Public ReadOnly Property CashAvailable As Double
            Get
                ' Worked case: opening 10.00, awarded 2.50 and used 4.00 give 8.50.
                Return Math.Round(m_dOpeningCash + m_dAwardedCash - m_dUsedCash, 2)
            End Get
        End Property

        Public ReadOnly Property PointsAvailable As Long
            Get
                ' Not clamped, so it can go negative: 100 opening + 20 awarded - 50 used - 80
                ' reward-used gives -10.
                Return OpeningPoints + m_lAwardedPoints - m_lUsedPoints - m_lRewardUsedPoints
            End Get
        End Property

        ' Whether the card can pay the value: its cash and credit limit, and its daily credit unless ignored.
        Public Function HasEnoughBalance(ByVal dValue As Double) As Boolean
            ' The credit limit extends the cash: cash 8.50 with a limit of 5 covers up to 13.50,
            ' so a value of 15 is refused.
            If CashAvailable + m_dMaxCreditLimit < dValue Then Return False
            ' A DailyCreditValue of 0 turns this check off; with a daily credit of 25 and 20
            ' already debited today, a value of 10 is refused because 30 > 25.
            If Not IgnoreDailyCreditValue AndAlso DailyCreditValue > 0 AndAlso m_dDailyDebitValue + dValue > DailyCreditValue Then Return False
            Return True
        End Function

        Public Sub AddReward(ByVal objReward As cPointsRewardRec)
            ' The array is replaced, not grown in place, so a reference taken earlier still holds
            ' the old elements.
            m_arrPointsRewardRecs = Add(m_arrPointsRewardRecs, objReward)
        End Sub

        Public Sub AddStamp(ByVal objStamp As cStampRec)
            m_arrStampRecs = Add(m_arrStampRecs, objStamp)
        End Sub

        ''' <summary>
        ''' Copies the array, treating Nothing as empty, appends one item and returns a new array;
        ''' each call costs a full copy.
        ''' </summary>
        Private Shared Function Add(Of T)(ByVal arr() As T, ByVal objItem As T) As T()
            Dim arrList As New List(Of T)(If(arr, New T() {}))
            arrList.Add(objItem)
            Return arrList.ToArray
        End Function

        ''' <summary>
        ''' Plain record of one counter result, such as an adjustment or a reward, with its allowed
        ''' and used quantities and values and its date window.
        ''' </summary>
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

        ''' <summary>
        ''' Plain record of one points reward: its points cost, optional date range and texts.
        ''' </summary>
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

        ''' <summary>
        ''' One stamp card's rules and counts, and the items that earn stamps on it.
        ''' </summary>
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
            Public m_eQualifyMethod As Integer
            Public m_eMaxRewardMethod As Integer
            ' The items that earn a stamp: item type (cLoyaltyStampCardQualifyItemsRec.eNumItemType) and its number.
            Public m_arrQualifyItems As New List(Of KeyValuePair(Of Integer, Long))

            ''' <summary>
            ''' Duplicate pairs are accepted; Qualifies stops at the first match, so a duplicate
            ''' never counts an item twice.
            ''' </summary>
            Public Sub AddQualifyItem(ByVal eItemType As Integer, ByVal lItemOffset As Long)
                m_arrQualifyItems.Add(New KeyValuePair(Of Integer, Long)(eItemType, lItemOffset))
            End Sub

            ''' <summary>
            ''' True when any rule pair matches the item by PLU offset or by sales, major or primary
            ''' group; keys outside these four item types match nothing, and an empty rule list
            ''' qualifies nothing.
            ''' </summary>
            Private Function Qualifies(ByVal objItem As cTransItem) As Boolean
                For Each objQualify As KeyValuePair(Of Integer, Long) In m_arrQualifyItems
                    Select Case CType(objQualify.Key, cLoyaltyStampCardQualifyItemsRec.eNumItemType)
                        Case cLoyaltyStampCardQualifyItemsRec.eNumItemType.itPlu : If objItem.Offset = objQualify.Value Then Return True
                        Case cLoyaltyStampCardQualifyItemsRec.eNumItemType.itSalesGroup : If objItem.SalesGroup = objQualify.Value Then Return True
                        Case cLoyaltyStampCardQualifyItemsRec.eNumItemType.itMajorGroup : If objItem.MajorGroup = objQualify.Value Then Return True
                        Case cLoyaltyStampCardQualifyItemsRec.eNumItemType.itPrimaryGroup : If objItem.PrimaryGroup = objQualify.Value Then Return True
                    End Select
                Next
                Return False
            End Function

            ' The stamps the sale earns on this card: a stamp per qualifying item (or one for the visit
            ' when the card qualifies by visit), none under the minimum spend, at most the card's
            ' stamps per visit. bFinishStampAfterUse tells that the card is then full.
            Public Sub CalcStamps(ByVal dtBusinessDate As Date, ByVal objTrans As cTransaction, ByVal lPeriodStampCount As Long, ByVal lOpeningStampCount As Long,
                                  ByRef bFinishStampAfterUse As Boolean, ByVal szSQLCriteria As String, ByRef iStampsGained As Integer)
                ' The outputs are reset first so that every early exit below reports no stamps and
                ' a card that is not full.
                iStampsGained = 0
                bFinishStampAfterUse = False
                ' A date in year 1900 or earlier counts as unset, which covers the default Date of
                ' year 1, so that bound is not applied.
                If m_dtRewardActiveTo.Year > 1900 AndAlso dtBusinessDate.Date > m_dtRewardActiveTo.Date Then Exit Sub
                If m_dtRewardActiveFrom.Year > 1900 AndAlso dtBusinessDate.Date < m_dtRewardActiveFrom.Date Then Exit Sub
                ' The minimum spend is tested against SaleTotal(True) for the whole sale, not only
                ' the qualifying items.
                If m_dMinSpend > 0 AndAlso objTrans.SaleTotal(True) < m_dMinSpend Then Exit Sub
                Dim iQty As Integer = 0
                For Each objItem As cTransItem In objTrans.GetLineItemsNotCorrectedWithALLTransPOS(cTransItem.eLineTypes.eItem)
                    ' Quantities add up across all qualifying lines, so a line with a negative
                    ' quantity lowers the count.
                    If Qualifies(objItem) Then iQty += objItem.Quantity
                Next
                ' A net quantity of zero or less earns nothing and leaves the card not full.
                If iQty <= 0 Then Exit Sub
                ' Qualify method 0 gives one stamp per unit; any other value gives a single stamp
                ' for the visit.
                iStampsGained = If(m_eQualifyMethod = 0, iQty, 1)
                If m_iMaxStampsPerQty > 0 Then iStampsGained = Math.Min(iStampsGained, m_iMaxStampsPerQty * iQty)
                ' Worked case: 3 qualifying units under method 0 give 3, and a per-visit cap of 2
                ' cuts that to 2.
                If m_iMaxStampsPerVisit > 0 Then iStampsGained = Math.Min(iStampsGained, m_iMaxStampsPerVisit)
                ' Worked case: 5 opening + 2 in the period + 2 gained = 9, which reaches a card of
                ' 8 stamps, so the flag is set; a card with TotalStamps 0 is never full.
                bFinishStampAfterUse = m_iTotalStamps > 0 AndAlso lOpeningStampCount + lPeriodStampCount + iStampsGained >= m_iTotalStamps
            End Sub

        End Class

        ''' <summary>
        ''' ePrompt is 0 and so is the default of a new cCounterResult's m_eNumApplyTypes.
        ''' </summary>
        Public Enum eApplyTypes
            ePrompt
            eStart
        End Enum

        ''' <summary>
        ''' Values follow declaration order from Days = 0, so inserting a member shifts every value
        ''' after it.
        ''' </summary>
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

        ''' <summary>
        ''' eNone is 0, so a new cLoyaltyInfo starts with scheme type eNone; the values follow
        ''' declaration order, so adding a member anywhere but the end renumbers the rest.
        ''' </summary>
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
