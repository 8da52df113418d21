''' <summary>
''' Matches a magnetic-card swipe's three tracks against the card rules and takes from the swipe the
''' card number and second number of the rule chosen. The rules sit in one cache shared by every
''' instance, and each lookup filters it with cMagCardConfigRec.Matches and reads numbers with its
''' Offset. GetCardType, InitRule and SetDefaultOffsetString leave their results in OffsetString and
''' Offset2String, so a caller reads those properties after the call and before the next swipe is
''' handled on the same instance. CheckManualEntry tests a typed number instead, by placing it on
''' all three tracks. ActiveRuleCount counts enabled rules of a type without looking at any swipe.
''' </summary>
Public Class cMagCardConfig
    Inherits cRecordset

    ''' <summary>
    ''' Shared, so every instance reads the same rules; the second lambda keys each record by its
    ''' rule number and the third fills a record from a table row.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cMagCardConfigRec)(Function() New cMagCardConfig, Function(objRec) objRec.m_lRuleNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    ''' <summary>The card number and second number of the last swipe GetCardType (or SetDefaultOffsetString) read.</summary>
    Public Property OffsetString As String = String.Empty
    ''' <summary>
    ''' Set together with OffsetString; both are emptied at the start of each GetCardType call, so a
    ''' swipe no rule matches never leaves the previous card's numbers behind.
    ''' </summary>
    Public Property Offset2String As String = String.Empty

    Public Sub New()
        MyBase.New("MagCardConfig")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMagCardConfig, .Description = "Mag Card Config", .SetupForm = "frmMagCardConfig", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        ' Rows are offset by rule number, the same value the cache keys records by.
        m_szOffsetField = "RuleNo"
    End Sub

    ''' <summary>Every rule a swipe matches (in rule number order), as cMagCardConfigRec.</summary>
    Public Function GetAllCardTypes(ByVal eReader As cKeyboardWedge.ReaderTypes, ByVal szTrack1 As String, ByVal szTrack2 As String, ByVal szTrack3 As String,
                                    ByVal objEcr As cECRRec, ByVal objClerk As cClerkRec) As ArrayList
        ' Index 0 holds track 1, so a rule's track number 1 to 3 is read at that number minus one.
        Dim arrTracks() As String = {szTrack1, szTrack2, szTrack3}
        ' Returns every match, not only the first, as an empty list when none match; disabled
        ' rules drop out inside Matches, and objClerk plays no part in matching.
        Return New ArrayList(m_objCache.Items.Values.Cast(Of cMagCardConfigRec).Where(Function(objRec) objRec.Matches(eReader, arrTracks, objEcr)).ToList())
    End Function

    ''' <summary>OffsetString and Offset2String from the swipe by the rule chosen (the default card number when objRec is Nothing).</summary>
    Public Sub InitRule(ByVal objRec As cMagCardConfigRec, ByVal eReader As cKeyboardWedge.ReaderTypes, ByVal szTrack1 As String, ByVal szTrack2 As String, ByVal szTrack3 As String, ByVal objEcr As cECRRec)
        ' With no rule chosen, the number falls back to the first track holding data, and there is
        ' no second number.
        If objRec Is Nothing Then
            SetDefaultOffsetString(szTrack1, szTrack2, szTrack3)
            Return
        End If
        Dim arrTracks() As String = {szTrack1, szTrack2, szTrack3}
        ' Offset does not check Matches, so it cuts out whatever the rule's positions cover; with
        ' OffsetStartCheck 2 and OffsetEndCheck 17, ";1234567890123456?" gives "1234567890123456".
        OffsetString = objRec.Offset(arrTracks)
        Offset2String = objRec.Offset(arrTracks, True)
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' Drops every cached rule, whatever objKey is, so the next read sees the table as it now
        ' stands.
        m_objCache.Clear()
    End Sub

    ''' <summary>How many enabled rules are for cards of the type.</summary>
    Public Shared Function ActiveRuleCount(ByVal eType As eNumCardTypes) As Integer
        ' Only enabled rules of the type count, whatever their reader or track settings; 0 when
        ' there are none.
        Return m_objCache.Items.Values.Cast(Of cMagCardConfigRec).Count(Function(objRec) Not objRec.m_bRuleDisabled AndAlso objRec.m_eRuleType = eType)
    End Function

    ''' <summary>
    ''' The rule a swipe matches, in rule number order, one of ePreferred's type first; OffsetString and
    ''' Offset2String get the numbers it takes from the swipe (both empty when no rule matches).
    ''' </summary>
    Public Function GetCardType(ByVal szAppPath As String, ByVal eReader As cKeyboardWedge.ReaderTypes, ByVal szTrack1 As String, ByVal szTrack2 As String, ByVal szTrack3 As String,
                                ByVal objEcr As cECRRec, ByVal ePreferred As eNumCardTypes) As cGetCardTypeResult
        Dim arrTracks() As String = {szTrack1, szTrack2, szTrack3}
        Dim arrMatches As List(Of cMagCardConfigRec) = m_objCache.Items.Values.Cast(Of cMagCardConfigRec).Where(Function(objRec) objRec.Matches(eReader, arrTracks, objEcr)).ToList()
        ' The first match of the preferred type wins, and otherwise the first match of any type;
        ' with matches rule 3 eLoyalty and rule 7 eGiftCard, ePreferred eGiftCard picks rule 7,
        ' while ePreferred eClerk picks rule 3.
        Dim objRule As cMagCardConfigRec = If(arrMatches.FirstOrDefault(Function(objRec) objRec.m_eRuleType = ePreferred), arrMatches.FirstOrDefault())
        Dim objResult As New cGetCardTypeResult
        ' Cleared before the no-match return, so a failed swipe leaves both numbers empty.
        OffsetString = String.Empty
        Offset2String = String.Empty
        If objRule Is Nothing Then
            ' The result keeps its defaults, rule number 0 and type eUnset, which is how callers
            ' can tell that no rule matched.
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
        ' The first track that is neither Nothing nor empty is used; a track of only spaces counts
        ' as data and ends up empty after the Trim below.
        Dim szTrack As String = If(New String() {szTrack1, szTrack2, szTrack3}.FirstOrDefault(Function(sz) Not String.IsNullOrEmpty(sz)), String.Empty)
        ' Spaces go first, then any run of the sentinel characters at either end, so "%B1234^X?"
        ' becomes "B1234^X"; characters inside the track are kept.
        OffsetString = szTrack.Trim().Trim("%"c, ";"c, "?"c, "+"c)
        Offset2String = String.Empty
    End Sub

    ''' <summary>The keyboard-entry rules (of eType, any type for eNone) a typed card number passes, as if swiped on each track.</summary>
    Public Function CheckManualEntry(ByVal szCardNumber As String, ByVal eType As eNumCardTypes, ByVal objEcr As cECRRec) As cCheckManualEntry
        Dim objResult As New cCheckManualEntry
        ' The same number on every track, so a rule passes it whichever track it reads.
        Dim arrTracks() As String = {szCardNumber, szCardNumber, szCardNumber}
        For Each objRule As cMagCardConfigRec In m_objCache.Items.Values
            ' Handing each rule its own reader type always passes the reader check, and eNone (0)
            ' lets a rule of any type through; disabled rules still fail inside Matches.
            If (eType = eNumCardTypes.eNone OrElse objRule.m_eRuleType = eType) AndAlso objRule.Matches(objRule.m_eReaderType, arrTracks, objEcr) Then
                ' Only the first number is taken; the second number is not read for typed entries.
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
            Public m_objRec As cMagCardConfigRec

        End Class

        ''' <summary>
        ''' Empty when no rule passes; rules are added in the order the cache yields them.
        ''' </summary>
        Public m_arrValidRules As New List(Of cRulesResult)

    End Class

    ''' <summary>The rule a swipe matched (m_lRuleNo 0 and card type eUnset when none did).</summary>
    Public Class cGetCardTypeResult

        Public m_szRuleDesc As String = String.Empty
        ''' <summary>
        ''' Stays 0 when no rule matched.
        ''' </summary>
        Public m_lRuleNo As Long
        Public m_eCardType As eNumCardTypes = eNumCardTypes.eUnset

    End Class

    ''' <summary>
    ''' Rule types are stored as integers in RuleType. Members with no value count up from the one
    ''' before, so BarCode is 6 after All = 5. Each alias (None, UNKNOWN, eBarcode, eClerk, GiveX,
    ''' NOT_SET) is followed by an explicit value, so the next member never continues from the
    ''' alias's number. Inserting or moving a member shifts every value up to the next explicit
    ''' number, which changes what saved rules mean.
    ''' </summary>
    Public Enum eNumCardTypes
        eNone
        eUnKnown
        None = eNone
        NotSet = 3
        UNKNOWN = eUnKnown
        All = 5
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
        eBarcode = BarCode
        eBlackhawk = 25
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
        eClerk = Clerk
        eClerkCard = 44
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
        GiveX = eGivex
        ItemValue = 181
        MagCardNotSet
        MoneySquid
        No7LenNumberOnly
        NO_CARD_SWIPE
        NoCardNo
        NOT_SET = NotSet
        NotKnown = 188
        NotNumeric
        Number
        numCard_TradingAccount_43174437_Ref
        Offset
        Pin
        WaiterNo
        YOYOBarcode
    End Enum

End Class
