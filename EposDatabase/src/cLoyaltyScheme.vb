''' <summary>The loyalty schemes (LoyaltyScheme, by SchemeNo): how spend earns points and what a point redeems.</summary>
Public Class cLoyaltyScheme
    Inherits cRecordset

    ''' <summary>
    ''' The options of Flags1, bit 1 first: the receipt conditions cPrinting reads in this order, then
    ''' whether points are worked out on part of the spend (cLoyaltySchemeRec.m_bPointsCalcOnFraction).
    ''' </summary>
    Private Shared ReadOnly m_arrFlags1() As String = {"Standard Points", "New Card No", "Positive Balance", "Loyalty Present", "Redeemed Present",
        "Negative Balance", "Zero Balance", "Bonus Points", "Positive Balance After Discount", "Negative Balance After Discount",
        "Zero Balance After Discount", "Positive Balance After Factor", "Negative Balance After Factor", "Zero Balance After Factor",
        "Negative Or Zero As Positive After Discount", "Negative Or Zero As Positive After Factor", "Points Calculated On Fractions"}

    Private Const FLAG_POINTS_ON_FRACTION As Integer = 17

    Private Shared ReadOnly m_objCache As New cTableCache(Of cLoyaltySchemeRec)(Function() New cLoyaltyScheme, Function(objRec) objRec.m_lSchemeNo, Sub(objRec, objRs) objRec.InitFromDataBase(objRs))

    ''' <summary>A scheme: its spend and points rates and limits.</summary>
    Public Class cLoyaltySchemeRec

        Public m_bAddPointsOnRedeem As Boolean
        Public m_bPointsCalcOnFraction As Boolean
        Public m_dAmountSpent As Double
        Public m_dAwardPoints As Double
        Public m_dRedValue As Double
        Public m_dMinSpend As Double
        Public m_dMaxRedeemPerTrans As Double
        Public m_iMaxPointsPerTrans As Integer
        Public m_lSchemeNo As Long
        Public m_lFlags1 As Long
        Public m_szDescription As String = String.Empty
        Public m_eLoyaltySchemeType As cTransactionItems.cLoyaltyInfo.eNumSchemeType

        Public Sub InitFromDataBase(ByVal objRs As cRecordset)
            m_lSchemeNo = objRs.LongValue("SchemeNo")
            m_szDescription = objRs.StringValue("Description")
            m_dAmountSpent = objRs.DoubleValue("AmountSpent")
            m_dAwardPoints = objRs.DoubleValue("Points")
            m_dRedValue = objRs.DoubleValue("RedValue")
            m_dMinSpend = objRs.DoubleValue("MinSpend")
            m_dMaxRedeemPerTrans = objRs.DoubleValue("MaxRedeemPerTrans")
            m_iMaxPointsPerTrans = CInt(objRs.DoubleValue("MaxPointsPerTrans"))
            m_bAddPointsOnRedeem = objRs.BoolValue("AddPointsOnRedeem")
            m_lFlags1 = objRs.LongValue("Flags1")
            m_bPointsCalcOnFraction = BitSet(m_lFlags1, FLAG_POINTS_ON_FRACTION)
            m_eLoyaltySchemeType = CType(objRs.IntValue("LoyaltySchemeType"), cTransactionItems.cLoyaltyInfo.eNumSchemeType)
        End Sub

    End Class

    ''' <summary>What a redemption used: points and their cash value, or the error.</summary>
    Public Structure RedeemStruct

        Public bError As Boolean
        Public szError As String
        Public lPointsUsed As Long
        Public dCashUsed As Double

    End Structure

    Public Sub New()
        MyBase.New("LoyaltyScheme")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramLoyaltySchemes, .Description = "Loyalty Schemes", .SetupForm = "frmLoyaltySchemes", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "SchemeNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The scheme, Nothing when there is none.</summary>
    Public Function FindCache(ByVal lSchemeNo As Long) As cLoyaltySchemeRec
        Return m_objCache.Find(lSchemeNo)
    End Function

    ''' <summary>Makes the scheme's row current; False when there is none.</summary>
    Public Function FindScheme(ByVal lSchemeNo As Long) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE SchemeNo = @p0", True, lSchemeNo) AndAlso Not EOF
    End Function

    ''' <summary>
    ''' The points a spend earns: AwardPoints for every dAmountSpent spent (whole amounts only unless
    ''' bPointsCalcOnFraction), in whole points, at most iMaxPointsPerTrans (when above 0) either way.
    ''' </summary>
    Public Shared Function CalcPoints(ByVal dBalance As Double, ByVal dAmountSpent As Double, ByVal dAwardPoints As Double, ByVal iMaxPointsPerTrans As Integer, ByVal bPointsCalcOnFraction As Boolean) As Long
        If dAmountSpent = 0 Then Return 0
        Dim dUnits As Double = Math.Round(dBalance / dAmountSpent, 6)
        If Not bPointsCalcOnFraction Then dUnits = Math.Truncate(dUnits)
        Dim lPoints As Long = CLng(Math.Truncate(Math.Round(dUnits * dAwardPoints, 6)))
        If iMaxPointsPerTrans > 0 AndAlso Math.Abs(lPoints) > iMaxPointsPerTrans Then lPoints = Math.Sign(lPoints) * iMaxPointsPerTrans
        Return lPoints
    End Function

    ''' <summary>
    ''' Redeems dValue from the card without the loyalty server: at most dTolerance a redemption (an error
    ''' correction, a negative value, gives points back). The points are the value at the scheme's
    ''' redeem value (the card's point value when the scheme sets none), rounded up; the redemption is logged.
    ''' </summary>
    Public Function UsePointsLocal(ByVal szAppPath As String, ByVal szCurrencySymbol As String, ByVal objCard As cTransactionItems.cLoyaltyInfo, ByVal dValue As Double,
                                   ByVal dtBusinessDate As Date, ByVal dTolerance As Double, ByVal iEcrNo As Integer, ByVal lUniqueCode As Long, ByVal lBatchNo As Long,
                                   ByVal bUnattended As Boolean, ByVal bErrorCorrect As Boolean) As RedeemStruct
        Dim objResult As New RedeemStruct With {.szError = String.Empty}
        If objCard Is Nothing Then
            objResult.bError = True
            objResult.szError = cUsrTxt.Txt("No Loyalty Card Used")
            Return objResult
        End If
        If Not bErrorCorrect AndAlso dValue > dTolerance Then
            objResult.bError = True
            objResult.szError = cUsrTxt.Txt("Off Line Limit") & " " & szCurrencySymbol & dTolerance.ToString("0.00")
            Return objResult
        End If
        Dim objScheme As cLoyaltySchemeRec = FindCache(objCard.m_lSchemeNo)
        Dim dPointValue As Double = If(objScheme IsNot Nothing AndAlso objScheme.m_dRedValue > 0, objScheme.m_dRedValue, objCard.m_dPointValue)
        If dPointValue > 0 Then objResult.lPointsUsed = Math.Sign(dValue) * CLng(Math.Ceiling(Math.Round(Math.Abs(dValue) / dPointValue, 6)))
        objResult.dCashUsed = dValue
        cLog.Log(szAppPath, cLog.eLogType.eLoyalty, "Off Line Redeem Card " & objCard.CardNo & " Scheme " & objCard.m_lSchemeNo & " Value " & dValue & " Points " & objResult.lPointsUsed &
                 " Ecr " & iEcrNo & " Date " & dtBusinessDate.ToString("yyyy-MM-dd") & " Batch " & lBatchNo & " Ref " & lUniqueCode)
        Return objResult
    End Function

    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cLoyaltySchemeRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.m_szDescription, objRec.m_lSchemeNo)
        Next
    End Sub

    Public Sub InitSchemeTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(cTransactionItems.cLoyaltyInfo.eNumSchemeType))
    End Sub

    ''' <summary>Names the bits of Flags1.</summary>
    Public Sub InitFlags(ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, m_arrFlags1)
    End Sub

End Class
