''' <summary>The prices of one PLU at one price level: a row of PluPrices a modifier (ModifierNo, Price, CondimentPrice).</summary>
Public Class cPluPricesRec

    Public Const MAX_MODIFIERS As Integer = 18

    Public m_iPriceLevel As Integer
    Public m_lPluNo As Long

    ' Prices by modifier number (1 to MAX_MODIFIERS), and whether each was changed since it was read.
    Private m_arrPrice(MAX_MODIFIERS) As Double
    Private m_arrCondimentPrice(MAX_MODIFIERS) As Double
    Private m_arrChanged(MAX_MODIFIERS) As Boolean

    Public Enum ePriceNumbered
        One = 1
    End Enum

    ''' <summary>Adds the current row (one modifier's prices) to this record.</summary>
    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lPluNo = rst.LongValue("PluNo")
        m_iPriceLevel = rst.IntValue("PriceLevel")
        Dim iModifier As Integer = rst.IntValue("ModifierNo")
        If iModifier < 1 OrElse iModifier > MAX_MODIFIERS Then Return
        m_arrPrice(iModifier) = rst.DoubleValue("Price")
        m_arrCondimentPrice(iModifier) = rst.DoubleValue("CondimentPrice")
        m_arrChanged(iModifier) = False
    End Sub

    Public Function Price(ByVal iModifier As Integer) As Double
        Return m_arrPrice(iModifier)
    End Function

    Public Function CondimentPrice(ByVal iModifier As Integer) As Double
        Return m_arrCondimentPrice(iModifier)
    End Function

    Public Sub SetPrice(ByVal iModifier As Integer, ByVal dPrice As Double)
        If m_arrPrice(iModifier) <> dPrice Then m_arrChanged(iModifier) = True
        m_arrPrice(iModifier) = dPrice
    End Sub

    Public Sub SetCondimentPrice(ByVal iModifier As Integer, ByVal dPrice As Double)
        If m_arrCondimentPrice(iModifier) <> dPrice Then m_arrChanged(iModifier) = True
        m_arrCondimentPrice(iModifier) = dPrice
    End Sub

    Public ReadOnly Property Changed As Boolean
        Get
            Return Array.IndexOf(m_arrChanged, True) >= 0
        End Get
    End Property

    ''' <summary>Writes the changed modifiers' prices to PluPrices; with bUpdateCache the PLU price cache takes this record.</summary>
    Public Function WriteChanges(ByVal bUpdateCache As Boolean) As Boolean
        Dim rst As New cPluPrices
        Dim bOK As Boolean = True
        For iModifier As Integer = 1 To MAX_MODIFIERS
            If Not m_arrChanged(iModifier) Then Continue For
            If rst.FindPrice(m_lPluNo, m_iPriceLevel, iModifier) Then
                rst.Edit()
            Else
                rst.AddNew()
                rst.SetFields("PluNo", m_lPluNo)
                rst.SetFields("PriceLevel", m_iPriceLevel)
                rst.SetFields("ModifierNo", iModifier)
            End If
            rst.SetFields("Price", m_arrPrice(iModifier))
            rst.SetFields("CondimentPrice", m_arrCondimentPrice(iModifier))
            If rst.Update() Then m_arrChanged(iModifier) = False Else bOK = False
        Next
        rst.Close()
        If bUpdateCache Then cPluPrices.UpdateCacheRec(Me)
        Return bOK
    End Function

End Class
