''' <summary>The stock control tax rates (StockTakingTaxRates table: TaxCode, Rate as a percentage, Description).</summary>
Public Class cStockTakingTaxRates
    Inherits cRecordset

    Public Class cTaxResult

        Public m_bError As Boolean
        Public m_dTax As Double

    End Class

    Public Sub New()
        MyBase.New("StockTakingTaxRates")
    End Sub

    ''' <summary>The rate of a tax code, or Nothing when there is no such code.</summary>
    Private Function Rate(ByVal iTaxCode As Integer) As Double?
        Dim dRate As Double? = Nothing
        If Query("SELECT * FROM " & TableName & " WHERE TaxCode=@p0", True, iTaxCode) AndAlso Not EOF Then dRate = DoubleValue("Rate")
        Close()
        Return dRate
    End Function

    ''' <summary>The tax contained in a value that includes it.</summary>
    Public Function CalcTax(ByVal dGross As Double, ByVal iTaxCode As Integer) As cTaxResult
        Dim dRate As Double? = Rate(iTaxCode)
        If Not dRate.HasValue Then Return New cTaxResult With {.m_bError = True}
        Return New cTaxResult With {.m_dTax = Math.Round(dGross * dRate.Value / (100 + dRate.Value), 2)}
    End Function

    ''' <summary>The tax to add to a value that excludes it.</summary>
    Public Function CalcTaxFromNet(ByVal dNet As Double, ByVal iTaxCode As Integer) As cTaxResult
        Dim dRate As Double? = Rate(iTaxCode)
        If Not dRate.HasValue Then Return New cTaxResult With {.m_bError = True}
        Return New cTaxResult With {.m_dTax = Math.Round(dNet * dRate.Value / 100, 2)}
    End Function

End Class
