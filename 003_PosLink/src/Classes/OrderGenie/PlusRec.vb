' Holds one PLU's menu data (names, flags, price levels, condiments, variants, allergen and
' dietary lists), filled in from database records by the Add methods. Each list stays Nothing
' until the first Add call that needs it creates it, so readers must allow for null lists. Price
' records go through AddPrice or AddPriceLevel into PriceLevelsRec objects keyed by priceLevelNo.
' FixPrices adds a single level 1 only when no level exists, so it belongs after real prices are
' loaded. HasModifier falls back on those levels for modifiers not added directly, so prices
' should be loaded before it is asked.
Namespace Classes.OrderGenie
    Public Class PlusRec

        Private _pluNo As Long
        Public Property pluNo As Long
            Get
                Return _pluNo
            End Get
            Set(value As Long)
                _pluNo = value
            End Set
        End Property


        Private _pluReceiptName As String
        Public Property pluReceiptName As String
            Get
                Return _pluReceiptName
            End Get
            Set(value As String)
                _pluReceiptName = value
            End Set
        End Property


        Private _pluDescription As String
        Public Property pluDescription As String
            Get
                Return _pluDescription
            End Get
            Set(value As String)
                _pluDescription = value
            End Set
        End Property


        Private _keyboardDescription As String
        Public Property keyboardDescription As String
            Get
                Return _keyboardDescription
            End Get
            Set(value As String)
                _keyboardDescription = value
            End Set
        End Property


        Private _pluPromptGroup As Long
        Public Property pluPromptGroup As Long
            Get
                Return _pluPromptGroup
            End Get
            Set(value As Long)
                _pluPromptGroup = value
            End Set
        End Property


        Private _ageRestriction As Long
        Public Property ageRestriction As Long
            Get
                Return _ageRestriction
            End Get
            Set(value As Long)
                _ageRestriction = value
            End Set
        End Property


        Private _modifier1Prefix As String
        Public Property modifier1Prefix As String
            Get
                Return _modifier1Prefix
            End Get
            Set(value As String)
                _modifier1Prefix = value
            End Set
        End Property


        Private _modifier1Suffix As String
        Public Property modifier1Suffix As String
            Get
                Return _modifier1Suffix
            End Get
            Set(value As String)
                _modifier1Suffix = value
            End Set
        End Property


        Private _isWeightPlu As Boolean
        Public Property isWeightPlu As Boolean
            Get
                Return _isWeightPlu
            End Get
            Set(value As Boolean)
                _isWeightPlu = value
            End Set
        End Property


        Private _available As Boolean
        Public Property available As Boolean
            Get
                Return _available
            End Get
            Set(value As Boolean)
                _available = value
            End Set
        End Property


        Private _allowZeroPrice As Boolean
        Public Property allowZeroPrice As Boolean
            Get
                Return _allowZeroPrice
            End Get
            Set(value As Boolean)
                _allowZeroPrice = value
            End Set
        End Property


        ''' <summary>
        ''' Levels are looked up by priceLevelNo. AddPrice and AddPriceLevel create at most one
        ''' level per number, but a list assigned here directly is used as given.
        ''' </summary>
        Private _priceLevels As List(Of PriceLevelsRec)
        Public Property priceLevels As List(Of PriceLevelsRec)
            Get
                Return _priceLevels
            End Get
            Set(value As List(Of PriceLevelsRec))
                _priceLevels = value
            End Set
        End Property


        ''' <summary>
        ''' Keyboard numbers collected by AddDummyCond. Each number appears once.
        ''' </summary>
        Private _condiments As List(Of Integer)
        Public Property condiments As List(Of Integer)
            Get
                Return _condiments
            End Get
            Set(value As List(Of Integer))
                _condiments = value
            End Set
        End Property


        ''' <summary>
        ''' Variant PLU numbers collected by AddVariant. Each number appears once.
        ''' </summary>
        Private _variants As List(Of Long)
        Public Property variants As List(Of Long)
            Get
                Return _variants
            End Get
            Set(value As List(Of Long))
                _variants = value
            End Set
        End Property


        ''' <summary>
        ''' Overwritten by every AddrDietarySuitability call, so it holds the text of the last
        ''' record seen. That text also decides whether that call's entry reaches the list.
        ''' </summary>
        Private _containsDietarySuitability As String
        Public Property containsDietarySuitability As String
            Get
                Return _containsDietarySuitability
            End Get
            Set(value As String)
                _containsDietarySuitability = value
            End Set
        End Property


        Private _dietarySuitability As List(Of DietarySuitabilityRec)
        Public Property dietarySuitability As List(Of DietarySuitabilityRec)
            Get
                Return _dietarySuitability
            End Get
            Set(value As List(Of DietarySuitabilityRec))
                _dietarySuitability = value
            End Set
        End Property


        ''' <summary>
        ''' Overwritten by every AddAllergen call, so it holds the text of the last record seen.
        ''' That text also decides whether that call's entry reaches the list.
        ''' </summary>
        Private _containsAllergens As String
        Public Property containsAllergens As String
            Get
                Return _containsAllergens
            End Get
            Set(value As String)
                _containsAllergens = value
            End Set
        End Property


        Private _allergenInfo As List(Of AllergenInfoRec)
        Public Property allergenInfo As List(Of AllergenInfoRec)
            Get
                Return _allergenInfo
            End Get
            Set(value As List(Of AllergenInfoRec))
                _allergenInfo = value
            End Set
        End Property


        Private _printGroupId As Integer
        Public Property printGroupId As Integer
            Get
                Return _printGroupId
            End Get
            Set(value As Integer)
                _printGroupId = value
            End Set
        End Property


        ''' <summary>
        ''' Modifier numbers stored by AddModifier. The list is created in the constructor and
        ''' cannot be reassigned, so AddModifier and HasModifier never meet a null list.
        ''' </summary>
        Private ReadOnly arrMods As List(Of Integer)
        Public Sub New()
            arrMods = New List(Of Integer)
        End Sub


        ''' <summary>
        ''' Numbers below 1 are stored as 1, so both 0 and -3 become 1. A number already in the list
        ''' is not added again.
        ''' </summary>
        Public Sub AddModifier(ByVal iModNo As Integer)
            If iModNo < 1 Then iModNo = 1
            If Not arrMods.Contains(iModNo) Then arrMods.Add(iModNo)
        End Sub

        ''' <summary>
        ''' Modifier 1 always counts as present. Any other number counts if AddModifier stored it,
        ''' or if some price level reports a price for it. For example, 3 without an AddModifier(3)
        ''' call is True only when a level's HasPriceForModifier(3) is True.
        ''' </summary>
        Public Function HasModifier(ByVal iModNo As Integer) As Boolean
            Dim bRet As Boolean
            Dim bHasPrice As Boolean
            If iModNo = 1 Then
                bRet = True
            Else
                If arrMods.Count < 1 AndAlso iModNo = 1 Then
                    bRet = True
                Else
                    If arrMods.Contains(iModNo) Then
                        bRet = True
                    Else
                        If pluNo = 32440 Then
                            System.Threading.Thread.Sleep(0)
                        End If
                        bHasPrice = HasPriceForModifier(iModNo)
                        If bHasPrice Then
                            bRet = True
                        Else
                            bRet = False
                        End If
                    End If
                End If
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Acts only when priceLevels is Nothing. It creates level 1 and passes Nothing as the
        ''' price record to PriceLevelsRec.AddPrice, together with allowZeroPrice and the master
        ''' record. A list that exists but is empty is left as it is.
        ''' </summary>
        Public Sub FixPrices(ByVal objMasterPlusRec As PlusRec)
            If priceLevels Is Nothing Then
                priceLevels = New List(Of PriceLevelsRec)
                Dim objPriceLevelsRec As New PriceLevelsRec With {
                    .priceLevelNo = 1
                }
                priceLevels.Add(objPriceLevelsRec)
                objPriceLevelsRec.AddPrice(Nothing, allowZeroPrice, objMasterPlusRec)
            End If
        End Sub

        ''' <summary>
        ''' Stops at the first level that reports prices. A null or empty priceLevels gives False.
        ''' </summary>
        Public Function HasPrices() As Boolean
            Dim bRet As Boolean
            If (Not priceLevels Is Nothing) AndAlso (priceLevels.Count > 0) Then
                For Each objPriceLevelsRec In priceLevels
                    If objPriceLevelsRec.HasPrices = True Then
                        bRet = True
                        Exit For
                    End If
                Next
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Same scan as HasPrices, but asks each level about one modifier. HasModifier relies on
        ''' this for numbers not added through AddModifier.
        ''' </summary>
        Public Function HasPriceForModifier(ByVal iModNo As Integer) As Boolean
            Dim bRet As Boolean
            If (Not priceLevels Is Nothing) AndAlso (priceLevels.Count > 0) Then
                For Each objPriceLevelsRec In priceLevels
                    If objPriceLevelsRec.HasPriceForModifier(iModNo) = True Then
                        bRet = True
                        Exit For
                    End If
                Next
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' For each number in defaultPriceLevels that has no level yet, builds a price record and
        ''' passes it to AddPrice, which creates that level. For example, defaults 1 and 2 with only
        ''' level 1 present add just level 2. A null defaultPriceLevels does nothing, and existing
        ''' levels are not touched.
        ''' </summary>
        Public Sub AddPriceLevel(ByVal defaultPriceLevels As List(Of Integer), ByVal objMasterPlusRec As PlusRec)
            If Not defaultPriceLevels Is Nothing Then
                If priceLevels Is Nothing Then priceLevels = New List(Of PriceLevelsRec)
                For Each iPriceLevel In defaultPriceLevels
                    Dim objExistingPriceLevel = priceLevels.Find(Function(p) p.priceLevelNo = iPriceLevel)
                    If objExistingPriceLevel Is Nothing Then
                        ' Only the PLU number and level are filled in. All other fields keep their
                        ' defaults.
                        Dim objPriceRec As New EposDatabase.cPluPricesRec With {
                            .m_lPluNo = pluNo,
                            .m_iPriceLevel = iPriceLevel
                        }
                        AddPrice(objPriceRec, objMasterPlusRec)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Finds the level whose number matches m_iPriceLevel, or creates and appends it. It then
        ''' hands the record to that level along with allowZeroPrice and the master record. Two
        ''' records for level 2 therefore share one PriceLevelsRec. A Nothing record is ignored.
        ''' </summary>
        Public Sub AddPrice(ByVal objPriceRec As EposDatabase.cPluPricesRec, ByVal objMasterPlusRec As PlusRec)
            If objPriceRec Is Nothing = False Then
                If pluNo = 79212 Then
                    System.Threading.Thread.Sleep(0)
                End If
                If priceLevels Is Nothing Then priceLevels = New List(Of PriceLevelsRec)
                Dim objPriceLevel As PriceLevelsRec = priceLevels.Find(Function(p) p.priceLevelNo = objPriceRec.m_iPriceLevel)
                If objPriceLevel Is Nothing Then
                    objPriceLevel = New PriceLevelsRec With {
                        .priceLevelNo = objPriceRec.m_iPriceLevel
                    }
                    priceLevels.Add(objPriceLevel)
                End If
                objPriceLevel.AddPrice(objPriceRec, allowZeroPrice, objMasterPlusRec)
            End If
        End Sub
        ''' <summary>
        ''' Creates the list even when nothing ends up added. The entry takes the record's offset
        ''' and present flag, and it is added only when the record's contains-text equals "yes"
        ''' ignoring case. That text must not be Nothing, because ToLower is called on it.
        ''' </summary>
        Public Sub AddrDietarySuitability(ByVal objAllerGenRec As EposDatabase.cPLUDietarySuitability.cPLUDietarySuitabilityRec)
            If dietarySuitability Is Nothing Then dietarySuitability = New List(Of DietarySuitabilityRec)
            Dim objRec As New DietarySuitabilityRec With {
.dietarySuitabilityNo = objAllerGenRec.m_lOffset,
.dietarySuitabilityPresent = objAllerGenRec.m_bIsDietarySuitabilityPresent
}
            containsDietarySuitability = objAllerGenRec.m_szContainsDietarySuitability
            If containsDietarySuitability.ToLower = "yes" Then
                dietarySuitability.Add(objRec)
            End If
        End Sub
        ''' <summary>
        ''' Only the condiment's keyboardNo is kept, once per number.
        ''' </summary>
        Public Sub AddDummyCond(ByVal objRec As CondimentsRec)
            If condiments Is Nothing Then condiments = New List(Of Integer)
            If Not condiments.Contains(objRec.keyboardNo) Then condiments.Add(objRec.keyboardNo)
        End Sub
        ''' <summary>
        ''' Same pattern as AddrDietarySuitability. The entry takes the offset and the status text
        ''' as stored, and it is kept only when the record's contains-text is "yes" ignoring case.
        ''' That text must not be Nothing.
        ''' </summary>
        Public Sub AddAllergen(ByVal objAllerGenRec As EposDatabase.cPLUAllergens.cPluDietReqHead.cPLUAllergensRec)
            If allergenInfo Is Nothing Then allergenInfo = New List(Of AllergenInfoRec)
            Dim objRec As New AllergenInfoRec With {
                    .allergenNo = objAllerGenRec.m_lOffset,
                    .allergenStatus = objAllerGenRec.m_szIsAllergenPresent
                }
            containsAllergens = objAllerGenRec.m_szContainsAllergens
            If containsAllergens.ToLower = "yes" Then
                allergenInfo.Add(objRec)
            End If
        End Sub

        ''' <summary>
        ''' Keeps only the variant's PLU number, once per number.
        ''' </summary>
        Public Sub AddVariant(ByVal objRec As EposDatabase.cPLUVariants.cPLUVariantsRec)
            If variants Is Nothing Then variants = New List(Of Long)
            If Not variants.Contains(objRec.m_lVariantPlu) Then variants.Add(objRec.m_lVariantPlu)
        End Sub
    End Class
    ''' <summary>
    ''' One allergen entry: the allergen's offset number and the present-status text copied from the
    ''' source record.
    ''' </summary>
    Public Class AllergenInfoRec


        Private _allergenNo As Long
        Public Property allergenNo As Long
            Get
                Return _allergenNo
            End Get
            Set(value As Long)
                _allergenNo = value
            End Set
        End Property


        Private _allergenStatus As String
        Public Property allergenStatus As String
            Get
                Return _allergenStatus
            End Get
            Set(value As String)
                _allergenStatus = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One dietary suitability entry: its offset number and whether it is present.
    ''' </summary>
    Public Class DietarySuitabilityRec


        Private _dietarySuitabilityNo As Long
        Public Property dietarySuitabilityNo As Long
            Get
                Return _dietarySuitabilityNo
            End Get
            Set(value As Long)
                _dietarySuitabilityNo = value
            End Set
        End Property


        Private _dietarySuitabilityPresent As Boolean
        Public Property dietarySuitabilityPresent As Boolean
            Get
                Return _dietarySuitabilityPresent
            End Get
            Set(value As Boolean)
                _dietarySuitabilityPresent = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs a condiment record, created with each instance, with arrApplyToPLUS. That SortedList
    ''' is not created here and stays Nothing until assigned.
    ''' </summary>
    Public Class ApplyCondiment
        Public objDummyList As New CondimentsRec
        Public arrApplyToPLUS As SortedList
    End Class
End Namespace
