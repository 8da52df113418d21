''' <summary>
''' One line of a stock count sheet (a product line or a key recipe): its units and the counts
''' entered in stock units (SK) and retail units (RU). Changing a count or size marks the item
''' changed (its counts are saved); changing its barcode marks the product changed (sent back).
''' </summary>
Public Class cStockTakingItemRec

    Public m_dProdCost As Double
    Public m_lCat As Long
    Public m_lID As Long
    Public m_lLineNo As Long
    Public m_lProductNo As Long
    Public m_lSubCat As Long
    Public m_szDescription As String
    Public m_szLocation As String
    Public m_szSupplier As String
    Public m_eItemType As cStockTakingProducts.eNumItemType

    Private ReadOnly m_arrBarCodes As New List(Of String)
    Private m_szBarCode As String = String.Empty
    Private m_dSKSize As Double
    Private m_dRUSize As Double
    Private m_dSKCountQty As Double
    Private m_dRUCountQty As Double
    Private m_szSKUnitName As String = String.Empty
    Private m_szRUUnitName As String = String.Empty

    Public Property ItemChanged As Boolean
    Public Property ProductChanged As Boolean

    ''' <summary>Sets a field, marking the item changed when the value differs.</summary>
    Private Sub Change(Of T)(ByRef field As T, ByVal value As T)
        If Not Object.Equals(field, value) Then ItemChanged = True
        field = value
    End Sub

    ''' <summary>The barcode sent back for the product.</summary>
    Public Property BarCode As String
        Get
            Return m_szBarCode
        End Get
        Set(value As String)
            value = If(value, String.Empty)
            If value <> m_szBarCode Then ProductChanged = True
            m_szBarCode = value
            AddBarCode(value)
        End Set
    End Property

    Public Property SKUnitName As String
        Get
            Return m_szSKUnitName
        End Get
        Set(value As String)
            Change(m_szSKUnitName, If(value, String.Empty))
        End Set
    End Property

    Public Property RUUnitName As String
        Get
            Return m_szRUUnitName
        End Get
        Set(value As String)
            Change(m_szRUUnitName, If(value, String.Empty))
        End Set
    End Property

    Public Property SKSize As Double
        Get
            Return m_dSKSize
        End Get
        Set(value As Double)
            Change(m_dSKSize, value)
        End Set
    End Property

    Public Property RUSize As Double
        Get
            Return m_dRUSize
        End Get
        Set(value As Double)
            Change(m_dRUSize, value)
        End Set
    End Property

    Public Property SKCountQty As Double
        Get
            Return m_dSKCountQty
        End Get
        Set(value As Double)
            Change(m_dSKCountQty, value)
        End Set
    End Property

    Public Property RUCountQty As Double
        Get
            Return m_dRUCountQty
        End Get
        Set(value As Double)
            Change(m_dRUCountQty, value)
        End Set
    End Property

    ''' <summary>The whole count in stock units: the retail units counted converted by their sizes.</summary>
    Public ReadOnly Property SKUTotal As Double
        Get
            If SKSize = 0 Then Return SKCountQty
            Return Math.Round(SKCountQty + RUCountQty * RUSize / SKSize, 4)
        End Get
    End Property

    ''' <summary>Adds a barcode the item is found by (one of its product lines); empty ones are left out.</summary>
    Public Sub AddBarCode(ByVal szBarCode As String)
        If String.IsNullOrEmpty(szBarCode) OrElse HasBarCode(szBarCode) Then Return
        m_arrBarCodes.Add(szBarCode)
    End Sub

    Public Function HasBarCode(ByVal szBarCode As String) As Boolean
        Return m_arrBarCodes.Any(Function(sz) String.Equals(sz, szBarCode, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
