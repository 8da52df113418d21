Public Class cStockTakingOrderDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingOrderDetail")
    End Sub

    Public Class cOrderDetRec

        Public m_bDiscountable As Boolean
        Public m_dDelSize As Double
        Public m_dDiscount As Double
        Public m_dDiscountPercent As Double
        Public m_dPrice As Double
        Public m_dQty As Double
        Public m_dQtyConfirmed As Double
        Public m_dQtyOS As Double
        Public m_dQtyRec As Double
        Public m_dTemperature As Double
        Public m_dtExportDate As Date
        Public m_dtSellByDate As Date
        Public m_dVAT As Double
        Public m_iCategory As Integer
        Public m_iLineNum As Integer
        Public m_iReasonCode As Integer
        Public m_iSupLineNum As Integer
        Public m_iTaxCode As Integer
        Public m_lAllocat As Long
        Public m_lProductNo As Long
        Public m_szComments As String
        Public m_szDelUnit As String
        Public m_szDescription As String
        Public m_szEDIComment As String
        Public m_szLocation As String
        Public m_szManager As String

    End Class

    Public Enum eColumnID
        eDesc
        eNet
        eProduct
        eQty
        eSubTotal
        eTemperature
        eTotal
        eUnit
        eUnitPrice
        eVat
    End Enum

End Class
