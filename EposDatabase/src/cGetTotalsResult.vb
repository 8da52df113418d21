''' <summary>
''' Holds one sale's totals as public fields for a caller to fill and read: Boolean m_bHas fields,
''' money amounts as Double, counts and IDs as Long or Integer, the rooms charged and the kind of
''' sale. It has no behaviour of its own. Each field starts at its type's default (False, 0, the
''' enum's zero member). The exception is m_arrRoomsUsed, which starts as an empty list rather than
''' Nothing, so a caller can add to it or loop over it at once.
''' </summary>
Public Class cGetTotalsResult

    Public m_bHasDepositRecieved As Boolean
    Public m_bHasDRSPaidOut As Boolean
    Public m_bHasLedgerSettlement As Boolean
    Public m_bHasPaidOut As Boolean
    Public m_dAdjustmentTotal As Double
    Public m_dChange As Double
    Public m_dDepositPostedValue As Double
    Public m_dDepositRecievedValue As Double
    Public m_dDrsPaidOut As Double
    Public m_dPlusTax As Double
    Public m_dSaleTotal As Double
    Public m_dTotalAddOnTax As Double
    Public m_dTotalCashBack As Double
    Public m_dTotalDiscountsExServiceCharge As Double
    Public m_dTotalNonAddOnTax As Double
    Public m_dTotalServiceCharge As Double
    Public m_dTotalTakings As Double
    Public m_dTotalToPay As Double
    Public m_dTotalToPayNoAdjustments As Double
    Public m_iEcrOpened As Integer
    Public m_lChangeMedia As Long
    Public m_lClerkIDClosed As Long
    Public m_lClerkIDOpened As Long
    Public m_lCovers As Long
    Public m_lMainMedia As Long
    Public m_lPluCount As Long
    Public m_lSubTotalItemsCount As Long
    ''' <summary>The room charges on the sale, each with the extra printer its room posting prints on.</summary>
    Public m_arrRoomsUsed As New List(Of cRoomsUsed)
    ''' <summary>The kind of sale the lines make (refund, fuel ...).</summary>
    Public m_eTransactionSalestype As cTransItem.eLineSaleType

    ''' <summary>
    ''' One entry of m_arrRoomsUsed per room charge on the sale.
    ''' </summary>
    Public Class cRoomsUsed

        ''' <summary>
        ''' Starts at 0 until set.
        ''' </summary>
        Public m_iRoomExtraPrinter As Integer

    End Class

End Class
