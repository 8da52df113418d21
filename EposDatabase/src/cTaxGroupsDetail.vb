''' <summary>The rates of the tax groups (TaxGroupsDetail table: a row a rate of a group, in its taxable subtotal and line).</summary>
Public Class cTaxGroupsDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("TaxGroupsDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTaxGroups, .Description = "Tax Group Rates", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "TaxGroupNo"
    End Sub

    ''' <summary>
    ''' The rates of a tax group in taxable subtotal and line order, each a copy of its TaxRates record
    ''' added on or included as the group has it; a rate missing from TaxRates is left out.
    ''' </summary>
    Public Function GetTaxRates(ByVal lTaxGroup As Long) As List(Of cTaxRatesRec)
        Dim arrRet As New List(Of cTaxRatesRec)
        Dim objRates As New cTaxRates
        If Query("SELECT * FROM " & TableName & " WHERE TaxGroupNo=@p0 AND TaxOrder>0 ORDER BY TaxOrder, LineNum", True, lTaxGroup) Then
            Do While Not EOF
                Dim objRate As cTaxRatesRec = objRates.FindCache(LongValue("TaxNo"))
                If objRate IsNot Nothing Then
                    objRate = objRate.Copy()
                    objRate.m_bAddOn = BoolValue("AddOn")
                    objRate.m_iTaxOrder = IntValue("TaxOrder")
                    arrRet.Add(objRate)
                End If
                MoveNext()
            Loop
        End If
        Close()
        Return arrRet
    End Function

End Class
