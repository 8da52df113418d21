''' <summary>The lines of the wastage book (WastageBookDet table: HeaderID the book entry, the PLU and how much was wasted).</summary>
Public Class cWastageBookDet
    Inherits cRecordset

    ''' <summary>
    ''' Binds this recordset to the WastageBookDet table, which FindLine's query names through
    ''' TableName.
    ''' </summary>
    Public Sub New()
        MyBase.New("WastageBookDet")
    End Sub

    ''' <summary>
    ''' One wastage line held in memory; AddRecord writes it through a cWastageBookDet that the
    ''' caller supplies, then closes that recordset.
    ''' </summary>
    Public Class cWastageBookDetRec

        Public m_dModifierFactor As Double
        Public m_dRetailPrice As Double
        Public m_dStockQty As Double
        Public m_dTotalValue As Double
        Public m_dWeight As Double
        Public m_iModifierNo As Integer
        Public m_iPriceLevel As Integer
        ''' <summary>
        ''' Added to an existing line's Quantity when AddRecord consolidates, as are m_dStockQty,
        ''' m_dWeight and m_dTotalValue.
        ''' </summary>
        Public m_iQuantity As Integer
        Public m_lHeaderID As Long
        ''' <summary>
        ''' Filled from the row's ID only after a successful AddRecord; when consolidating, it is
        ''' the existing line's ID.
        ''' </summary>
        Public m_lID As Long
        Public m_lPluNo As Long
        Public m_szDescription As String

        ''' <summary>Takes every value of objRec.</summary>
        Public Sub Copy(ByVal objRec As cWastageBookDetRec)
            m_dModifierFactor = objRec.m_dModifierFactor
            m_dRetailPrice = objRec.m_dRetailPrice
            m_dStockQty = objRec.m_dStockQty
            m_dTotalValue = objRec.m_dTotalValue
            m_dWeight = objRec.m_dWeight
            m_iModifierNo = objRec.m_iModifierNo
            m_iPriceLevel = objRec.m_iPriceLevel
            m_iQuantity = objRec.m_iQuantity
            m_lHeaderID = objRec.m_lHeaderID
            m_lID = objRec.m_lID
            m_lPluNo = objRec.m_lPluNo
            m_szDescription = objRec.m_szDescription
        End Sub

        ''' <summary>
        ''' Writes the line under its book entry; with bConsolidate a line of the same PLU,
        ''' modifier and price level already there takes its quantities and value instead.
        ''' </summary>
        Public Function AddRecord(ByVal objRs As cWastageBookDet, ByVal bConsolidate As Boolean) As Boolean
            ' A match needs the same header, PLU, modifier and price level; the existing line
            ' keeps its own description, retail price and modifier factor. Without bConsolidate a
            ' new row is always added.
            If bConsolidate AndAlso objRs.FindLine(m_lHeaderID, m_lPluNo, m_iModifierNo, m_iPriceLevel) Then
                objRs.Edit()
                ' Example: a line holding Quantity 2 and TotalValue 3.00, given this record's 3
                ' and 4.50, becomes 5 and 7.50.
                objRs.SetFields("Quantity", objRs.IntValue("Quantity") + m_iQuantity)
                objRs.SetFields("StockQty", objRs.DoubleValue("StockQty") + m_dStockQty)
                objRs.SetFields("Weight", objRs.DoubleValue("Weight") + m_dWeight)
                objRs.SetFields("TotalValue", objRs.DoubleValue("TotalValue") + m_dTotalValue)
            Else
                ' ID is not set here; it is read back from the row after Update.
                objRs.AddNew()
                objRs.SetFields("HeaderID", m_lHeaderID)
                objRs.SetFields("PluNo", m_lPluNo)
                objRs.SetFields("ModifierNo", m_iModifierNo)
                objRs.SetFields("PriceLevel", m_iPriceLevel)
                objRs.SetFields("Description", m_szDescription)
                objRs.SetFields("ModifierFactor", m_dModifierFactor)
                objRs.SetFields("RetailPrice", m_dRetailPrice)
                objRs.SetFields("Quantity", m_iQuantity)
                objRs.SetFields("StockQty", m_dStockQty)
                objRs.SetFields("Weight", m_dWeight)
                objRs.SetFields("TotalValue", m_dTotalValue)
            End If
            Dim bOK As Boolean = objRs.Update()
            ' On failure m_lID keeps whatever it held before.
            If bOK Then m_lID = objRs.LongValue("ID")
            ' objRs is closed on either outcome, even though the caller passed it in.
            objRs.Close()
            Return bOK
        End Function

    End Class

    ''' <summary>
    ''' Queries with read-only False so AddRecord can edit the row it lands on; True only when some
    ''' row matched.
    ''' </summary>
    Friend Function FindLine(ByVal lHeaderID As Long, ByVal lPluNo As Long, ByVal iModifierNo As Integer, ByVal iPriceLevel As Integer) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE HeaderID=@p0 AND PluNo=@p1 AND ModifierNo=@p2 AND PriceLevel=@p3", False, lHeaderID, lPluNo, iModifierNo, iPriceLevel) AndAlso Not EOF
    End Function

End Class
