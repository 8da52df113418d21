''' <summary>The countdown stock of a PLU or a countdown group: a row of PluStock.</summary>
Public Class cPluStockRec

    Public m_bEnablePluCountdown As Boolean
    Public m_bPhohibitSaleBelowZero As Boolean
    Public m_dPluCountDownQty As Double
    Public m_dtExpire As Date
    Public m_lOffset As Long
    Public m_eType As eNumCountDownType
    Private m_dtLastUpdated As Date

    ''' <summary>What the countdown counts: a PLU, a countdown group of PLUs, or an adjustment; the other names are the same values.</summary>
    Public Enum eNumCountDownType
        Plu_0 = 0
        Plu = 0
        ePLu = 0
        ePLUOnly = 0
        ePluCountDown = 0
        CountDown = 0
        eStandard = 0
        Group_1 = 1
        Group = 1
        eGroup = 1
        eGroupNo = 1
        eGroupCountDown = 1
        CountDownGroup = 1
        eCDGROUP = 1
        ePLUCountDownGroup = 1
        eAdjustment = 2
        StockPurchasedCountDown = 3
    End Enum

    Public Property PluCountDownQty As Double
        Get
            Return m_dPluCountDownQty
        End Get
        Set(ByVal value As Double)
            m_dPluCountDownQty = value
        End Set
    End Property

    Public ReadOnly Property LastUpdatedDate As Date
        Get
            Return m_dtLastUpdated
        End Get
    End Property

    Public Sub SetDate(ByVal dtDate As Date)
        m_dtLastUpdated = dtDate
    End Sub

    ''' <summary>The key of the record in the stock cache: its type and offset.</summary>
    Public ReadOnly Property KEY As String
        Get
            Return MakeKey(m_eType, m_lOffset)
        End Get
    End Property

    Public Shared Function MakeKey(ByVal eType As eNumCountDownType, ByVal lOffset As Long) As String
        Return CInt(eType) & "," & lOffset
    End Function

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lOffset = rst.LongValue("PluNo")
        m_eType = CType(rst.IntValue("CountDownType"), eNumCountDownType)
        m_bEnablePluCountdown = rst.BoolValue("EnableCountDown")
        m_bPhohibitSaleBelowZero = rst.BoolValue("ProhibitSaleBelowZero")
        m_dPluCountDownQty = rst.DoubleValue("CountDownQty")
        m_dtLastUpdated = rst.DateValue("LastUpdated")
    End Sub

    ''' <summary>Writes the record's fields to the row being added or edited.</summary>
    Public Sub SetFields(ByVal rst As cRecordset)
        rst.SetFields("PluNo", m_lOffset)
        rst.SetFields("CountDownType", CInt(m_eType))
        rst.SetFields("EnableCountDown", m_bEnablePluCountdown)
        rst.SetFields("ProhibitSaleBelowZero", m_bPhohibitSaleBelowZero)
        rst.SetFields("CountDownQty", m_dPluCountDownQty)
        rst.SetFields("LastUpdated", m_dtLastUpdated)
    End Sub

    ''' <summary>Reads a line of the master's stock file: offset, type, countdown on, no sale below zero, quantity, last update (yyyyMMddHHmmss), comma separated.</summary>
    Public Sub DecodeFileString(ByVal szLine As String)
        Dim arrItems() As String = szLine.Split(","c)
        If arrItems.Length < 6 Then Return
        m_lOffset = CLng(Val(arrItems(0)))
        m_eType = CType(CInt(Val(arrItems(1))), eNumCountDownType)
        m_bEnablePluCountdown = Val(arrItems(2)) <> 0
        m_bPhohibitSaleBelowZero = Val(arrItems(3)) <> 0
        m_dPluCountDownQty = Val(arrItems(4))
        Date.TryParseExact(arrItems(5).Trim(), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, m_dtLastUpdated)
    End Sub

End Class
