''' <summary>The lines of the stock deliveries and transfers (StockTakingOrderDetail table).</summary>
Public Class cStockTakingOrderDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingOrderDetail")
    End Sub

    ''' <summary>
    ''' One order line held in memory: InitFromDatabase fills it from a row and InitFromProduct from
    ''' a picked product, and the computed totals read only its price, quantity, discount and VAT.
    ''' </summary>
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

        ''' <summary>The line as a product was picked: its number, place, description, cost and stock unit.</summary>
        Public Sub InitFromProduct(ByVal objProduct As cStockTakingProducts.cProductRec)
            m_lProductNo = objProduct.m_lProductNo
            ' CInt narrows the product's Long category and supplier line, so a value beyond
            ' Integer range raises an OverflowException here.
            m_iCategory = CInt(objProduct.m_lCategory)
            m_szLocation = objProduct.m_szLocation
            m_iSupLineNum = CInt(objProduct.m_lSuppProdLineNo)
            m_szDescription = objProduct.m_szDescription
            ' Quantity, discount and VAT are not touched, so on a fresh record they stay 0 and
            ' SubTotal, Net and Gross all start at 0.
            m_dPrice = objProduct.m_dProdCost
            m_dDelSize = objProduct.m_dSKSize
            m_szDelUnit = objProduct.m_szSKUnit
        End Sub

        ''' <summary>A row of StockTakingOrderDetail (the description comes from its product).</summary>
        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            ' Only the columns the lines list needs are read: the received, confirmed and
            ' outstanding quantities, the dates, the comments and the manager keep their defaults.
            m_iLineNum = objRs.IntValue("LineNum")
            ' The product number column is ProdNum here, whereas StockTakingProducts calls it
            ' ProductNo.
            m_lProductNo = objRs.LongValue("ProdNum")
            m_iCategory = objRs.IntValue("Category")
            m_szLocation = objRs.StringValue("Location")
            m_dPrice = objRs.DoubleValue("Price")
            m_dQty = objRs.DoubleValue("Qty")
            m_szDelUnit = objRs.StringValue("DelUnit")
            m_dDelSize = objRs.DoubleValue("DelSize")
            m_dDiscount = objRs.DoubleValue("Discount")
            m_dVAT = objRs.DoubleValue("VAT")
            m_iSupLineNum = objRs.IntValue("SupLineNum")
            m_iTaxCode = objRs.IntValue("TaxNo")
            m_dTemperature = objRs.DoubleValue("Temperature")
        End Sub

        ''' <summary>The delivery unit: its size and name ("6 CASE"), or the name alone when it has no size.</summary>
        Public ReadOnly Property FormattedUnit As String
            Get
                ' A zero size returns the unit name as it is, untrimmed.
                If m_dDelSize = 0 Then Return m_szDelUnit
                ' The "0.###" format keeps up to three decimals and drops trailing zeros, so size
                ' 6 with "CASE" gives "6 CASE" and 0.75 with "LTR" gives "0.75 LTR"; Trim drops
                ' the trailing space when the name is empty, so that case gives "6".
                Return (m_dDelSize.ToString("0.###") & " " & m_szDelUnit).Trim()
            End Get
        End Property

        ''' <summary>Price times quantity.</summary>
        Public ReadOnly Property SubTotal As Double
            Get
                ' No rounding is applied: price 2.50 and quantity 4 give 10.00.
                Return m_dPrice * m_dQty
            End Get
        End Property

        ''' <summary>The subtotal less the discount.</summary>
        Public ReadOnly Property Net As Double
            Get
                ' The discount is an amount taken off, not a percentage (m_dDiscountPercent is not
                ' read): subtotal 10.00 less 1.50 gives 8.50.
                Return SubTotal - m_dDiscount
            End Get
        End Property

        ''' <summary>The net plus VAT.</summary>
        Public ReadOnly Property Gross As Double
            Get
                ' VAT is the stored amount added as it is, not worked out from a rate: net 8.50
                ' plus VAT 1.70 gives 10.20.
                Return Net + m_dVAT
            End Get
        End Property

    End Class

    ' The columns of an order's lines list.
    Public Enum eColumnID
        ''' <summary>
        ''' These values double as the column IDs passed to AddCol and SetItem, which is how each
        ''' cell lands under its header.
        ''' </summary>
        eProduct = 1
        eDesc = 2
        eUnit = 3
        eUnitPrice = 4
        eQty = 5
        eSubTotal = 6
        eNet = 7
        eVat = 8
        eTotal = 9
        eTemperature = 10
    End Enum

    ''' <summary>
    ''' Lists the lines of an order (a delivery from a supplier or a transfer) in line order: product, description,
    ''' unit, price, quantity, subtotal, net, VAT, gross and temperature, in columns laid out here (the delivery and
    ''' transfer screens lay out none); ItemData the line's record.
    ''' </summary>
    Public Sub InitRoundedListView(ByVal eType As cStockTakingOrderHeader.eNumOrderType, ByVal szLocation As String, ByVal szSupplier As String, ByVal szOrderNo As String, ByVal objList As CustomControl.RoundedListview)
        ' Items and columns are both cleared first, so a repeated call rebuilds the list instead
        ' of appending to it.
        objList.ClearItems()
        objList.ClearCols()
        objList.AddCol(eColumnID.eProduct, 1, "0000000", StringAlignment.Near, cUsrTxt.Txt("Prod No"))
        objList.AddCol(eColumnID.eDesc, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Description"))
        objList.AddCol(eColumnID.eUnit, 1, "XXXXXXXX", StringAlignment.Near, cUsrTxt.Txt("Unit"))
        objList.AddCol(eColumnID.eUnitPrice, 1, "0000.00", StringAlignment.Far, cUsrTxt.Txt("Price"))
        objList.AddCol(eColumnID.eQty, 1, "0000.00", StringAlignment.Far, cUsrTxt.Txt("Qty"))
        objList.AddCol(eColumnID.eSubTotal, 1, "0000.00", StringAlignment.Far, cUsrTxt.Txt("SubTotal"))
        objList.AddCol(eColumnID.eNet, 1, "0000.00", StringAlignment.Far, cUsrTxt.Txt("Net"))
        objList.AddCol(eColumnID.eVat, 1, "0000.00", StringAlignment.Far, cUsrTxt.Txt("Vat"))
        objList.AddCol(eColumnID.eTotal, 1, "0000.00", StringAlignment.Far, cUsrTxt.Txt("Gross"))
        objList.AddCol(eColumnID.eTemperature, 1, "0000.00", StringAlignment.Far, cUsrTxt.Txt("Temperature"))
        ' This recordset is made only to reach FindCache, which reads the class's shared product
        ' cache.
        Dim objProducts As New cStockTakingProducts
        ' Lines match on location, order type (its Integer value), supplier and order number,
        ' read-only, sorted by LineNum; a failed query leaves the columns with no items.
        If Query("SELECT * FROM " & TableName & " WHERE Location=@p0 AND OrderType=@p1 AND Supplier=@p2 AND OrderNo=@p3 ORDER BY LineNum", True, szLocation, CInt(eType), szSupplier, szOrderNo) Then
            Do While Not EOF
                Dim objRec As New cOrderDetRec
                objRec.InitFromDatabase(Me)
                ' The key parts go in CacheKey's order: location, category, product number,
                ' supplier line. When the product isn't cached, the description stays unset, since
                ' InitFromDatabase never reads one.
                Dim objProduct As cStockTakingProducts.cProductRec = objProducts.FindCache(objRec.m_szLocation, objRec.m_iCategory, objRec.m_lProductNo, objRec.m_iSupLineNum)
                If objProduct IsNot Nothing Then objRec.m_szDescription = objProduct.m_szDescription
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                ' Cells get raw values, the Double amounts included; only the unit is preformatted
                ' text.
                objItem.SetItem(eColumnID.eProduct, 1, objRec.m_lProductNo)
                objItem.SetItem(eColumnID.eDesc, 1, objRec.m_szDescription)
                objItem.SetItem(eColumnID.eUnit, 1, objRec.FormattedUnit)
                objItem.SetItem(eColumnID.eUnitPrice, 1, objRec.m_dPrice)
                objItem.SetItem(eColumnID.eQty, 1, objRec.m_dQty)
                objItem.SetItem(eColumnID.eSubTotal, 1, objRec.SubTotal)
                objItem.SetItem(eColumnID.eNet, 1, objRec.Net)
                objItem.SetItem(eColumnID.eVat, 1, objRec.m_dVAT)
                objItem.SetItem(eColumnID.eTotal, 1, objRec.Gross)
                objItem.SetItem(eColumnID.eTemperature, 1, objRec.m_dTemperature)
                ' ItemData carries the whole record, so a screen can get the line back from the
                ' chosen item.
                objItem.ItemData = objRec
                objList.AddItem(objItem)
                MoveNext()
            Loop
        End If
        ' Close runs after the loop on both the success and the failure path.
        Close()
    End Sub

End Class
