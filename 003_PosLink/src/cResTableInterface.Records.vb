Partial Public Class cResTableInterface

    ''' <summary>
    ''' One deposit or payment held against a reservation.
    ''' </summary>
    Public Class cRoomDepositRec
        Public m_szID As String = String.Empty
        Public m_szRef As String = String.Empty
        Public ReadOnly Property Ref As String
            Get
                Return m_szRef
            End Get
        End Property
        Public m_szType As String = String.Empty
        Public m_szStatus As String = String.Empty
        Public m_szNotes As String = String.Empty
        Public m_dAmount As Double
        Public m_dtDate As Date
    End Class

    ''' <summary>
    ''' One item pre-ordered with a reservation, as it goes onto the till transaction.
    ''' </summary>
    Public Class cPosTransaction
        Public m_szAdjustmentGUID As String = String.Empty
        Public m_objTransItem As EposDatabase.cTransItem
        Public m_szId As String = String.Empty
        Public m_szMenuGUID As String = String.Empty
        Public m_szDescription As String = String.Empty
        Public m_eType As EposDatabase.cTransItem.eLineTypes
        Public m_lOffset As Long
        Public m_iQty As Integer
        Public m_iPriceLevel As Integer
        Public m_dPrice As Double
        Public m_dTotalValue As Double
        ''' <summary>The m_szId of the line this option hangs from; empty for a line of its own.</summary>
        Public Property LinkedId As String = String.Empty
        ''' <summary>The PLU's modifier (its option group) the line is sold at.</summary>
        Public Property Modifier As Integer
    End Class

    ''' <summary>
    ''' A promotion attached to a reservation.
    ''' </summary>
    Public Class cPromotionsRec
        Public m_lPromotionID As Long
        Public Description As String = String.Empty
        Public m_iQuantity As Integer
    End Class

    ''' <summary>
    ''' An extra booked with a reservation.
    ''' </summary>
    Public Class cExtrasRec
        Public m_lID As Long
        Public Description As String = String.Empty
        Public m_iQuantity As Integer
    End Class

End Class
