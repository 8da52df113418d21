''' <summary>A tax rate (a row of TaxRates), also used to total the tax of a sale at that rate.</summary>
Public Class cTaxRatesRec

    ' Bits of the Flags1 column (whether the tax is added on is the tax group's choice: TaxGroupsDetail.AddOn).
    <Flags> Public Enum eFlags1
        ShowOnJournal = 1
        ShowOnReceipt = 2
    End Enum

    ' How a line's tax is rounded to the penny: 5/4, up, or the rest discarded (none: to the nearest).
    Public Enum eRoundMethod
        None
        RoundTo5Cents
        Roundup
        Discard
    End Enum

    Public m_lTaxNo As Long
    Public m_bAddOn As Boolean
    ' The taxable subtotal (1 to 4) the rate has in its tax group: a later one is taxed on the add-on tax of those before it.
    Public m_iTaxOrder As Integer
    Public m_eRoundMethod As eRoundMethod
    ' The rates a tax shift (1 to 4) puts in place of TaxRate.
    Public ShiftTaxRate(4) As Double
    Public m_dTotalAddOnTax As Double
    Public m_dTotalNonAddOnTax As Double

    Public Property Description As String = String.Empty
    Public Property TaxRate As Double
    Public Property ShowOnReceipt As Boolean
    ''' <summary>The sale's net at this rate.</summary>
    Public Property TotalNet As Double
    ''' <summary>The value the rate taxes: the net, with the taxes of the taxable subtotals before the rate's.</summary>
    Public Property TotalTaxSub As Double

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lTaxNo = rst.LongValue("TaxNo")
        Description = rst.StringValue("Description")
        TaxRate = rst.DoubleValue("TaxRate")
        ShowOnReceipt = (rst.LongValue("Flags1") And eFlags1.ShowOnReceipt) <> 0
        m_eRoundMethod = CType(rst.IntValue("RoundMethod"), eRoundMethod)
        For iShift As Integer = 1 To 4
            ShiftTaxRate(iShift) = rst.DoubleValue("ShiftTaxRate" & iShift)
        Next
    End Sub

    ' A copy of the rate (its totals with it).
    Friend Function Copy() As cTaxRatesRec
        Return CType(MemberwiseClone(), cTaxRatesRec)
    End Function

    ' A line's tax rounded to the penny by the rate's method.
    Friend Function RoundTax(ByVal dTax As Double) As Double
        Select Case m_eRoundMethod
            Case eRoundMethod.RoundTo5Cents : Return Math.Round(dTax, 2, MidpointRounding.AwayFromZero)
            Case eRoundMethod.Roundup : Return Math.Sign(dTax) * Math.Ceiling(Math.Round(Math.Abs(dTax) * 100, 6)) / 100
            Case eRoundMethod.Discard : Return Math.Truncate(Math.Round(dTax * 100, 6)) / 100
        End Select
        Return Math.Round(dTax, 2)
    End Function

    Public ReadOnly Property TotalAddOnTax As Double
        Get
            Return m_dTotalAddOnTax
        End Get
    End Property

    Public ReadOnly Property TotalTax As Double
        Get
            Return m_dTotalAddOnTax + m_dTotalNonAddOnTax
        End Get
    End Property

End Class
