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

End Class
