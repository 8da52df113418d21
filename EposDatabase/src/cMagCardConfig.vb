Public Class cMagCardConfig
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cRuleRec)(Function() New cMagCardConfig, Function(objRec) objRec.m_lRuleNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    ''' <summary>The card number and second number of the last swipe GetCardType (or SetDefaultOffsetString) read.</summary>
    Public Property OffsetString As String = String.Empty
    Public Property Offset2String As String = String.Empty

    Public Sub New()
        MyBase.New("MagCardConfig")
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>How many enabled rules are for cards of the type.</summary>
    Public Shared Function ActiveRuleCount(ByVal eType As eNumCardTypes) As Integer
        Return m_objCache.Items.Values.Cast(Of cRuleRec).Count(Function(objRec) Not objRec.m_bRuleDisabled AndAlso objRec.m_eRuleType = eType)
    End Function

    ''' <summary>
    ''' The rule a swipe matches, in rule number order, one of ePreferred's type first; OffsetString and
    ''' Offset2String get the numbers it takes from the swipe (both empty when no rule matches).
    ''' </summary>
    Public Function GetCardType(ByVal szAppPath As String, ByVal eReader As cKeyboardWedge.ReaderTypes, ByVal szTrack1 As String, ByVal szTrack2 As String, ByVal szTrack3 As String,
                                ByVal objEcr As cECRRec, ByVal ePreferred As eNumCardTypes) As cGetCardTypeResult
        Dim arrTracks() As String = {szTrack1, szTrack2, szTrack3}
        Dim arrMatches As List(Of cRuleRec) = m_objCache.Items.Values.Cast(Of cRuleRec).Where(Function(objRec) objRec.Matches(eReader, arrTracks, objEcr)).ToList()
        Dim objRule As cRuleRec = If(arrMatches.FirstOrDefault(Function(objRec) objRec.m_eRuleType = ePreferred), arrMatches.FirstOrDefault())
        Dim objResult As New cGetCardTypeResult
        OffsetString = String.Empty
        Offset2String = String.Empty
        If objRule Is Nothing Then
            cLog.Log(szAppPath, cLog.eLogType.eCards, "No Card Rule For Swipe From " & eReader.ToString())
            Return objResult
        End If
        objResult.m_lRuleNo = objRule.m_lRuleNo
        objResult.m_szRuleDesc = objRule.m_szDescription
        objResult.m_eCardType = objRule.m_eRuleType
        OffsetString = objRule.Offset(arrTracks)
        Offset2String = objRule.Offset(arrTracks, True)
        Return objResult
    End Function

    ''' <summary>The card number of a swipe no rule takes: its first track that holds data, without start and end sentinels.</summary>
    Public Sub SetDefaultOffsetString(ByVal szTrack1 As String, ByVal szTrack2 As String, ByVal szTrack3 As String)
        Dim szTrack As String = If(New String() {szTrack1, szTrack2, szTrack3}.FirstOrDefault(Function(sz) Not String.IsNullOrEmpty(sz)), String.Empty)
        OffsetString = szTrack.Trim().Trim("%"c, ";"c, "?"c, "+"c)
        Offset2String = String.Empty
    End Sub

    ''' <summary>The keyboard-entry rules (of eType, any type for eNone) a typed card number passes, as if swiped on each track.</summary>
    Public Function CheckManualEntry(ByVal szCardNumber As String, ByVal eType As eNumCardTypes, ByVal objEcr As cECRRec) As cCheckManualEntry
        Dim objResult As New cCheckManualEntry
        Dim arrTracks() As String = {szCardNumber, szCardNumber, szCardNumber}
        For Each objRule As cRuleRec In m_objCache.Items.Values
            If (eType = eNumCardTypes.eNone OrElse objRule.m_eRuleType = eType) AndAlso objRule.Matches(objRule.m_eReaderType, arrTracks, objEcr) Then
                objResult.m_arrValidRules.Add(New cCheckManualEntry.cRulesResult With {.m_objRec = objRule, .m_szOffset = objRule.Offset(arrTracks)})
            End If
        Next
        Return objResult
    End Function

    Public Sub InitTypesCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eNumCardTypes))
    End Sub

    ''' <summary>The rules a typed card number passes, each with the number the rule takes from it.</summary>
    Public Class cCheckManualEntry

        Public Class cRulesResult

            Public m_szOffset As String = String.Empty
            Public m_objRec As cRuleRec

        End Class

        Public m_arrValidRules As New List(Of cRulesResult)

    End Class

    ''' <summary>The rule a swipe matched (m_lRuleNo 0 and card type eUnset when none did).</summary>
    Public Class cGetCardTypeResult

        Public m_szRuleDesc As String = String.Empty
        Public m_lRuleNo As Long
        Public m_eCardType As eNumCardTypes = eNumCardTypes.eUnset

    End Class

    ''' <summary>
    ''' A card rule: a swipe from the reader (any reader when not set) whose track TrackNo holds ContainsString
    ''' between StartCheck and EndCheck (and is FixedLengthOf long when that is set) is a card of RuleType; its
    ''' number is track TrackForOffset between OffsetStartCheck and OffsetEndCheck (within the number range when
    ''' one is set), its second number track TrackForOffset2, and a VLAN taken from track TrackForVLAN must be
    ''' the terminal's. Positions count from 1; 0 is the track's start or end.
    ''' </summary>
    Public Class cRuleRec

        Public m_lRuleNo As Long
        Public m_szDescription As String = String.Empty
        Public m_eRuleType As eNumCardTypes
        Public m_eReaderType As cKeyboardWedge.ReaderTypes
        Public m_bRuleDisabled As Boolean
        Public m_iTrackNo As Integer
        Public m_szContainsString As String = String.Empty
        Public m_iStartCheck As Integer
        Public m_iEndCheck As Integer
        Public m_iFixedLengthOf As Integer
        Public m_iTrackForOffset As Integer
        Public m_iOffsetStartCheck As Integer
        Public m_iOffsetEndCheck As Integer
        Public m_iTrackForOffset2 As Integer
        Public m_iOffsetStartCheck2 As Integer
        Public m_iOffsetEndCheck2 As Integer
        Public m_lOffsetRangeFrom As Long
        Public m_lOffsetRangeTo As Long
        Public m_iTrackForVLAN As Integer
        Public m_iVLANStartCheck As Integer
        Public m_iVLANEndCheck As Integer

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lRuleNo = objRs.LongValue("RuleNo")
            m_szDescription = objRs.StringValue("Description")
            m_eRuleType = CType(objRs.IntValue("RuleType"), eNumCardTypes)
            m_eReaderType = CType(objRs.IntValue("ReaderType"), cKeyboardWedge.ReaderTypes)
            m_bRuleDisabled = objRs.BoolValue("RuleDisabled")
            m_iTrackNo = objRs.IntValue("TrackNo")
            m_szContainsString = objRs.StringValue("ContainsString")
            m_iStartCheck = objRs.IntValue("StartCheck")
            m_iEndCheck = objRs.IntValue("EndCheck")
            m_iFixedLengthOf = objRs.IntValue("FixedLengthOf")
            m_iTrackForOffset = objRs.IntValue("TrackForOffset")
            m_iOffsetStartCheck = objRs.IntValue("OffsetStartCheck")
            m_iOffsetEndCheck = objRs.IntValue("OffsetEndCheck")
            m_iTrackForOffset2 = objRs.IntValue("TrackForOffset2")
            m_iOffsetStartCheck2 = objRs.IntValue("OffsetStartCheck2")
            m_iOffsetEndCheck2 = objRs.IntValue("OffsetEndCheck2")
            m_lOffsetRangeFrom = objRs.LongValue("OffsetRangeFrom")
            m_lOffsetRangeTo = objRs.LongValue("OffsetRangeTo")
            m_iTrackForVLAN = objRs.IntValue("TrackForVLAN")
            m_iVLANStartCheck = objRs.IntValue("VLANStartCheck")
            m_iVLANEndCheck = objRs.IntValue("VLANEndCheck")
        End Sub

        ''' <summary>Track iTrack (1 to 3) of the swipe; 0 or another number is the first track that holds data.</summary>
        Private Shared Function Track(ByVal arrTracks() As String, ByVal iTrack As Integer) As String
            If iTrack >= 1 AndAlso iTrack <= 3 Then Return If(arrTracks(iTrack - 1), String.Empty)
            Return If(arrTracks.FirstOrDefault(Function(szTrack) Not String.IsNullOrEmpty(szTrack)), String.Empty)
        End Function

        ''' <summary>The characters from iStart to iEnd (from 1, inclusive; 0 the start or end).</summary>
        Private Shared Function Part(ByVal szData As String, ByVal iStart As Integer, ByVal iEnd As Integer) As String
            Dim iFrom As Integer = Math.Max(iStart, 1) - 1
            Dim iTo As Integer = If(iEnd > 0, Math.Min(iEnd, szData.Length), szData.Length)
            If iFrom >= iTo Then Return String.Empty
            Return szData.Substring(iFrom, iTo - iFrom)
        End Function

        ''' <summary>The card number (bSecond: the second number) the rule takes from a swipe.</summary>
        Public Function Offset(ByVal arrTracks() As String, Optional ByVal bSecond As Boolean = False) As String
            If bSecond Then Return Part(Track(arrTracks, m_iTrackForOffset2), m_iOffsetStartCheck2, m_iOffsetEndCheck2).Trim()
            Return Part(Track(arrTracks, m_iTrackForOffset), m_iOffsetStartCheck, m_iOffsetEndCheck).Trim()
        End Function

        ''' <summary>True when the swipe from that reader, on that terminal, is a card of this rule.</summary>
        Public Function Matches(ByVal eReader As cKeyboardWedge.ReaderTypes, ByVal arrTracks() As String, ByVal objEcr As cECRRec) As Boolean
            If m_bRuleDisabled Then Return False
            If m_eReaderType <> 0 AndAlso m_eReaderType <> eReader Then Return False
            Dim szTrack As String = Track(arrTracks, m_iTrackNo)
            If szTrack.Length = 0 OrElse (m_iFixedLengthOf > 0 AndAlso szTrack.Length <> m_iFixedLengthOf) Then Return False
            If m_szContainsString.Length > 0 AndAlso Part(szTrack, m_iStartCheck, m_iEndCheck).IndexOf(m_szContainsString, StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            Dim szOffset As String = Offset(arrTracks)
            If m_lOffsetRangeFrom > 0 OrElse m_lOffsetRangeTo > 0 Then
                If Not IsNumeric(szOffset) Then Return False
                If CDec(szOffset) < m_lOffsetRangeFrom OrElse (m_lOffsetRangeTo > 0 AndAlso CDec(szOffset) > m_lOffsetRangeTo) Then Return False
            End If
            If m_iTrackForVLAN > 0 AndAlso objEcr IsNot Nothing AndAlso Val(Part(Track(arrTracks, m_iTrackForVLAN), m_iVLANStartCheck, m_iVLANEndCheck)) <> objEcr.VLan Then Return False
            Return True
        End Function

    End Class

    Public Enum eNumCardTypes
        eNone
        eUnKnown
        None
        NotSet
        UNKNOWN
        All
        BarCode
        CARDTYPE_NONE
        Clerk
        CTO_NONE
        Custom
        e5
        e5Loyalty
        eAFullNumberOfCards
        eAlphaNumericNoSpace
        eAny
        eAnyMagCard
        eApollo5InterfaceGift
        eAreemoCode
        eAsdaEMoneyCard
        eAtreemo
        eAtreemoLoyalty
        eAutologPlatinum
        eBallyHooLoyalty
        eBarcode
        eBlackhawk
        eBooking4Aday
        eCamelotGiftCard
        eCardAll
        eCardIsStaffNumber
        eCardNone
        eCardTypeAphaNumeric
        eCardTypeGiftCardDef
        eCardTypeGiftFresh
        eCardTypeNonGivex
        eCardTypeNumeric
        eCardTypeToggle
        eCardTypeVivaVoucher
        eCashless
        eCashlessCard
        ecCASH
        eCDS
        eChubbies
        eClerk
        eClerkCard
        eClockingCard
        eCode
        eCollectionDelivery
        eComo
        eComoLoyaltyCard
        eDecimal
        eDidixCard
        eEagleEye
        eEagleEyeRewards
        eEmpCard
        eEmployeeBarcode
        eEmployeeRewards
        eEnterNumber
        eEpay
        eEventBrite
        eExternalLoyaltyCard
        eFidelityCard
        eGaltatiaClubcardVoucher
        eGaltatiaVoucher
        eGenieMediaCard
        eGift
        eGiftCard
        eGiftCard1
        eGiftCardBarcode
        eGiftCardNo_VarLen
        eGiftMediaCard
        eGiftMediaCard2
        eGiftsAsLoyalty
        eGivex
        eGivexGiftCard
        eGivexGiftCardNumber
        eGivexLoyalty
        eGivexLoyaltyCardNumber
        eGuestVoucher
        eHighroadsTP
        eIBUTTON_NO_CHECKSUM
        eIbuttonCard
        eiCouponVoucher
        eLedgerSettlementCard
        eLogicGroup
        eLogicGroupCard
        eLoyalty
        eLoyaltyCard
        eLoyaltyCardNumber
        eLoyaltyMediaCard
        eLunaGiftCard
        eMacro
        eMagCard
        eMagneticCard
        eMagstripe
        eMedia2
        eMedia3
        eMedia7
        eMedia8
        eMedia9
        eMiddlewareLoyalty
        eNegative
        eNoCard
        eNoExtraData
        eNoLength
        eNoMagstripe
        eNotUsed
        eNumbers
        eNumCardNumber
        eNumCards
        eNumeric
        eNumericNoDot
        eNumGiftCardOnly
        eNumMagAccount
        eNumManualCardOnly
        enumNone
        eNumNotUsed
        eNumValueOnly
        eOpenBarcode
        eOpenMedia
        eOpenTable
        ePayByCard
        ePayCard
        ePayMedia
        ePayRunnerCard
        ePepper
        ePepperGiftCard
        ePepperTaflovnaRezervation
        ePlaytech
        ePlaytechNeon
        ePlaytechNeonCard
        ePlaytechNeonCode
        ePlaytechNeonGiftCard
        ePluPrice
        ePostOffice
        ePowerBoardLoyalty
        ePreSalesBarcode
        eProxCard
        ePurplePromo
        eQualitySolutionsGift
        eRoom
        eRoomCard
        eRPSVoucher
        eRunningTotalTable
        eSellPluAsPriceKey
        eStarChef
        eStockLinkGiftCard
        eStringUpTo40Chars
        eSVS
        eSwipe
        eTextType
        eThankQ_ScannedCard
        eThankQCard
        eThreeTracks
        eToggle
        eToggleCard
        eTopUpVoucher1
        eTouchGift
        eTrackPickup
        eTrackPickupCard
        eUnset
        eValueLink
        eVivaCode
        eVivamoney
        eVoucherABCT08
        eVoucherArgos
        eVoucherCode
        eVoucherCode2
        eVoucherCode3
        eVoucherCode4
        eVoucherCode5
        eVoucherCode6
        eVoucherCode7
        eVoucherLCCT01
        eVoucherVerifone
        eWebGiftCard
        eWebVoucher
        eWebVoucher2
        eWithDrawalCard
        eYoYo
        GiveX
        ItemValue
        MagCardNotSet
        MoneySquid
        No7LenNumberOnly
        NO_CARD_SWIPE
        NoCardNo
        NOT_SET
        NotKnown
        NotNumeric
        Number
        numCard_TradingAccount_43174437_Ref
        Offset
        Pin
        WaiterNo
        YOYOBarcode
    End Enum

End Class
