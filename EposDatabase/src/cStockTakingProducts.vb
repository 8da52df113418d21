''' <summary>The stock control products of each location (StockTakingProducts table: a row a product and supplier line) and their cache.</summary>
Public Class cStockTakingProducts
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingProducts")
    End Sub

    Public Class cProductRec

        Public m_dProdCost As Double
        Public m_dSKSize As Double
        Public m_lCategory As Long
        Public m_lProductNo As Long
        Public m_lSuppProdLineNo As Long
        Public m_szDescription As String
        Public m_szLocation As String
        Public m_szSKUnit As String
        Public Property Barcode As String = String.Empty
        ''' <summary>Set when the product's barcode was changed on screen, so the screen writes it back.</summary>
        Public Property ProductChanged As Boolean

        ''' <summary>A row of StockTakingProducts.</summary>
        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lProductNo = objRs.LongValue("ProductNo")
            m_lCategory = objRs.LongValue("Category")
            m_szLocation = objRs.StringValue("Location")
            m_lSuppProdLineNo = objRs.LongValue("LineNum")
            m_szDescription = objRs.StringValue("Description")
            m_dProdCost = objRs.DoubleValue("ProdCost")
            m_dSKSize = objRs.DoubleValue("SKSize")
            m_szSKUnit = objRs.StringValue("SKUnit")
            Barcode = objRs.StringValue("BarCode")
        End Sub

        Public Shared Function CacheKey(ByVal szLocation As String, ByVal lCategory As Long, ByVal lProductNo As Long, ByVal lLineNum As Long) As String
            Return szLocation & ":" & lCategory & ":" & lProductNo & ":" & lLineNum
        End Function

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cProductRec)(Function() New cStockTakingProducts, Function(objRec) cProductRec.CacheKey(objRec.m_szLocation, objRec.m_lCategory, objRec.m_lProductNo, objRec.m_lSuppProdLineNo), Sub(objRec, objRs) objRec.InitFromDatabase(objRs), True)

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The product of a location and category by number and supplier line, or Nothing.</summary>
    Public Function FindCache(ByVal szLocation As String, ByVal lCategory As Long, ByVal lProductNo As Long, ByVal lLineNum As Long) As cProductRec
        Return m_objCache.Find(cProductRec.CacheKey(szLocation, lCategory, lProductNo, lLineNum))
    End Function

    Public Enum eNumItemType
        eProduct
        eRecipies_Mods_SubMods
    End Enum

    ''' <summary>
    ''' Lists the counted items of a stock count that pass the filters (sub category 0 and item type -1 mean all):
    ''' product number and description, then for the entry mode the stock unit and count, the retail unit and count
    ''' and the total in stock units (both units), or the one unit and its count.
    ''' </summary>
    Public Sub InitRoundedListView(ByVal objList As CustomControl.RoundedListview, ByVal arrItems As ArrayList, ByVal lSubCatFilter As Long, ByVal eEntryMode As FunctionFlags.cStockTaking.eEntryMethod, ByVal lItemType As Long)
        Dim objUnits As New cStockTakingUnits
        objList.ClearItems()
        objList.ClearCols()
        objList.AddCol(1, 1, "0000000", StringAlignment.Near, cUsrTxt.Txt("Product"))
        objList.AddCol(2, 1, "WWWWWWWWWWWWWWWWWWWW", StringAlignment.Near, cUsrTxt.Txt("Description"))
        If eEntryMode = FunctionFlags.cStockTaking.eEntryMethod.eRetail_Stock_Unit Then
            objList.AddCol(3, 1, "WWWWWWWWWW", StringAlignment.Near, cUsrTxt.Txt("Stock Unit"))
            objList.AddCol(4, 1, "000000.00", StringAlignment.Far, cUsrTxt.Txt("Count"))
            objList.AddCol(5, 1, "WWWWWWWWWW", StringAlignment.Near, cUsrTxt.Txt("Retail Unit"))
            objList.AddCol(6, 1, "000000.00", StringAlignment.Far, cUsrTxt.Txt("Count"))
            objList.AddCol(7, 1, "000000.00", StringAlignment.Far, cUsrTxt.Txt("Total"))
        Else
            objList.AddCol(3, 1, "WWWWWWWWWW", StringAlignment.Near, cUsrTxt.Txt("Unit"))
            objList.AddCol(4, 1, "000000.00", StringAlignment.Far, cUsrTxt.Txt("Count"))
        End If
        For Each objRec As cStockTakingItemRec In arrItems
            If lSubCatFilter <> 0 AndAlso objRec.m_lSubCat <> lSubCatFilter Then Continue For
            If lItemType <> -1 AndAlso CLng(objRec.m_eItemType) <> lItemType Then Continue For
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            objItem.SetItem(1, 1, objRec.m_lProductNo)
            objItem.SetItem(2, 1, objRec.m_szDescription)
            Select Case eEntryMode
                Case FunctionFlags.cStockTaking.eEntryMethod.eRetail_Stock_Unit
                    objItem.SetItem(3, 1, objUnits.FormatUnit(objRec.SKSize, objRec.SKUnitName, ""))
                    objItem.SetItem(4, 1, objRec.SKCountQty)
                    objItem.SetItem(5, 1, objUnits.FormatUnit(objRec.RUSize, objRec.RUUnitName, ""))
                    objItem.SetItem(6, 1, objRec.RUCountQty)
                    objItem.SetItem(7, 1, objRec.SKUTotal)
                Case FunctionFlags.cStockTaking.eEntryMethod.eRetailUnit
                    objItem.SetItem(3, 1, objUnits.FormatUnit(objRec.RUSize, objRec.RUUnitName, ""))
                    objItem.SetItem(4, 1, objRec.RUCountQty)
                Case Else
                    objItem.SetItem(3, 1, objUnits.FormatUnit(objRec.SKSize, objRec.SKUnitName, ""))
                    objItem.SetItem(4, 1, objRec.SKCountQty)
            End Select
            objItem.ItemData = objRec
            objList.AddItem(objItem)
        Next
    End Sub

End Class
