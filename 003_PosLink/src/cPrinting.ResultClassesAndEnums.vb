' Carries results and lookup values for the printing code as types nested in cPrinting.
' cPrintResult bundles what a print attempt produced: the document, whether it printed, whether
' e-mail failed, an error message and whether any transaction line was adjusted. cCardBalance,
' which is private to cPrinting, and cRoomTotals are property bags for card balance or loyalty
' figures and for room posting totals, and cStampTotals holds four stamp counters as public
' fields. The enums give numeric codes for print sections, stub handling, send targets, print
' kinds, kitchen send options and tax layout, and several have aliases that share a value.
' FindConfig is a shared shortcut that builds a new cPrintDocument just to look up a printer
' layout.
Imports EposDatabase
Imports EposComms
Imports PosLink.cPrinting
Imports PosLink.cCurrencies
Imports PosLink.cCompanyConfig
Imports PosLink.cReceiptAndBillScreen
Imports PosLink.cSystem
Imports PosLink.cHM
Imports Printing.Printertypes

Partial Public Class cPrinting

    Partial Public Class cPrintResult

        ''' <summary>
        ''' Indicates any line had any adjustment done to it, and thus it will need a membership card check
        ''' </summary>
        Private m_bAnyAdjustmentsToTransaction As Boolean
        Private m_bWasPrinted As Boolean
        ''' <summary>
        ''' Holds a reference to the document as given; the setter stores it without copying, so
        ''' later changes to that document show through this result.
        ''' </summary>
        Private m_objPrintDoc As cPrintDocument
        ''' <summary>
        ''' Unlike the string properties of cCardBalance and cRoomTotals, ErrorMessage has no null
        ''' guard, so it returns Nothing until a value is assigned.
        ''' </summary>
        Private m_szErrorMessage As String

        Public Property PrintDocument() As cPrintDocument
            Get
                Return m_objPrintDoc
            End Get
            Set(ByVal Value As cPrintDocument)
                m_objPrintDoc = Value
            End Set
        End Property

        ''' <summary>
        ''' Indicates any line had any adjustment done to it, and thus it will need a membership card check
        ''' </summary>
        Public Property TransactionAdjusted() As Boolean
            Get
                Return m_bAnyAdjustmentsToTransaction
            End Get
            Set(ByVal Value As Boolean)
                m_bAnyAdjustmentsToTransaction = Value
            End Set
        End Property

        ''' <summary>
        ''' Auto-implemented with no explicit backing field; it starts as False, so a result reports
        ''' no e-mail failure unless something sets it.
        ''' </summary>
        Public Property EmailFailed() As Boolean
        Public Property Printed() As Boolean
            Get
                Return m_bWasPrinted
            End Get
            Set(ByVal Value As Boolean)
                m_bWasPrinted = Value
            End Set
        End Property

        Public Property ErrorMessage() As String
            Get
                Return m_szErrorMessage
            End Get
            Set(ByVal Value As String)
                m_szErrorMessage = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Every string getter except CardNo turns a Nothing field into String.Empty, so callers can
    ''' concatenate or compare these values without null checks.
    ''' </summary>
    Private Class cCardBalance

        ''' <summary>
        ''' This initializer is always overwritten, because the only constructor assigns szCardNo;
        ''' if a caller passes Nothing, CardNo returns Nothing, since that getter has no guard.
        ''' </summary>
        Private m_szCardNo As String = String.Empty
        ''' <summary>
        ''' These explicit zeros match the VB defaults for Double; fields the constructor does not
        ''' take, such as CashUsed and OpeningBalance, stay at 0 until their properties are set.
        ''' </summary>
        Private m_dCashAdded As Double = 0
        Private m_dCashUsed As Double = 0
        Private m_dOpeningBalance As Double = 0
        Private m_szCustomerName As String
        Private m_dtExpiry As Date
        Private m_szGivexTransCode As String
        Private m_szGivexTransactionReference As String
        Private m_szTransactionReference As String
        Private m_szGivexError As String
        ''' <summary>
        ''' A response code of 0 is also what every new instance reports before the property is
        ''' assigned.
        ''' </summary>
        Private m_iGivexResponseCode As Integer = 0
        Private m_dCreditAmount As Double = 0
        Private m_szGivexExpire As String
        Private m_szTransType As String
        Private m_szCurrencySymbol As String
        Private m_szGivexAmountDescription As String
        Private m_bIsLoyalty As Boolean
        Private m_lPointsRedeemed As Long
        Private m_lPointsBalance As Long
        Private m_szMessage As String
        ''' <summary>
        ''' No initializer, so the card type starts at the enum member whose value is zero until
        ''' CardType is set.
        ''' </summary>
        Private m_eCardType As cMediaRec.eNumMediaTypes

        Public Property CardType() As cMediaRec.eNumMediaTypes
            Get
                Return m_eCardType
            End Get
            Set(ByVal value As cMediaRec.eNumMediaTypes)
                m_eCardType = value
            End Set
        End Property

        Public Property PointsBalance() As Long
            Get
                Return m_lPointsBalance
            End Get
            Set(ByVal value As Long)
                m_lPointsBalance = value
            End Set
        End Property

        Public Property PointsRedeemed() As Long
            Get
                Return m_lPointsRedeemed
            End Get
            Set(ByVal value As Long)
                m_lPointsRedeemed = value
            End Set
        End Property

        Public Property IsLoyalty() As Boolean
            Get
                Return m_bIsLoyalty
            End Get
            Set(ByVal value As Boolean)
                m_bIsLoyalty = value
            End Set
        End Property

        Public Property CurrencySymbol() As String
            Get
                ' Same null-to-empty pattern as the other string getters: the field may be
                ' Nothing, but the property never returns Nothing.
                If m_szCurrencySymbol Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szCurrencySymbol
                End If
            End Get
            Set(ByVal value As String)
                m_szCurrencySymbol = value
            End Set
        End Property

        Public Property Message() As String
            Get
                If m_szMessage Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szMessage
                End If
            End Get
            Set(ByVal value As String)
                m_szMessage = value
            End Set
        End Property


        Public Property TransType() As String
            Get
                If m_szTransType Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szTransType
                End If
            End Get
            Set(ByVal value As String)
                m_szTransType = value
            End Set
        End Property


        Public Property GivexAmountDescription() As String
            Get
                If m_szGivexAmountDescription Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szGivexAmountDescription
                End If
            End Get
            Set(ByVal value As String)
                m_szGivexAmountDescription = value
            End Set
        End Property

        Public Property GivexResponseCode() As Integer
            Get
                Return m_iGivexResponseCode
            End Get
            Set(ByVal value As Integer)
                m_iGivexResponseCode = value
            End Set
        End Property

        Public Property GivexExpire() As String
            Get
                If m_szGivexExpire Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szGivexExpire
                End If
            End Get
            Set(ByVal value As String)
                m_szGivexExpire = value
            End Set
        End Property
        Public Property GivexTransactionReference() As String
            Get
                If m_szGivexTransactionReference Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szGivexTransactionReference
                End If
            End Get
            Set(ByVal value As String)
                m_szGivexTransactionReference = value
            End Set
        End Property
        Public Property TransactionReference() As String
            Get
                If m_szTransactionReference Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szTransactionReference
                End If
            End Get
            Set(ByVal value As String)
                m_szTransactionReference = value
            End Set
        End Property
        Public Property GivexError() As String
            Get
                If m_szGivexError Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szGivexError
                End If
            End Get
            Set(ByVal value As String)
                m_szGivexError = value
            End Set
        End Property
        Public Property GivexTransCode() As String
            Get
                If m_szGivexTransCode Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szGivexTransCode
                End If
            End Get
            Set(ByVal value As String)
                m_szGivexTransCode = value
            End Set
        End Property

        ''' <summary>
        ''' The constructor assigns the expiry; without that, a Date field would hold Date.MinValue.
        ''' </summary>
        Public Property Expiry() As Date
            Get
                Return m_dtExpiry
            End Get
            Set(value As Date)
                m_dtExpiry = value
            End Set
        End Property

        ''' <summary>
        ''' CreditAmount is not set by the constructor, so it reads 0 until assigned.
        ''' </summary>
        Public Property CreditAmount() As Double
            Get
                Return m_dCreditAmount
            End Get
            Set(value As Double)
                m_dCreditAmount = value
            End Set
        End Property

        ''' <summary>
        ''' Used for Cash Upload for gift cards
        ''' </summary>
        Public Property CashAdded() As Double
            Get
                Return m_dCashAdded
            End Get
            Set(ByVal value As Double)
                m_dCashAdded = value
            End Set
        End Property

        ''' <summary>
        ''' Used for Cash Journal for gift cards
        ''' </summary>
        Public Property CashUsed() As Double
            Get
                Return m_dCashUsed
            End Get
            Set(ByVal value As Double)
                m_dCashUsed = value
            End Set
        End Property

        Public Property OpeningBalance() As Double
            Get
                Return m_dOpeningBalance
            End Get
            Set(ByVal value As Double)
                m_dOpeningBalance = value
            End Set
        End Property

        Public Property CustomerName() As String
            Get
                If m_szCustomerName Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szCustomerName
                End If
            End Get

            Set(ByVal szCustomerName As String)
                m_szCustomerName = szCustomerName
            End Set
        End Property

        ''' <summary>
        ''' The one string property without a null guard; it returns exactly what the constructor or
        ''' setter stored.
        ''' </summary>
        Public Property CardNo() As String
            Get
                Return m_szCardNo
            End Get
            Set(ByVal szCardNo As String)
                m_szCardNo = szCardNo
            End Set
        End Property

        ''' <summary>
        ''' The only constructor, so New cCardBalance() with no arguments does not compile. It sets
        ''' just the card number, cash added and expiry; callers fill in every other figure through
        ''' the properties.
        ''' </summary>
        Public Sub New(ByVal szCardNo As String, _
                       ByVal dCashAdded As Double, _
                       ByVal dtExpiry As Date)
            m_szCardNo = szCardNo
            m_dCashAdded = dCashAdded
            m_dtExpiry = dtExpiry
        End Sub

    End Class

    ''' <summary>
    ''' Public with a parameterless constructor. String getters map Nothing to String.Empty, and the
    ''' Double and Long fields start at 0, so a new instance reads as empty totals.
    ''' </summary>
    Public Class cRoomTotals

        Private m_szRoomNo As String
        Private m_szGuestName As String
        Private m_szBookingRef As String
        Private m_szFolioID As String
        Private m_dOpeningBalance As Double
        Private m_dTotalSettled As Double
        Private m_dTotalPosted As Double
        ''' <summary>
        ''' A Long with no initializer, so the offset is 0 until RoomSiteIdOffset is assigned.
        ''' </summary>
        Private m_lRoomSiteIdOffset As Long
        Private m_bFirstForType As Boolean

        Public Property FirstForType() As Boolean
            Get
                Return m_bFirstForType
            End Get
            Set(ByVal bFirstForType As Boolean)
                m_bFirstForType = bFirstForType
            End Set
        End Property

        Public Property TotalSettled() As Double
            Get
                Return m_dTotalSettled
            End Get
            Set(ByVal value As Double)
                m_dTotalSettled = value
            End Set
        End Property

        Public Property TotalPosted() As Double
            Get
                Return m_dTotalPosted
            End Get
            Set(ByVal value As Double)
                m_dTotalPosted = value
            End Set
        End Property

        Public Property OpeningBalance() As Double
            Get
                Return m_dOpeningBalance
            End Get
            Set(ByVal value As Double)
                m_dOpeningBalance = value
            End Set
        End Property

        Public Property BookingRef() As String
            Get
                If m_szBookingRef Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szBookingRef
                End If
            End Get
            Set(ByVal value As String)
                m_szBookingRef = value
            End Set
        End Property

        Public Property FolioID() As String
            Get
                If m_szFolioID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szFolioID
                End If
            End Get
            Set(ByVal value As String)
                m_szFolioID = value
            End Set
        End Property

        Public Property GuestName() As String
            Get
                If m_szGuestName Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szGuestName
                End If
            End Get
            Set(ByVal value As String)
                m_szGuestName = value
            End Set
        End Property

        Public Property RoomSiteIdOffset() As Long
            Get
                Return m_lRoomSiteIdOffset
            End Get
            Set(ByVal value As Long)
                m_lRoomSiteIdOffset = value
            End Set
        End Property

        Public Property RoomNo() As String
            Get
                If m_szRoomNo Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szRoomNo
                End If
            End Get
            Set(ByVal value As String)
                m_szRoomNo = value
            End Set
        End Property

        ''' <summary>
        ''' An explicit empty constructor; every field keeps its language default.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' Exposes plain public fields with no properties or constructor, so all four counters start at
    ''' 0 and callers update them directly.
    ''' </summary>
    Private Class cStampTotals
        Public m_lStampOffset As Long
        Public m_lGained As Long
        Public m_lUsed As Long
        Public m_lOpening As Long
    End Class

    ''' <summary>
    ''' Values run 0 to 5 in declaration order: eNone is 0, eHeading 1, eFooter 2, eAddVatNoLine 3,
    ''' eNormal 4 and eQRCODE 5.
    ''' </summary>
    Public Enum eNumPrintSection
        eNone = 0
        eHeading
        eFooter
        eAddVatNoLine
        eNormal
        eQRCODE
    End Enum

    ''' <summary>
    ''' eNone is 0, ePrintStub 1 and ePrintLastStub 2. eNoStub and eDefault equal 0, AllStubData
    ''' equals 1, and eOutOfOrder is pinned to 3, so a Select Case on the value cannot tell an alias
    ''' from its target.
    ''' </summary>
    Public Enum eStubPrintOptions
        eNone = 0
        ePrintStub
        ePrintLastStub
        eNoStub = eNone
        eDefault = eNone
        AllStubData = ePrintStub
        eOutOfOrder = 3
    End Enum

    ''' <summary>
    ''' eNone is 3, not 0, so a variable of this type that was never assigned holds ePrinter rather
    ''' than eNone.
    ''' </summary>
    Public Enum eNumSendType
        ePrinter = 0
        eEmail
        ePrinterAndEmail
        eNone
    End Enum

    ''' <summary>
    ''' The first nine members run from eBill at 0 to eRoomsSignatureReceipt at 8, and eAuditTrail
    ''' is pinned to 9. A new member added after eRoomsSignatureReceipt without an explicit value
    ''' would also get 9 and compare equal to eAuditTrail.
    ''' </summary>
    Public Enum ePrintType
        eBill = 0
        eReceipt
        eSeatView
        eNoSaleReceipt
        eWastage
        eExtraRoomsReceipt
        eGivex
        eEFTReceipt
        eRoomsSignatureReceipt
        ''' <summary>
        ''' Each alias takes the value of its target: eReceiptPrint is 3, ePrintBillReceipt 1,
        ''' eWastageReceipt 4 and ePrintRoomsSignatureReceipt 8.
        ''' </summary>
        eReceiptPrint = eNoSaleReceipt
        ePrintBillReceipt = eReceipt
        eWastageReceipt = eWastage
        ePrintRoomsSignatureReceipt = eRoomsSignatureReceipt
        eAuditTrail = 9
    End Enum

    ''' <summary>
    ''' eNone is 0, eSendToKPSLocal 1 and eSendToKPSForceSendAll 2. eDefault is another name for 0,
    ''' and the last three are pinned to 3, 4 and 5, so values stay fixed even if the aliases move.
    ''' </summary>
    Public Enum eKPLocalSendOptions
        eNone
        eSendToKPSLocal
        eSendToKPSForceSendAll
        eDefault = eNone
        eDoNofK = 3
        eSendIfAnyPrinter = 4
        eSendToNoWhereLocallyOrPrint = 5
    End Enum

    ''' <summary>
    ''' All values are explicit: 0 through 3, with eDefault sharing 0 with eNormal.
    ''' </summary>
    Public Enum eNumTaxFormat
        eNormal = 0
        eRateNetVatTotal = 1
        eNormalNetVat = 2
        eConsolidatedNetVat = 3
        eDefault = eNormal
    End Enum

    ''' <summary>The layout of a printer model, as cPrintDocument.FindConfig gives it.</summary>
    Public Shared Function FindConfig(ByVal eModel As cPrinters.eNumPrinterModels, ByVal objPrinterRec As cPrintersRec) As cPrinterConfig
        ' Creates a new cPrintDocument on each call only to run its instance FindConfig, so
        ' callers need no document of their own. The returned layout comes from that method for
        ' the given model and printer record.
        Return New cPrintDocument().FindConfig(eModel, objPrinterRec)
    End Function

End Class
