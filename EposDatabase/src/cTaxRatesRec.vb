''' <summary>A tax rate (a row of TaxRates), also used to total the tax of a sale at that rate.</summary>
Public Class cTaxRatesRec

    ' Bits of the Flags1 column.
    <Flags> Public Enum eFlags1
        AddOn = 1
        ShowOnReceipt = 2
    End Enum

    Public Enum eRoundMethod
        Discard
        RoundTo5Cents
        Roundup
    End Enum

    Public m_lTaxNo As Long
    Public m_bAddOn As Boolean
    Public m_dTotalAddOnTax As Double
    Public m_dTotalNonAddOnTax As Double

    Public Property Description As String = String.Empty
    Public Property TaxRate As Double
    Public Property ShowOnReceipt As Boolean
    ''' <summary>The sale's net at this rate.</summary>
    Public Property TotalNet As Double
    ''' <summary>The sale's value at this rate before add-on tax.</summary>
    Public Property TotalTaxSub As Double

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lTaxNo = rst.LongValue("TaxNo")
        Description = rst.StringValue("Description")
        TaxRate = rst.DoubleValue("TaxRate")
        Dim lFlags As Long = rst.LongValue("Flags1")
        m_bAddOn = (lFlags And eFlags1.AddOn) <> 0
        ShowOnReceipt = (lFlags And eFlags1.ShowOnReceipt) <> 0
    End Sub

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
