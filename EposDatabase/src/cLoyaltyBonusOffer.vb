''' <summary>
''' The loyalty bonus offers (LoyaltyBonusOffer, by Offset): extra points for a scheme (ApplyToScheme, 0 every
''' scheme) between two dates and spends, on the items of an adjustment group or on what a media paid.
''' </summary>
Public Class cLoyaltyBonusOffer
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cLoyaltyBonusOfferRec)(Function() New cLoyaltyBonusOffer, Function(objRec) objRec.m_lOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    ''' <summary>An offer.</summary>
    Public Class cLoyaltyBonusOfferRec

        ''' <summary>What the offer's points are worked on: the scheme's points (on the whole spend or the basket's) or the items.</summary>
        Public Enum eNumBonusType
            Basket_Only
            Combine_Scheme_With_Basket
            Item_Only
        End Enum

        ''' <summary>What AdjustmentGroup holds: an adjustment group (basket) or a media.</summary>
        Public Enum eFilterType
            AdjustmentGroup
            Media
        End Enum

        Public m_lOffset As Long
        Public m_szDescription As String = String.Empty
        Public m_lApplyToScheme As Long
        Public m_eBonusType As eNumBonusType
        Public m_lAdjustmentGroup As Long
        Public m_eFilterType As eFilterType
        Public m_dRewardFactor As Double
        Public m_dMinSpend As Double
        Public m_dMaxSpend As Double
        Public m_bEnabled As Boolean
        Public m_dtFromDate As Date
        Public m_dtToDate As Date

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            m_szDescription = objRs.StringValue("Description")
            m_lApplyToScheme = objRs.LongValue("ApplyToScheme")
            m_eBonusType = CType(objRs.IntValue("BonusType"), eNumBonusType)
            m_lAdjustmentGroup = objRs.LongValue("AdjustmentGroup")
            m_eFilterType = CType(objRs.IntValue("FilterType"), eFilterType)
            m_dRewardFactor = objRs.DoubleValue("RewardFactor")
            m_dMinSpend = objRs.DoubleValue("MinSpend")
            m_dMaxSpend = objRs.DoubleValue("MaxSpend")
            m_bEnabled = objRs.BoolValue("Enabled")
            m_dtFromDate = objRs.DateValue("FromDate")
            m_dtToDate = objRs.DateValue("ToDate")
        End Sub

        ''' <summary>True when the offer is on for the scheme, the business date and the spend (a date of 1900 or before, or a spend of 0, sets no limit).</summary>
        Public Function AppliesTo(ByVal lSchemeNo As Long, ByVal dtBusDate As Date, ByVal dTransSpend As Double) As Boolean
            If Not m_bEnabled Then Return False
            If m_lApplyToScheme <> 0 AndAlso m_lApplyToScheme <> lSchemeNo Then Return False
            If m_dtFromDate.Year > 1900 AndAlso dtBusDate.Date < m_dtFromDate.Date Then Return False
            If m_dtToDate.Year > 1900 AndAlso dtBusDate.Date > m_dtToDate.Date Then Return False
            If m_dMinSpend > 0 AndAlso dTransSpend < m_dMinSpend Then Return False
            If m_dMaxSpend > 0 AndAlso dTransSpend > m_dMaxSpend Then Return False
            Return True
        End Function

    End Class

    ''' <summary>
    ''' An offer a sale gets: what qualified (m_lBasketCount lines or payments, m_lTransItemQty items, worth
    ''' m_dBaseCashValue), the factor, and the points and their cash value.
    ''' </summary>
    Public Class cLoyaltyBonusRewardRec

        Public m_dBaseCashValue As Double
        Public m_dCashValue As Double
        Public m_dRewardFactor As Double
        Public m_lBasketCount As Long
        Public m_lBonusOffset As Long
        Public m_lBonusPoints As Long
        Public m_lTransItemQty As Long
        Public m_szDescription As String
        Public m_eType As cLoyaltyBonusOfferRec.eNumBonusType
        Public m_eFilterType As cLoyaltyBonusOfferRec.eFilterType

    End Class

    Public Sub New()
        MyBase.New("LoyaltyBonusOffer")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramLoyaltyBonusOffers, .Description = "Loyalty Bonus Offers", .SetupForm = "frmLoyaltyBonusOffers", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The offer, Nothing when there is none.</summary>
    Public Function FindCache(ByVal lOffset As Long) As cLoyaltyBonusOfferRec
        Return m_objCache.Find(lOffset)
    End Function

    ''' <summary>
    ''' The offers the sale gets on the scheme (Nothing when none): for each offer on for the scheme, date and
    ''' spend, what of the sale qualifies and the points it gives (Item_Only: the qualifying items times the
    ''' factor; Basket_Only: the scheme's points on the whole spend times the factor; Combine_Scheme_With_Basket:
    ''' the scheme's points on the qualifying value times the factor), valued at dPointValue a point.
    ''' </summary>
    Public Function CalcBonusOffers(ByVal objTrans As cTransaction, ByVal lSchemeNo As Long, ByVal dPointValue As Double, ByVal dTransSpend As Double, ByVal dtBusDate As Date) As cLoyaltyBonusRewardRec()
        If objTrans Is Nothing Then Return Nothing
        Dim objScheme As cLoyaltyScheme.cLoyaltySchemeRec = New cLoyaltyScheme().FindCache(lSchemeNo)
        Dim arrRewards As New List(Of cLoyaltyBonusRewardRec)
        For Each objOffer As cLoyaltyBonusOfferRec In m_objCache.Items.Values
            If Not objOffer.AppliesTo(lSchemeNo, dtBusDate, dTransSpend) Then Continue For
            Dim objReward As New cLoyaltyBonusRewardRec With {.m_lBonusOffset = objOffer.m_lOffset, .m_szDescription = objOffer.m_szDescription,
                .m_dRewardFactor = objOffer.m_dRewardFactor, .m_eType = objOffer.m_eBonusType, .m_eFilterType = objOffer.m_eFilterType}
            If objOffer.m_eFilterType = cLoyaltyBonusOfferRec.eFilterType.Media Then
                Dim dPaid As Double = If(objOffer.m_lAdjustmentGroup = 0, objTrans.TotalTendered(True, True), CDbl(objTrans.TotalTenderedToMedia(objOffer.m_lAdjustmentGroup)))
                objReward.m_dBaseCashValue = Math.Round(dPaid, 2)
                objReward.m_lBasketCount = If(dPaid <> 0, 1, 0)
                objReward.m_lTransItemQty = objTrans.BasketTotal(0, True, True).m_lNoItemsSold
            Else
                Dim objBasket As cTransaction.cBasketTotalResult = objTrans.BasketTotal(objOffer.m_lAdjustmentGroup, True, True)
                objReward.m_dBaseCashValue = objBasket.m_dTotal
                objReward.m_lBasketCount = objBasket.m_arrItems.Count
                objReward.m_lTransItemQty = objBasket.m_lNoItemsSold
            End If
            If objReward.m_lBasketCount > 0 Then
                Select Case objOffer.m_eBonusType
                    Case cLoyaltyBonusOfferRec.eNumBonusType.Item_Only
                        objReward.m_lBonusPoints = CLng(objReward.m_lTransItemQty * objOffer.m_dRewardFactor)
                    Case cLoyaltyBonusOfferRec.eNumBonusType.Basket_Only
                        If objScheme IsNot Nothing Then objReward.m_lBonusPoints = CLng(SchemePoints(objScheme, dTransSpend) * objOffer.m_dRewardFactor)
                    Case cLoyaltyBonusOfferRec.eNumBonusType.Combine_Scheme_With_Basket
                        If objScheme IsNot Nothing Then objReward.m_lBonusPoints = CLng(SchemePoints(objScheme, objReward.m_dBaseCashValue) * objOffer.m_dRewardFactor)
                End Select
            End If
            objReward.m_dCashValue = Math.Round(objReward.m_lBonusPoints * dPointValue, 2)
            arrRewards.Add(objReward)
        Next
        If arrRewards.Count = 0 Then Return Nothing
        Return arrRewards.ToArray()
    End Function

    Private Shared Function SchemePoints(ByVal objScheme As cLoyaltyScheme.cLoyaltySchemeRec, ByVal dSpend As Double) As Long
        Return cLoyaltyScheme.CalcPoints(dSpend, objScheme.m_dAmountSpent, objScheme.m_dAwardPoints, objScheme.m_iMaxPointsPerTrans, objScheme.m_bPointsCalcOnFraction)
    End Function

    Public Sub InitBonusTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cLoyaltyBonusOfferRec.eNumBonusType))
    End Sub

    Public Sub InitFilterTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cLoyaltyBonusOfferRec.eFilterType))
    End Sub

End Class
