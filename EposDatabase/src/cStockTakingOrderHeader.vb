''' <summary>The stock deliveries and transfers (StockTakingOrderHeader table: a row an order).</summary>
Public Class cStockTakingOrderHeader
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingOrderHeader")
    End Sub

    ''' <summary>
    ''' An order header held in memory; InitFromDatabase sets every one of its fields from a row.
    ''' </summary>
    Public Class cOrderHeaderRec

        Public m_bAutoDelivery As Boolean
        Public m_bLocked As Boolean
        Public m_bPosted As Boolean
        Public m_dDiscount As Double
        Public m_dNet As Double
        Public m_dtChargeDate As Date
        Public m_dtExpectedDate As Date
        Public m_dtOrderDate As Date
        Public m_dVat As Double
        Public m_lDeliveryNum As Long
        Public m_szComments As String
        Public m_szLocation As String
        Public m_szOrderNo As String
        Public m_szPurNo As String
        Public m_szSupplier As String
        Public m_szToLocation As String
        Public m_eOrderType As eNumOrderType

        ''' <summary>A row of StockTakingOrderHeader.</summary>
        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_szLocation = objRs.StringValue("Location")
            ' OrderType is stored as an integer and cast back without a range check, so a stored
            ' value other than 0 or 1 gives an enum value with no name.
            m_eOrderType = CType(objRs.IntValue("OrderType"), eNumOrderType)
            m_szSupplier = objRs.StringValue("Supplier")
            m_szOrderNo = objRs.StringValue("OrderNo")
            ' The destination location comes from the LocationTo column.
            m_szToLocation = objRs.StringValue("LocationTo")
            m_dtOrderDate = objRs.DateValue("OrderDate")
            m_dtChargeDate = objRs.DateValue("ChargeDate")
            m_dtExpectedDate = objRs.DateValue("ExpectedDate")
            ' Net, VAT and discount are the header's own stored amounts, read as they are, not
            ' summed from its detail lines.
            m_dNet = objRs.DoubleValue("Net")
            m_dVat = objRs.DoubleValue("Vat")
            m_dDiscount = objRs.DoubleValue("Discount")
            m_szComments = objRs.StringValue("Comments")
            m_szPurNo = objRs.StringValue("PurNo")
            m_lDeliveryNum = objRs.LongValue("DeliveryNum")
            m_bPosted = objRs.BoolValue("Posted")
            m_bLocked = objRs.BoolValue("Locked")
            m_bAutoDelivery = objRs.BoolValue("AutoDelivery")
        End Sub

    End Class

    ''' <summary>
    ''' eDelivery is 0 and eStockTransfer 1; these integers are what OrderType holds and what the
    ''' detail list binds as its OrderType filter.
    ''' </summary>
    Public Enum eNumOrderType
        eDelivery
        eStockTransfer
    End Enum

End Class
