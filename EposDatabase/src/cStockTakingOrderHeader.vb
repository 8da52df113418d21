Public Class cStockTakingOrderHeader
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingOrderHeader")
    End Sub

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

    End Class

    Public Enum eNumOrderType
        eDelivery
        eStockTransfer
    End Enum

End Class
