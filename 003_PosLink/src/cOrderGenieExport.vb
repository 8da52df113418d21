''' <summary>
''' Builds a JSON menu export from the EPOS keyboard, PLU, price, allergen, dietary, modifier and
''' prompt-group tables, writes it to a file and can post it to the configured OrderGenie interface.
''' DoExportProc first loads a master PlusRec for every PLU, with its prices and the keyboards named
''' in its trigger lists. It then walks each starting kiosk keyboard and its child keyboards through
''' ExtractKeyboard, MenuRec, MenuLevelRec and MenuLevelsRec, which fill major-group levels and
''' sales-group sub-levels. The PLUs collected on that walk are rebuilt as fresh PlusRec records and
''' given variants, prices, allergens, dietary data and condiment lists. The first-pass masters
''' decide which modifier prices each rebuilt record keeps. Reference tables are then appended,
''' empty sub-levels are pruned, and the MenusRec tree is serialized.
''' </summary>
Public Class cOrderGenieExport

    ''' <summary>
    ''' Root object handed to ToJson, so its property names become the JSON field names. Every list
    ''' except menus stays Nothing until its first Add call, so a section the export never touches
    ''' is left unset rather than empty.
    ''' </summary>
    Private Class MenusRec
        Public Property modifiers As List(Of ModifiersRec)
        Public Property dietarySuitabilityData As List(Of DietarySuitabilityDataRec)
        Public Property allergenData As List(Of AllergenDataRec)
        Public Property pluPromptGroups As List(Of PluPromptGroupsRec)
        Public Property plus As List(Of PlusRec)
        Public Property condiments As List(Of CondimentsRec)
        Public Property menus As List(Of MenuRec) = New List(Of MenuRec)

        ''' <summary>
        ''' Adds a list that is already built, as ExtractKeyboard does for its synthetic options
        ''' lists. If a list with the same keyboard number is already present, the new one is
        ''' dropped. A real condiment keyboard added earlier therefore wins over a synthetic list
        ''' that shares its number.
        ''' </summary>
        Public Sub AddCondiment(ByVal objRec As CondimentsRec)
            If Me.condiments Is Nothing Then
                Me.condiments = New List(Of CondimentsRec)
            End If
            If Me.condiments.Find(Function(p) p.keyboardNo = objRec.keyboardNo) Is Nothing Then
                Me.condiments.Add(objRec)
            End If
        End Sub

        ''' <summary>
        ''' Adds one key of a real condiment keyboard. The header is built from the keyboard head
        ''' only the first time its number is seen. Every later call for that number appends another
        ''' PLU to the same header, so callers pass the keyboard's detail rows one at a time.
        ''' </summary>
        Public Sub AddCondiment(ByVal objKeyHead As EposDatabase.cKeyboardHeadRec _
                                , ByVal objKeyDet As EposDatabase.cKeyboardDetRec)
            If Me.condiments Is Nothing Then
                Me.condiments = New List(Of CondimentsRec)
            End If
            Dim objHead As cOrderGenieExport.CondimentsRec = Me.condiments.Find(Function(p) p.keyboardNo = objKeyHead.m_KeyboardNo)
            If objHead Is Nothing Then
                objHead = New CondimentsRec() With {
                    .keyboardNo = objKeyHead.m_KeyboardNo,
                    .description = objKeyHead.Description,
                    .kioskText = objKeyHead.KioskText,
                    .minItems = objKeyHead.m_MinItems,
                    .maxItems = objKeyHead.m_MaxItems,
                    .untilClear = objKeyHead.m_UntilClear
                }
                Me.condiments.Add(objHead)
            End If
            objHead.AddDetail(objKeyDet)
        End Sub

        ''' <summary>
        ''' Makes one entry per call with no duplicate check. DoExportProc calls it once for each
        ''' Modifiers row whose factor is positive, so the list follows ModifierNo order.
        ''' </summary>
        Public Sub AddModifier(ByVal objModRec As EposDatabase.cModifiersRec)
            If Me.modifiers Is Nothing Then
                Me.modifiers = New List(Of ModifiersRec)
            End If
            Dim objNewRec As cOrderGenieExport.ModifiersRec = New ModifiersRec
            With objNewRec
                .modifierNo = objModRec.ModifierNo
                .modifierName = objModRec.Description
                .modifierFactor = objModRec.Factor
                .itemPrefix = objModRec.ItemPrefix
                .itemSuffix = objModRec.ItemSuffix
            End With
            Me.modifiers.Add(objNewRec)
        End Sub

        ''' <summary>
        ''' Prompt group headers are keyed by number. The description and prompt text come from the
        ''' first call for a number and are ignored afterwards, while each call appends its detail
        ''' row as another button.
        ''' </summary>
        Public Sub AddPromptGroup(ByVal lPromptGroupNo As Long, ByVal szDesc As String, ByVal szPrompt As String _
                                  , ByVal objRec As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec)
            If Me.pluPromptGroups Is Nothing Then
                Me.pluPromptGroups = New List(Of PluPromptGroupsRec)
            End If
            Dim objPrompt As cOrderGenieExport.PluPromptGroupsRec = Me.pluPromptGroups.Find(Function(p) p.promptGroupNo = lPromptGroupNo)
            If objPrompt Is Nothing Then
                objPrompt = New PluPromptGroupsRec With {
                    .promptGroupNo = lPromptGroupNo,
                    .promptGroupDescription = szDesc,
                    .prompt = szPrompt
                }
                Me.pluPromptGroups.Add(objPrompt)
            End If
            objPrompt.AddDetail(objRec)
        End Sub

        ''' <summary>
        ''' Has no duplicate check. The caller reads the table once in Offset order and skips
        ''' offsets of zero or less.
        ''' </summary>
        Public Sub AddDietarySuitability(ByVal lOffset As Long, ByVal szDescription As String)
            If Me.dietarySuitabilityData Is Nothing Then
                Me.dietarySuitabilityData = New List(Of DietarySuitabilityDataRec)
            End If
            Dim objDietarySuitabilityDataRec As New DietarySuitabilityDataRec With {
                .dietarySuitabilityNo = lOffset,
                .dietarySuitabilityName = szDescription
            }
            Me.dietarySuitabilityData.Add(objDietarySuitabilityDataRec)
        End Sub

        ''' <summary>
        ''' Follows the same pattern as AddDietarySuitability: one entry per call, with positive
        ''' offsets filtered by the caller.
        ''' </summary>
        Public Sub AddAllergenData(ByVal lOffset As Long, ByVal szDescription As String)
            If Me.allergenData Is Nothing Then
                Me.allergenData = New List(Of AllergenDataRec)
            End If
            Dim objAllergenDataRec As New AllergenDataRec With {
                .allergenNo = lOffset,
                .allergenName = szDescription
            }
            Me.allergenData.Add(objAllergenDataRec)
        End Sub
    End Class

    ''' <summary>
    ''' One exported menu per starting keyboard. ProcessItem receives every key of the starting
    ''' keyboard and of each child keyboard. It sorts PLU keys into major-group levels and
    ''' adjustment keys into the adjustments list.
    ''' </summary>
    Private Class MenuRec
        ''List of menu's

        Public Property menuId As Long
        Public Property menuName As String
        Public Property menuLevels As New List(Of MenuLevelRec)
        ''' <summary>
        ''' Stays Nothing until the first adjustment key that resolves.
        ''' </summary>
        Public Property adjustments As List(Of AdjustmentsRec)

        ''' <summary>
        ''' These lookups are used only through FindCache, and each MenuRec creates its own set.
        ''' </summary>
        Private ReadOnly m_rstAdjustments As EposDatabase.cAdjustments = New EposDatabase.cAdjustments
        Private ReadOnly m_rstPlus As EposDatabase.cPlu = New EposDatabase.cPlu
        Private ReadOnly m_rstSalesGroups As EposDatabase.cSalesGroups = New EposDatabase.cSalesGroups
        Private ReadOnly m_rstMajorGroups As EposDatabase.cMajorGroups = New EposDatabase.cMajorGroups

        ''' <summary>
        ''' arrTreatAsCondimentPlus and arrAddedItems are the per-keyboard lists owned by
        ''' ExtractKeyboard. arrAllPlus is DoExportProc's export-wide collection of PLUs.
        ''' arrCondimentKeyboards holds every keyboard number named in a PLU trigger list.
        ''' arrPlusMaster is the first-pass master dictionary; this method writes keyboard
        ''' descriptions and modifier numbers into it.
        ''' </summary>
        Public Sub ProcessItem(ByVal objDetRec As EposDatabase.cKeyboardDetRec _
                               , ByRef arrTreatAsCondimentPlus As SortedList _
                               , ByRef arrAddedItems As SortedList _
                               , ByRef arrAllPlus As SortedList _
                               , ByVal arrCondimentKeyboards As Dictionary(Of Long, Long) _
                               , ByVal arrPlusMaster As Dictionary(Of Long, PlusRec))
            ' A key with no positive offset points at nothing and is ignored for both key types.
            If objDetRec.m_KeyOffset > 0 Then
                Select Case objDetRec.m_KeyType
                    Case CustomControl.KeyboardControl.cButton.enumKeyTypes.AutoPluNo
                        ' When the key shows its own text instead of the item description, that
                        ' text is stored on the master so the exported PLU can carry it as
                        ' keyboardDescription. If several such keys show the same PLU, the last
                        ' one read wins.
                        If objDetRec.m_UseItemDescription = False Then
                            If arrPlusMaster.ContainsKey(objDetRec.m_KeyOffset) = True Then
                                arrPlusMaster(objDetRec.m_KeyOffset).keyboardDescription = objDetRec.KeyText
                            End If
                        End If
                        Dim objPLU As EposDatabase.cPluRec = Me.m_rstPlus.FindCache(objDetRec.m_KeyOffset)
                        If objPLU Is Nothing = False Then
                            ' A PLU is placed only when it is not hidden and has a positive sales
                            ' group that resolves. That sales group must also have a positive
                            ' major group that resolves. A failure at any of these steps drops the
                            ' key without any record.
                            If objPLU.HideOnOrderGenie = False Then
                                If objPLU.m_iSalesGroup > 0 Then
                                    Dim objSalesGroupRec As EposDatabase.cSalesGroupRec = Me.m_rstSalesGroups.FindCache(objPLU.m_iSalesGroup)
                                    If objSalesGroupRec Is Nothing = False Then
                                        If objSalesGroupRec.m_iMajorGroup > 0 Then
                                            Dim objMajorGroup As EposDatabase.cMajorGroupRec = Me.m_rstMajorGroups.FindCache(objSalesGroupRec.m_iMajorGroup)
                                            If objMajorGroup Is Nothing = False Then
                                                ' Treat-as-condiment PLUs never go into a menu
                                                ' level. They are gathered once per keyboard so
                                                ' ExtractKeyboard can build an options list from
                                                ' them. The first key read for a PLU fixes its
                                                ' description and modifier.
                                                If objPLU.TreatAsCondiment = True Then
                                                    If arrTreatAsCondimentPlus.ContainsKey(objPLU.m_lPluNo) = False Then
                                                        Dim objCondPLU As New CondPLUsRec With {
                                                            .pluNo = objPLU.m_lPluNo
                                                        }
                                                        If objDetRec.m_UseItemDescription = True Then
                                                            objCondPLU.pluDescription = objPLU.Description
                                                        Else
                                                            objCondPLU.pluDescription = objDetRec.KeyText
                                                        End If
                                                        ' Modifier values of 1 or less become 1: a key
                                                        ' modifier of 0 gives 1, while 3 stays 3.
                                                        If objDetRec.m_iModifier > 1 Then
                                                            objCondPLU.modifier = objDetRec.m_iModifier
                                                        Else
                                                            objCondPLU.modifier = 1
                                                        End If
                                                        ' The PLU is also added to the export-wide
                                                        ' collection, so it appears in the exported PLU list
                                                        ' even though no menu level names it.
                                                        arrTreatAsCondimentPlus.Add(objPLU.m_lPluNo, objCondPLU)
                                                        If arrAllPlus.ContainsKey(objPLU.m_lPluNo) = False Then
                                                            arrAllPlus.Add(objPLU.m_lPluNo, objPLU)
                                                        End If
                                                    End If
                                                Else
                                                    ' The keyboard holding this key is not named in any
                                                    ' trigger list, so the PLU is filed under a level
                                                    ' for its major group. MenuLevelRec.ProcessItem then
                                                    ' files it under a sub-level for its sales group. A
                                                    ' new level uses the major group number as both its
                                                    ' level number and its sequence.
                                                    If arrCondimentKeyboards.ContainsKey(objDetRec.m_KeyboardNo) = False Then
                                                        ''There is no keyboard with that number
                                                        ''so it is standalone and should not be in any menu levels
                                                        If Me.menuLevels Is Nothing Then
                                                            Me.menuLevels = New List(Of MenuLevelRec)
                                                        End If
                                                        Dim objMenuLevel As cOrderGenieExport.MenuLevelRec = Me.menuLevels.Find(Function(p) p.menuLevelNo = objSalesGroupRec.m_iMajorGroup)
                                                        If objMenuLevel Is Nothing Then
                                                            objMenuLevel = New MenuLevelRec With {
                                                                .menuLevelNo = objMajorGroup.m_iMajorGroup,
                                                                .menuLevelName = objMajorGroup.Description,
                                                                .menuLevelSequence = objMajorGroup.m_iMajorGroup
                                                            }
                                                            Me.menuLevels.Add(objMenuLevel)
                                                        End If
                                                        objMenuLevel.ProcessItem(objSalesGroupRec, objPLU, arrAddedItems, arrAllPlus, arrPlusMaster)
                                                    Else
                                                        ''There is a condiment keyboard
                                                        If arrAllPlus.ContainsKey(objPLU.m_lPluNo) = False Then
                                                            arrAllPlus.Add(objPLU.m_lPluNo, objPLU)
                                                        End If
                                                        If arrPlusMaster.ContainsKey(objPLU.m_lPluNo) = True Then
                                                            arrPlusMaster(objPLU.m_lPluNo).AddModifier(objDetRec.m_iModifier)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ' Adjustment keys produce one entry per adjustment number across the whole
                    ' menu. Repeated keys for the same adjustment only merge their clerk security
                    ' groups into that entry.
                    Case CustomControl.KeyboardControl.cButton.enumKeyTypes.AutoAdjustmentNo
                        Dim objAdj As EposDatabase.cAdjustmentsItem = Me.m_rstAdjustments.FindCache(objDetRec.m_KeyOffset)
                        If objAdj Is Nothing = False Then
                            If Me.adjustments Is Nothing Then
                                Me.adjustments = New List(Of cOrderGenieExport.AdjustmentsRec)
                            End If
                            Dim objAdjRec As cOrderGenieExport.AdjustmentsRec = Me.adjustments.Find(Function(p) p.adjustmentNo = objDetRec.m_KeyOffset)
                            If objAdjRec Is Nothing Then
                                objAdjRec = New AdjustmentsRec With {
                                    .adjustmentNo = objDetRec.m_KeyOffset,
                                    .adjustmentName = objAdj.Description(False),
                                    .isServiceCharge = objAdj.m_bServiceCharge
                                }
                                Me.adjustments.Add(objAdjRec)
                            End If
                            If objDetRec.m_SecurityEnabled Then
                                objAdjRec.AddClerkSecurity(objDetRec.m_SecurityGroups)
                            End If
                        End If
                End Select
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Exported adjustment. clerkSecurityAllowed stays Nothing unless a key with security enabled
    ''' supplies at least one positive group.
    ''' </summary>
    Public Class AdjustmentsRec
        Public Property adjustmentNo As Long
        Public Property adjustmentName As String
        Public Property isServiceCharge As Boolean
        Public Property clerkSecurityAllowed As List(Of Long)

        ''' <summary>
        ''' Merges a comma-separated list of security group numbers into the allowed list. Parts
        ''' that convert to zero or less are ignored, and a number already held is skipped. If the
        ''' parts convert to 2, 0, 2 and 5, only 2 and 5 are kept. An empty or Nothing string leaves
        ''' the list as it was.
        ''' </summary>
        Public Sub AddClerkSecurity(ByVal szSecurity As String)
            If String.IsNullOrEmpty(szSecurity) = False Then
                Dim arrParts As String() = szSecurity.Split(New Char() {","c})
                If Me.clerkSecurityAllowed Is Nothing Then
                    Me.clerkSecurityAllowed = New List(Of Long)
                End If
                For Each szPart As String In arrParts
                    Dim lVal As Long = EposDatabase.cUtilities.StringToLong(szPart)
                    If lVal > 0 Then
                        If Me.clerkSecurityAllowed.Contains(lVal) = False Then
                            Me.clerkSecurityAllowed.Add(lVal)
                        End If
                    End If
                Next
            End If
        End Sub
    End Class

    Public Class AllergenDataRec
        Public Property allergenNo As Long
        Public Property allergenName As String
    End Class

    ''' <summary>
    ''' Prompt group as exported. Buttons keep the order in which detail rows arrive, and the caller
    ''' sorts those rows by LineNum.
    ''' </summary>
    Public Class PluPromptGroupsRec
        Public Property promptGroupNo() As Long
        Public Property promptGroupDescription() As String
        Public Property prompt() As String
        Public Property buttons() As List(Of PluPromptButtonRec)

        Public Sub AddDetail(ByVal objRec As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec)
            If Me.buttons Is Nothing Then
                Me.buttons = New List(Of PluPromptButtonRec)
            End If
            Dim objNewRec As New PluPromptButtonRec With {
                .buttonText = objRec.m_szButtonText,
                .buttonType = objRec.m_ePromptType,
                .offset = objRec.m_lOffset
            }
            Me.buttons.Add(objNewRec)
        End Sub
    End Class

    ''' <summary>
    ''' Exported condiment list. For a real list, keyboardNo is the keyboard number. For a synthetic
    ''' options list, it is a number taken from the counter in DoExportProc.
    ''' </summary>
    Public Class CondimentsRec
        Public Property keyboardNo() As Integer
        Public Property description() As String
        Public Property kioskText() As String
        Public Property minItems() As Integer
        Public Property maxItems() As Integer
        Public Property untilClear() As Boolean
        Public Property condPLUs() As List(Of CondPLUsRec)

        ''' <summary>
        ''' Appends one PLU choice from a keyboard key, with no duplicate check. A Nothing record is
        ''' ignored.
        ''' </summary>
        Public Sub AddDetail(ByVal objRec As EposDatabase.cKeyboardDetRec)
            If objRec Is Nothing = False Then
                If Me.condPLUs Is Nothing Then
                    Me.condPLUs = New List(Of CondPLUsRec)
                End If
                Dim objNewRec As New CondPLUsRec() With {
                    .pluNo = objRec.m_KeyOffset,
                    .pluDescription = objRec.KeyText,
                    .modifier = objRec.m_iModifier
                }
                ' A modifier below 1 is stored as 1, matching the treatment of treat-as-condiment
                ' keys in MenuRec.ProcessItem.
                If objNewRec.modifier < 1 Then
                    objNewRec.modifier = 1
                End If
                Me.condPLUs.Add(objNewRec)
            End If
        End Sub
    End Class

    Public Class CondPLUsRec
        Public Property pluNo() As Long
        Public Property pluDescription() As String
        Public Property modifier() As Integer
    End Class

    Public Class PluPromptButtonRec
        Public Property buttonText() As String
        Public Property buttonType() As EposDatabase.cPrompGroupsDetail.ePromptType
        Public Property offset() As Long
    End Class

    ''' <summary>
    ''' Major-group level. Its menuLevels list holds one sub-level per sales group.
    ''' </summary>
    Private Class MenuLevelRec
        Public Property menuLevelNo As Long
        Public Property menuLevelName As String
        Public Property menuLevelSequence As Long
        Public Property menuLevels As List(Of MenuLevelsRec)


        ''' <summary>
        ''' Finds or creates the sub-level for the PLU's sales group and hands the PLU down to it.
        ''' The sub-level is numbered and sequenced by the sales group number. This level is not
        ''' removed later, even when pruning empties all its sub-levels.
        ''' </summary>
        Public Sub ProcessItem(ByVal objSalesGroupRec As EposDatabase.cSalesGroupRec, ByVal objPosPLUItem As EposDatabase.cPluRec _
                               , ByRef arrAddedItems As SortedList, ByRef arrAllPlus As SortedList _
                               , ByVal arrPlusMaster As Dictionary(Of Long, PlusRec))
            If Me.menuLevels Is Nothing Then
                Me.menuLevels = New List(Of MenuLevelsRec)
            End If
            Dim objMenuLevel As cOrderGenieExport.MenuLevelsRec = Me.menuLevels.Find(Function(p) p.menuLevelNo = objSalesGroupRec.m_iSalesGroup)
            If objMenuLevel Is Nothing Then
                objMenuLevel = New MenuLevelsRec With {
                    .menuLevelNo = objSalesGroupRec.m_iSalesGroup,
                    .menuLevelName = objSalesGroupRec.Description,
                    .menuLevelSequence = objSalesGroupRec.m_iSalesGroup
                }
                Me.menuLevels.Add(objMenuLevel)
            End If
            objMenuLevel.ProcessItem(objPosPLUItem, arrAddedItems, arrAllPlus, arrPlusMaster)
        End Sub

    End Class

    ''' <summary>
    ''' Sales-group sub-level. plus holds PLU numbers only; the full PLU records go into the PLU
    ''' list of MenusRec.
    ''' </summary>
    Public Class MenuLevelsRec
        Public Property menuLevelNo As Long
        Public Property menuLevelName As String
        Public Property menuLevelSequence As Long
        Public Property plus As List(Of Long)

        ''' <summary>
        ''' arrAddedItems here is ExtractKeyboard's list of the menu items placed from the current
        ''' keyboard. arrAllPlus is the export-wide collection kept by DoExportProc.
        ''' </summary>
        Public Sub ProcessItem(ByVal objPosPLUItem As EposDatabase.cPluRec _
                           , ByRef arrAddedItems As SortedList _
                           , ByRef arrAllPlus As SortedList _
                           , ByVal arrPlusMaster As Dictionary(Of Long, PlusRec))
            If objPosPLUItem.TreatAsCondiment = False Then
                ''So if not a condiment type
                ''and not allow zero prices
                ''so must have a price to go into the app
                Dim blnHasPrice As Boolean = True
                ' A PLU that may not sell at zero needs at least one non-zero price or condiment
                ' price in its first-pass master. A PLU missing from the master dictionary keeps
                ' blnHasPrice True and is listed. A PLU allowed to sell at zero always passes.
                If objPosPLUItem.m_bAllowZeroPriceSale = False Then
                    If arrPlusMaster.ContainsKey(objPosPLUItem.m_lPluNo) = True Then
                        blnHasPrice = arrPlusMaster(objPosPLUItem.m_lPluNo).HasPrices
                    End If
                End If
                If blnHasPrice = True Then
                    If Me.plus Is Nothing Then
                        Me.plus = New List(Of Long)
                    End If
                    ' The Contains check keeps each PLU once per sub-level even when several keys
                    ' show it. Only a first-time add records it in the per-keyboard and
                    ' export-wide lists, and those lists are checked again because another
                    ' sub-level may have added it already.
                    If Me.plus.Contains(objPosPLUItem.m_lPluNo) = False Then
                        Me.plus.Add(objPosPLUItem.m_lPluNo)
                        If arrAddedItems.ContainsKey(objPosPLUItem.m_lPluNo) = False Then
                            arrAddedItems.Add(objPosPLUItem.m_lPluNo, objPosPLUItem)
                        End If
                        If arrAllPlus.ContainsKey(objPosPLUItem.m_lPluNo) = False Then
                            arrAllPlus.Add(objPosPLUItem.m_lPluNo, objPosPLUItem)
                        End If
                    End If
                Else
                    ' A PLU that fails the price check stays out of the level but is still
                    ' collected. It therefore still appears in the exported PLU list and still
                    ' passes the PLU membership checks applied to prompt buttons and condiment
                    ' keys.
                    If arrAllPlus.ContainsKey(objPosPLUItem.m_lPluNo) = False Then
                        arrAllPlus.Add(objPosPLUItem.m_lPluNo, objPosPLUItem)
                    End If
                End If
            End If
        End Sub

    End Class

    Public Class ModifiersRec
        Public Property modifierNo() As Long
        Public Property modifierName() As String
        Public Property modifierFactor() As Double
        Public Property itemPrefix() As String
        Public Property itemSuffix() As String
    End Class

    ''' <summary>
    ''' One price entry for one modifier number inside a price level.
    ''' </summary>
    Public Class PluPricesRec
        Public Property modifierNo() As Long
        Public Property price() As Decimal
        Public Property condimentprice() As Decimal

        ''' <summary>
        ''' Returns True only when this entry is for iModNo and either its price or its condiment
        ''' price is non-zero. An entry holding zero for both counts as no price.
        ''' </summary>
        Public Function HasPriceForModifier(ByVal iModNo As Integer) As Boolean
            If Me.modifierNo = iModNo Then
                If Me.price <> 0 Then
                    Return True
                End If
                If Me.condimentprice <> 0 Then
                    Return True
                End If
            End If
            Return False
        End Function

        Public Function HasPrices() As Boolean
            If Me.price <> 0 Then
                Return True
            End If
            If Me.condimentprice <> 0 Then
                Return True
            End If
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Price level of a PLU. pluPrices is filled by the first AddPrice call for the level and left
    ''' alone by any later call.
    ''' </summary>
    Public Class PriceLevelsRec
        Public Property priceLevelNo() As Long
        Public Property pluPrices() As List(Of PluPricesRec)

        Public Function HasPrices() As Boolean
            If Me.pluPrices Is Nothing = False Then
                For Each objPLUPrice In Me.pluPrices
                    If objPLUPrice.HasPrices = True Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        Public Function HasPriceForModifier(ByVal iModNo As Integer) As Boolean
            If Me.pluPrices Is Nothing = False Then
                For Each objPLUPrice As cOrderGenieExport.PluPricesRec In Me.pluPrices
                    If objPLUPrice.HasPriceForModifier(iModNo) = True Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds the level's entries once: when pluPrices already exists the call does nothing, so
        ''' only the first price record offered for a level counts. Modifier numbers 1 through 18
        ''' are tried in turn. A modifier is used only when it exists with a positive factor. When a
        ''' master is given, the master must also report HasModifier for it; with no master, every
        ''' such modifier is eligible.
        ''' </summary>
        Public Sub AddPrice(ByVal objPosPriceRec As EposDatabase.cPluPricesRec, ByVal allowZeroPrice As Boolean _
                            , ByVal objMasterPlusRec As PlusRec)
            If Me.pluPrices Is Nothing Then
                Me.pluPrices = New List(Of PluPricesRec)
                Dim objModifiers As New EposDatabase.cModifiers
                For lModNo As Integer = 1 To 18
                    Dim blnPossible As Boolean = True
                    If objMasterPlusRec Is Nothing = False Then
                        If objMasterPlusRec.HasModifier(lModNo) = False Then
                            blnPossible = False
                        End If
                    End If
                    If blnPossible = True Then
                        Dim objModifierRec As EposDatabase.cModifiersRec = objModifiers.FindCache(lModNo)
                        If objModifierRec Is Nothing = False Then
                            If objModifierRec.Factor > 0 Then
                                ' With no price record, as FixPrices supplies, the only possible
                                ' entry is a zero price for modifier 1. That entry is added only
                                ' when zero-price sales are allowed; otherwise the level keeps an
                                ' empty list.
                                If objPosPriceRec Is Nothing = True Then
                                    ''There are no prices so is this allowed
                                    If allowZeroPrice = True Then
                                        If lModNo = 1 Then
                                            Dim objNewPriceMod As New PluPricesRec With {
                                                .modifierNo = lModNo,
                                                .price = 0,
                                                .condimentprice = 0
                                            }
                                            Me.pluPrices.Add(objNewPriceMod)
                                        End If
                                    End If
                                Else
                                    Dim dCondPrice As Double = objPosPriceRec.CondimentPrice(lModNo)
                                    ' With this global option set, the condiment price is replaced
                                    ' by the normal price for the same modifier, so both fields
                                    ' carry one value.
                                    If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.GRATUITY_UNMODIFIED) = True Then
                                        dCondPrice = objPosPriceRec.Price(lModNo)
                                    End If
                                    ' An entry is written when either value is non-zero. A price
                                    ' of 2.50 with a condiment price of 0 gives an entry holding
                                    ' both values. A price of 0 with a condiment price of 0 gives
                                    ' nothing, unless zero prices are allowed and this is modifier
                                    ' 1.
                                    If objPosPriceRec.Price(lModNo) <> 0 OrElse dCondPrice <> 0 Then
                                        Dim objNewPriceMod As New PluPricesRec With {
                                            .modifierNo = lModNo,
                                            .price = objPosPriceRec.Price(lModNo),
                                            .condimentprice = dCondPrice
                                        }
                                        Me.pluPrices.Add(objNewPriceMod)
                                    Else
                                        If allowZeroPrice = True Then
                                            If lModNo = 1 Then
                                                Dim objNewPriceMod As New PluPricesRec With {
                                                            .modifierNo = lModNo,
                                                            .price = objPosPriceRec.Price(lModNo),
                                                            .condimentprice = dCondPrice
                                                        }
                                                Me.pluPrices.Add(objNewPriceMod)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Entry of the dietary suitability reference table, filled from rows with a positive Offset.
    ''' </summary>
    Private Class DietarySuitabilityDataRec
        Public Property dietarySuitabilityNo() As Long
        Public Property dietarySuitabilityName() As String
    End Class

    ''' <summary>
    ''' Exported PLU. DoExportProc builds two sets of these. The first-pass masters in arrPlusMaster
    ''' carry only pluNo, allowZeroPrice, prices, keyboardDescription and registered modifiers. The
    ''' exported records in arrMasterPlus are filled from the cached PLU record and priced using the
    ''' matching master.
    ''' </summary>
    Public Class PlusRec
        Public Property pluNo() As Long
        Public Property pluReceiptName() As String
        Public Property pluDescription() As String          ''The en home order genie the description on the item
        Public Property keyboardDescription() As String     ''If it is shown in a keyboard, what mame in the keyboard
        Public Property pluPromptGroup() As Long
        Public Property ageRestriction() As Long
        Public Property modifier1Prefix() As String
        Public Property modifier1Suffix() As String
        Public Property isWeightPlu() As Boolean
        Public Property available As Boolean
        Public Property allowZeroPrice() As Boolean
        Public Property priceLevels() As List(Of PriceLevelsRec)
        Public Property condiments() As List(Of Integer)
        Public Property variants() As List(Of Long)
        Public Property containsDietarySuitability() As String
        Public Property dietarySuitability() As List(Of DietarySuitabilityRec)
        Public Property containsAllergens() As String
        Public Property allergenInfo() As List(Of AllergenInfoRec)
        Public Property printGroupId() As Integer

        ''' <summary>
        ''' Modifier numbers registered through AddModifier and read only by HasModifier.
        ''' </summary>
        Private ReadOnly arrMods As New List(Of Integer)

        ''' <summary>
        ''' Values below 1 are stored as 1, and each number is kept once.
        ''' </summary>
        Public Sub AddModifier(ByVal iModNo As Integer)
            If iModNo < 1 Then
                iModNo = 1
            End If
            If Me.arrMods.Contains(iModNo) = False Then
                Me.arrMods.Add(iModNo)
            End If
        End Sub

        ''' <summary>
        ''' Decides which modifiers may be priced when this record acts as a master. Modifier 1 is
        ''' always allowed, as is any number registered through AddModifier. Any number for which
        ''' this record's own prices hold a non-zero value is also allowed. A PLU priced only for
        ''' modifiers 1 and 2, with a condiment key using modifier 4, allows 1, 2 and 4.
        ''' </summary>
        Public Function HasModifier(ByVal iModNo As Integer) As Boolean
            If iModNo = 1 Then
                Return True
            Else
                If Me.arrMods.Count < 1 AndAlso iModNo = 1 Then
                    Return True
                Else
                    If Me.arrMods.Contains(iModNo) = True Then
                        Return True
                    Else
                        If Me.pluNo = 32440 Then
                            Threading.Thread.Sleep(0)
                        End If
                        If Me.HasPriceForModifier(iModNo) = True Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Handles a PLU that received no price rows at all. It creates level 1 and offers it no
        ''' price record, so the level gets a single zero entry for modifier 1 when zero-price sales
        ''' are allowed, and an empty list otherwise. It does nothing once any level exists.
        ''' </summary>
        Public Sub FixPrices(ByVal objMasterPlusRec As PlusRec)
            If Me.priceLevels Is Nothing Then
                Me.priceLevels = New List(Of PriceLevelsRec)
                Dim objPriceLevel As New PriceLevelsRec With {
                    .priceLevelNo = 1
                }
                Me.priceLevels.Add(objPriceLevel)
                objPriceLevel.AddPrice(Nothing, Me.allowZeroPrice, objMasterPlusRec)
            End If
        End Sub

        ''' <summary>
        ''' Returns True when any level holds any entry with a non-zero price or condiment price.
        ''' MenuLevelsRec uses this on first-pass masters to decide whether a PLU enters a menu
        ''' level.
        ''' </summary>
        Public Function HasPrices() As Boolean
            If Me.priceLevels Is Nothing = False Then
                If Me.priceLevels.Count > 0 Then
                    For Each objLevel In Me.priceLevels
                        If objLevel.HasPrices = True Then
                            Return True
                        End If
                    Next
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Used by HasModifier to let a modifier through when this record already holds a non-zero
        ''' price for it on any level.
        ''' </summary>
        Public Function HasPriceForModifier(ByVal iModNo As Integer) As Boolean
            If Me.priceLevels Is Nothing = False Then
                If Me.priceLevels.Count > 0 Then
                    For Each objLevel As cOrderGenieExport.PriceLevelsRec In Me.priceLevels
                        If objLevel.HasPriceForModifier(iModNo) = True Then
                            Return True
                        End If
                    Next
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Adds each default price level the PLU does not have yet. Each one is added through
        ''' AddPrice with a fresh price record that carries only the PLU number and the level.
        ''' Existing levels are left untouched, and a Nothing list of levels does nothing.
        ''' </summary>
        Public Sub AddPriceLevel(ByVal defaultPriceLevels As List(Of Integer), ByVal objMasterPlusRec As PlusRec)
            If defaultPriceLevels Is Nothing = False Then
                If Me.priceLevels Is Nothing Then
                    Me.priceLevels = New List(Of PriceLevelsRec)
                End If
                For Each lPriceLevel In defaultPriceLevels
                    Dim objCheck As cOrderGenieExport.PriceLevelsRec = Me.priceLevels.Find(Function(p) p.priceLevelNo = lPriceLevel)
                    If objCheck Is Nothing = True Then
                        Dim objNewPriceDet As New EposDatabase.cPluPricesRec With {
                            .m_lPluNo = Me.pluNo,
                            .m_iPriceLevel = lPriceLevel
                        }
                        Me.AddPrice(objNewPriceDet, objMasterPlusRec)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Routes a price row to the level with the same number, creating that level the first time
        ''' it is seen. The level itself then ignores every row after its first.
        ''' </summary>
        Public Sub AddPrice(ByVal objPriceRec As EposDatabase.cPluPricesRec, ByVal objMasterPlusRec As PlusRec)
            If objPriceRec Is Nothing = False Then
                If Me.pluNo = 79212 Then
                    Threading.Thread.Sleep(0)
                End If
                If Me.priceLevels Is Nothing Then
                    Me.priceLevels = New List(Of PriceLevelsRec)
                End If
                Dim objPriceLevel As cOrderGenieExport.PriceLevelsRec = Me.priceLevels.Find(Function(p) p.priceLevelNo = objPriceRec.m_iPriceLevel)
                If objPriceLevel Is Nothing Then
                    objPriceLevel = New PriceLevelsRec With {
                        .priceLevelNo = objPriceRec.m_iPriceLevel
                    }
                    Me.priceLevels.Add(objPriceLevel)
                End If
                objPriceLevel.AddPrice(objPriceRec, Me.allowZeroPrice, objMasterPlusRec)
            End If
        End Sub

        ''' <summary>
        ''' Each row overwrites containsDietarySuitability, so the value from the last row read
        ''' wins. A row's entry is added only when that row's text equals "yes", ignoring case. The
        ''' caller supplies rows per PLU in Offset order.
        ''' </summary>
        Public Sub AddrDietarySuitability(ByVal objAllerGenRec As EposDatabase.cPLUDietarySuitability.cPLUDietarySuitabilityRec)
            If Me.dietarySuitability Is Nothing Then
                Me.dietarySuitability = New List(Of DietarySuitabilityRec)
            End If
            Dim objNewAllergen As New DietarySuitabilityRec With {
                .dietarySuitabilityNo = objAllerGenRec.m_lOffset,
                .dietarySuitabilityPresent = objAllerGenRec.m_bIsDietarySuitabilityPresent
            }
            Me.containsDietarySuitability = objAllerGenRec.m_szContainsDietarySuitability
            If Me.containsDietarySuitability.ToLower = "yes" Then
                Me.dietarySuitability.Add(objNewAllergen)
            End If
        End Sub

        ''' <summary>
        ''' Links a synthetic options list to this PLU by its number, at most once.
        ''' </summary>
        Public Sub AddDummyCond(ByVal objRec As CondimentsRec)
            If Me.condiments Is Nothing Then
                Me.condiments = New List(Of Integer)
            End If
            If Me.condiments.Contains(objRec.keyboardNo) = False Then
                Me.condiments.Add(objRec.keyboardNo)
            End If
        End Sub

        ''' <summary>
        ''' Works like AddrDietarySuitability: the last row read sets containsAllergens, and a row's
        ''' entry is kept only when its own contains text is "yes" in any case.
        ''' </summary>
        Public Sub AddAllergen(ByVal objAllerGenRec As EposDatabase.cPLUAllergens.cPluDietReqHead.cPLUAllergensRec)
            If Me.allergenInfo Is Nothing Then
                Me.allergenInfo = New List(Of AllergenInfoRec)
            End If
            Dim objNewAllergen As New AllergenInfoRec With {
                .allergenNo = objAllerGenRec.m_lOffset,
                .allergenStatus = objAllerGenRec.m_szIsAllergenPresent
            }
            Me.containsAllergens = objAllerGenRec.m_szContainsAllergens
            If Me.containsAllergens.ToLower = "yes" Then
                Me.allergenInfo.Add(objNewAllergen)
            End If

        End Sub

        ''' <summary>
        ''' Records each variant PLU number once. The variant numbers are not checked against the
        ''' exported PLU list.
        ''' </summary>
        Public Sub AddVariant(ByVal objRec As EposDatabase.cPLUVariants.cPLUVariantsRec)
            If Me.variants Is Nothing Then
                Me.variants = New List(Of Long)
            End If
            If Me.variants.Contains(objRec.m_lVariantPlu) = False Then
                Me.variants.Add(objRec.m_lVariantPlu)
            End If
        End Sub

    End Class

    Public Class AllergenInfoRec
        Public Property allergenNo() As Long
        Public Property allergenStatus() As String
    End Class

    Public Class DietarySuitabilityRec
        Public Property dietarySuitabilityNo() As Long
        Public Property dietarySuitabilityPresent() As Boolean
    End Class

    ''' <summary>
    ''' Outcome of one export. m_szJson holds the JSON even when sending fails. m_bSent is set only
    ''' after a send reports no error.
    ''' </summary>
    Public Class cDoExportResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szJson As String = ""
        Public m_bSent As Boolean
    End Class
    ''' <summary>
    ''' Runs the export at once, or on a new thread using a separate instance. On the threaded path
    ''' the caller gets a fresh result at once, with no error, no JSON and m_bSent False. The file
    ''' write and any send then happen on that thread.
    ''' </summary>
    Public Function DoExport(ByVal bSendIt As Boolean _
                             , ByVal bOnThread As Boolean) As cDoExportResult
        ''bSendIt will send to OG, not sure about the implications of that
        Me.m_bSendIt = bSendIt
        If bOnThread = True Then
            Dim objRun As New cOrderGenieExport
            objRun.m_bSendIt = bSendIt
            Dim objThread As New Threading.Thread(Sub() objRun.DoExportProc())
            objThread.Start()
            Return New cDoExportResult
        Else
            Return DoExportProc()
        End If
    End Function

    ''' <summary>
    ''' Read by DoExportProc to decide whether to send. DoExport sets it on whichever instance runs
    ''' the export.
    ''' </summary>
    Private m_bSendIt As Boolean

    ''' <summary>
    ''' Pairs a synthetic options list built by ExtractKeyboard with the menu PLUs of the keyboard
    ''' that produced it. DoExportProc later gives each of those PLUs the list number and adds the
    ''' list itself to the condiments.
    ''' </summary>
    Private Class ApplyCondiment
        Public objDummyList As CondimentsRec
        Public arrApplyToPLUS As SortedList
        Public Sub New()
            Me.objDummyList = New CondimentsRec
        End Sub
    End Class

    ''' <summary>
    ''' A PLU counts as unavailable only when it has countdown stock with countdown enabled, sale
    ''' below zero prohibited, and a countdown quantity of zero or less. A quantity of 0 with the
    ''' prohibit flag set gives False, while the same quantity with the flag cleared gives True.
    ''' </summary>
    Private Function StockItemIsAvailable(ByVal objPosPLUItem As EposDatabase.cPluRec) As Boolean
        Dim objPLUStock As EposDatabase.cPluStockRec = New EposDatabase.cPluStock().FindCache(EposDatabase.cPluStockRec.eNumCountDownType.CountDown, objPosPLUItem.m_lPluNo)
        If objPLUStock Is Nothing Then
            Return True
        End If
        If objPLUStock.m_bEnablePluCountdown = False Then
            ''Count down disabled
            Return True
        End If
        If objPLUStock.m_bPhohibitSaleBelowZero = False Then
            ''Count downenabled but allow selling below zero
            Return True
        End If
        If objPLUStock.m_dPluCountDownQty > 0 Then
            ''If allow below zero is false then need to make sure stock is available to do.
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' The order of steps matters. Masters and their prices must be complete before the keyboard
    ''' walk, because MenuLevelsRec filters items with HasPrices. The walk then registers modifiers
    ''' on the masters, and those must be complete before the second pricing pass uses the masters
    ''' to choose modifiers.
    ''' </summary>
    Private Function DoExportProc() As cDoExportResult

        Dim objRetVal As New cDoExportResult

        Dim objKeyboardDef As New EposDatabase.cKeyboardDet
        Dim objKeyboardHead As New EposDatabase.cKeyboardHead
        Dim objKeyboardRec As New EposDatabase.cKeyboardDetRec

        Dim objMenu As New MenusRec
        Dim arrApplyCondiments As New List(Of ApplyCondiment)

        ' Passed to ExtractKeyboard as arrAllPlus, so it gathers every PLU seen on any menu walk:
        ' menu items, items that failed the price check, treat-as-condiment items and items on
        ' trigger-list keyboards. Its contents, keyed and sorted by PLU number, decide which PLUs
        ' are exported.
        Dim arrAddedItems As New SortedList       ''Track items added to menus so don't add them again

        ' Seed for synthetic options list numbers. ExtractKeyboard adds one for each list it
        ' builds, and every menu shares this counter.
        Dim lNextListNo As Long = objKeyboardHead.NextNo("KeyboardNo", "KeyboardType=" & CByte(EposDatabase.cKeyboardHeadRec.eKeyBoardType.KioskScreen))

        ' Only PLU and adjustment keys are read when extracting menu keyboards and condiment
        ' keyboards.
        Dim arrKeyTypes() As Integer = {CustomControl.KeyboardControl.cButton.enumKeyTypes.AutoPluNo _
                                       , CustomControl.KeyboardControl.cButton.enumKeyTypes.AutoAdjustmentNo _
                                       }

        Dim arrPlusMaster As New Dictionary(Of Long, PlusRec)

        Dim objPLU As New EposDatabase.cPlu
        ' Used as a set of keyboard numbers named in any PLU trigger list; only ContainsKey is
        ' consulted, so the value just repeats the key.
        Dim arrCondimentKeyboards As New Dictionary(Of Long, Long)

        Dim rstPlus As New EposDatabase.cPlu
        ' First pass: builds one master per PLU, copying allowZeroPrice from the cached record
        ' when there is one. It also collects the positive numbers in TriggerList01 to
        ' TriggerList10; when t is 3, the column read is TriggerList03.
        If rstPlus.Open("Select * From PLUS Order By PluNo", False) = True Then
            Do Until rstPlus.EOF = True
                If arrPlusMaster.ContainsKey(rstPlus.LongValue("PluNo")) = False Then
                    Dim objNewMaster As New PlusRec With {
                        .pluNo = rstPlus.LongValue("PluNo")
                    }
                    Dim objMain As EposDatabase.cPluRec = objPLU.FindCache(objNewMaster.pluNo)
                    If objMain Is Nothing = False Then
                        objNewMaster.allowZeroPrice = objMain.m_bAllowZeroPriceSale
                    End If
                    arrPlusMaster.Add(rstPlus.LongValue("PluNo"), objNewMaster)
                End If
                For t As Integer = 1 To 10
                    Dim lKBNo As Long = rstPlus.LongValue("TriggerList" & t.ToString.PadLeft(2, "0"c))
                    If lKBNo > 0 Then
                        If arrCondimentKeyboards.ContainsKey(lKBNo) = False Then
                            arrCondimentKeyboards.Add(lKBNo, lKBNo)
                        End If
                    End If
                Next
                rstPlus.MoveNext()
            Loop
        End If
        rstPlus.Close()

        ' Price rows are given to the masters with no master of their own, so every modifier with
        ' a positive factor is eligible. Each master then receives any default price level it
        ' lacks.
        Dim arrDefaultPriceLevels As List(Of Integer) = GetUniqueDefaultPriceLevels()
        Dim objPrices As New EposDatabase.cPluPrices
        If objPrices.Open("Select * From PluPrices Order By PLUNo, PriceLevel", False) = True Then
            Do Until objPrices.EOF = True
                If arrPlusMaster.ContainsKey(objPrices.LongValue("PLUNo")) = True Then
                    Dim objPrice As New EposDatabase.cPluPricesRec
                    objPrice.InitFromDatabase(objPrices)
                    Dim objPriceMaster As PlusRec = arrPlusMaster(objPrices.LongValue("PLUNo"))
                    objPriceMaster.AddPrice(objPrice, Nothing)
                End If
                objPrices.MoveNext()
            Loop
        End If
        objPrices.Close()
        For Each objPriceMaster As PlusRec In arrPlusMaster.Values
            objPriceMaster.AddPriceLevel(arrDefaultPriceLevels, Nothing)
        Next


        ' One menu is built for each distinct starting keyboard found on the ECR records.
        Dim arrUniqueKeyboardNos As List(Of Long) = Me.GetUniqueStartingKeyboards
        For Each l As Long In arrUniqueKeyboardNos
            ' For each head row that is not excluded, the starting keyboard and all its child
            ' keyboards are extracted into the same menu. Each child opens its own head object, so
            ' the outer cursor keeps its place.
            If objKeyboardHead.Find(l, EposDatabase.cKeyboardHeadRec.eKeyBoardType.KioskScreen, True) = True Then
                Dim objMenuRec As New MenuRec With {
                    .menuId = l,
                    .menuName = objKeyboardHead.StringValue("Description")
                }
                Do Until objKeyboardHead.EOF = True
                    If objKeyboardHead.BoolValue("ExcludeFromMenuExport") = False Then
                        ''Find all keyboards these buttons point to

                        Dim arrChildKeyboards As List(Of Long) = Me.GetAllChildKeyboards(l)
                        Me.ExtractKeyboard(objMenuRec, l, objKeyboardHead.StringValue("Description") _
                                           , lNextListNo _
                                           , arrAddedItems _
                                           , arrCondimentKeyboards _
                                           , arrPlusMaster _
                                           , arrKeyTypes _
                                           , arrApplyCondiments)

                        For Each k As Long In arrChildKeyboards
                            Dim objChildHead As New EposDatabase.cKeyboardHead
                            If objChildHead.Find(k, EposDatabase.cKeyboardHeadRec.eKeyBoardType.KioskScreen, True) = True Then
                                Me.ExtractKeyboard(objMenuRec, k, objChildHead.StringValue("Description") _
                                                   , lNextListNo _
                                                   , arrAddedItems _
                                                   , arrCondimentKeyboards _
                                                   , arrPlusMaster _
                                                   , arrKeyTypes _
                                                   , arrApplyCondiments)
                            End If
                            objChildHead.Close()
                        Next

                    End If
                    objKeyboardHead.MoveNext()
                Loop
                ' The menu is added even if no key produced a level.
                objMenu.menus.Add(objMenuRec)
            End If
            objKeyboardHead.Close()
        Next

        ' The PLU list and reference sections are built only when at least one menu exists and at
        ' least one PLU was collected. Otherwise the JSON holds the menus with those sections
        ' unset.
        If objMenu.menus.Count > 0 Then
            If arrAddedItems.Count > 0 Then
                ''Work out all condiment plus's  that are used above but they are condiments only items
                ''so need to add them to the main list
                Dim arrCondimentPlus As New Hashtable
                ' Sorted by PLU number, so the exported PLU list comes out in PLU number order.
                Dim arrMasterPlus As New SortedList(Of Long, PlusRec)
                ' Exported records are built fresh from the cached PLU record rather than reusing
                ' the masters. Their prices therefore start empty and are refilled below, with the
                ' master acting as the modifier filter.
                For Each objPluRec As EposDatabase.cPluRec In arrAddedItems.Values
                    Dim objNewPlu As New PlusRec
                    If arrPlusMaster.ContainsKey(objPluRec.m_lPluNo) = True Then
                        Dim objOldPlu As PlusRec = arrPlusMaster(objPluRec.m_lPluNo)
                        objNewPlu.keyboardDescription = objOldPlu.keyboardDescription
                    End If
                    If String.IsNullOrEmpty(objNewPlu.keyboardDescription) = True Then
                        objNewPlu.keyboardDescription = objPluRec.Description
                    End If
                    objNewPlu.pluNo = objPluRec.m_lPluNo
                    objNewPlu.pluDescription = objPluRec.Description
                    objNewPlu.pluReceiptName = objPluRec.ReceiptDescription
                    objNewPlu.pluPromptGroup = objPluRec.m_lPromptGroup
                    objNewPlu.ageRestriction = objPluRec.m_lAgeLimit
                    objNewPlu.modifier1Prefix = objPluRec.Modifier1Prefix
                    objNewPlu.modifier1Suffix = objPluRec.Modifier1Suffix
                    objNewPlu.isWeightPlu = objPluRec.m_bIsWeightPlu
                    ' A PLU is available only when it is not disabled and StockItemIsAvailable
                    ' also passes.
                    objNewPlu.available = objPluRec.m_bDisabled = False AndAlso Me.StockItemIsAvailable(objPluRec)
                    objNewPlu.allowZeroPrice = objPluRec.m_bAllowZeroPriceSale
                    objNewPlu.printGroupId = objPluRec.m_iPrinterGroup

                    ' The PLU's condiment-list keyboard numbers are copied onto the record and
                    ' gathered in arrCondimentPlus, so those keyboards can be exported as
                    ' condiment lists later. Numbers of zero or less are skipped.
                    If objPluRec.CondimentLists.Count > 0 Then
                        objNewPlu.condiments = New List(Of Integer)
                        For Each objHeadRec As EposDatabase.cKeyboardHeadRec In objPluRec.CondimentLists
                            If objHeadRec.m_KeyboardNo > 0 Then
                                objNewPlu.condiments.Add(objHeadRec.m_KeyboardNo)
                                If arrCondimentPlus.ContainsKey(objHeadRec.m_KeyboardNo) = False Then
                                    arrCondimentPlus.Add(objHeadRec.m_KeyboardNo, objHeadRec.m_KeyboardNo)
                                End If
                            End If
                        Next
                    End If
                    arrMasterPlus.Add(objNewPlu.pluNo, objNewPlu)
                Next

                ' Only PLUs being exported receive variants.
                Dim objPluVariants As New EposDatabase.cPLUVariants
                If objPluVariants.Open("Select * From PLUVariants Order By PLUNo", False) Then
                    Do Until objPluVariants.EOF = True
                        If arrMasterPlus.ContainsKey(objPluVariants.LongValue("PLUNo")) Then
                            Dim objPlusRec As PlusRec = arrMasterPlus(objPluVariants.LongValue("PLUNo"))
                            Dim objVariantRec As New EposDatabase.cPLUVariants.cPLUVariantsRec
                            objVariantRec.InitFromDatabase(objPluVariants)
                            objPlusRec.AddVariant(objVariantRec)
                        End If
                        objPluVariants.MoveNext()
                    Loop
                End If
                objPluVariants.Close()

                ' Second pricing pass. With the old master passed in, HasModifier limits which
                ' modifiers get entries. A PLU without a master gets every modifier with a
                ' positive factor.
                If objPrices.Open("Select * From PluPrices Order By PLUNo, PriceLevel", False) = True Then
                    Do Until objPrices.EOF = True
                        If arrMasterPlus.ContainsKey(objPrices.LongValue("PLUNo")) = True Then
                            Dim objPrice As New EposDatabase.cPluPricesRec
                            objPrice.InitFromDatabase(objPrices)
                            Dim objPriceMaster As PlusRec = arrMasterPlus(objPrices.LongValue("PLUNo"))
                            Dim objOldPlu As PlusRec = Nothing
                            If arrPlusMaster.ContainsKey(objPrices.LongValue("PLUNo")) Then
                                objOldPlu = arrPlusMaster(objPrices.LongValue("PLUNo"))
                            End If
                            objPriceMaster.AddPrice(objPrice, objOldPlu)
                        End If
                        objPrices.MoveNext()
                    Loop
                End If
                objPrices.Close()

                ' Allergen rows are applied per PLU in Offset order. Rows for PLUs that are not
                ' being exported are skipped.
                Dim objAllerGen As New EposDatabase.cPLUAllergens
                If objAllerGen.Open("Select * From PLUAllergens Order By PLU, Offset", False) Then
                    Do Until objAllerGen.EOF = True
                        If arrMasterPlus.ContainsKey(objAllerGen.LongValue("PLU")) Then
                            Dim objPlusRec As PlusRec = arrMasterPlus(objAllerGen.LongValue("PLU"))
                            Dim objAllerGenRec As New EposDatabase.cPLUAllergens.cPluDietReqHead.cPLUAllergensRec
                            objAllerGenRec.InitFromDatabase(objAllerGen)

                            objPlusRec.AddAllergen(objAllerGenRec)

                        End If
                        objAllerGen.MoveNext()
                    Loop
                End If
                objAllerGen.Close()

                ' Dietary suitability rows follow the same pattern as the allergen rows above.
                Dim objDieterySuitability As New EposDatabase.cPLUDietarySuitability
                If objDieterySuitability.Open("Select * From PLUDietarySuitability Order By PLU, Offset", False) Then
                    Do Until objDieterySuitability.EOF = True
                        If arrMasterPlus.ContainsKey(objDieterySuitability.LongValue("PLU")) Then
                            Dim objPlusRec As PlusRec = arrMasterPlus(objDieterySuitability.LongValue("PLU"))
                            Dim objDietaryDataRec As New EposDatabase.cPLUDietarySuitability.cPLUDietarySuitabilityRec
                            objDietaryDataRec.InitFromDatabase(objDieterySuitability)
                            objPlusRec.AddrDietarySuitability(objDietaryDataRec)
                        End If
                        objDieterySuitability.MoveNext()
                    Loop

                End If
                objDieterySuitability.Close()


                ' Gives each synthetic list number to the menu PLUs of the keyboard that produced
                ' it, when those PLUs are being exported.
                If arrApplyCondiments.Count > 0 Then
                    For Each oDummy As ApplyCondiment In arrApplyCondiments
                        For Each objLinkedPLU As EposDatabase.cPluRec In oDummy.arrApplyToPLUS.Values
                            If arrMasterPlus.ContainsKey(objLinkedPLU.m_lPluNo) = True Then
                                Dim objPlusRec As PlusRec = arrMasterPlus(objLinkedPLU.m_lPluNo)
                                objPlusRec.AddDummyCond(oDummy.objDummyList)
                            End If
                        Next
                    Next
                End If

                ' FixPrices runs before AddPriceLevel, so a PLU with no price rows first gets
                ' level 1 and then the default levels. FixPrices does nothing when the price pass
                ' already created levels.
                If arrMasterPlus.Values.Count > 0 Then
                    objMenu.plus = New List(Of PlusRec)
                    For Each objPLUMaster As PlusRec In arrMasterPlus.Values
                        Dim objOldPlu As PlusRec
                        If arrPlusMaster.ContainsKey(objPLUMaster.pluNo) = True Then
                            objOldPlu = arrPlusMaster(objPLUMaster.pluNo)
                        Else
                            objOldPlu = Nothing
                        End If
                        objPLUMaster.FixPrices(objOldPlu)
                        objPLUMaster.AddPriceLevel(arrDefaultPriceLevels, objOldPlu)
                        objMenu.plus.Add(objPLUMaster)
                    Next
                End If


                ' Reference tables keep only rows with a positive Offset.
                Dim objAllerGens As New EposDatabase.cAllergens
                If objAllerGens.Open("Select * From Allergens Order By Offset", True) Then
                    Do Until objAllerGens.EOF = True
                        If objAllerGens.LongValue("Offset") > 0 Then
                            objMenu.AddAllergenData(objAllerGens.LongValue("Offset"), objAllerGens.StringValue("Description"))
                        End If
                        objAllerGens.MoveNext()
                    Loop
                End If
                objAllerGens.Close()

                Dim objDieterySuitabilityRec As New EposDatabase.cDietarySuitability

                If objDieterySuitabilityRec.Open("Select * From DietarySuitability Order By Offset", True) Then
                    Do Until objDieterySuitabilityRec.EOF = True
                        If objDieterySuitabilityRec.LongValue("Offset") > 0 Then
                            objMenu.AddDietarySuitability(objDieterySuitabilityRec.LongValue("Offset"), objDieterySuitabilityRec.StringValue("Description"))
                        End If
                        objDieterySuitabilityRec.MoveNext()
                    Loop
                End If
                objDieterySuitabilityRec.Close()

                ' Only modifiers with a positive factor are listed, matching the factor test used
                ' when price entries are built.
                Dim objModifiers As New EposDatabase.cModifiers
                If objModifiers.Open("Select * From Modifiers Order By ModifierNo", True) Then
                    Do Until objModifiers.EOF = True
                        Dim objModRec As New EposDatabase.cModifiersRec
                        objModRec.InitFromDatabase(objModifiers)
                        If objModRec.Factor > 0 Then
                            objMenu.AddModifier(objModRec)
                        End If
                        objModifiers.MoveNext()
                    Loop
                End If
                objModifiers.Close()

                Dim objPromptGroups As New EposDatabase.cPrompGroupsHead
                Dim objPromptGroupsDetails As New EposDatabase.cPrompGroupsDetail
                If objPromptGroups.Open("Select * From PromptGroupsHead Order By PromptGroupNo", True) Then
                    Do Until objPromptGroups.EOF = True
                        If objPromptGroupsDetails.Open("Select * From PromptGroupsDetail Where PromptGroupNo=" _
                                                       & objPromptGroups.LongValue("PromptGroupNo") _
                                                       & " Order By LineNum", True) Then
                            Do Until objPromptGroupsDetails.EOF = True
                                Dim objDetRec As New EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec
                                objDetRec.initFromDatabase(objPromptGroupsDetails)
                                ' Buttons of PLU-number or PLU-category type are kept only when
                                ' their offset is an exported PLU number, and all other button
                                ' types are kept. A header whose rows are all dropped is never
                                ' created.
                                Dim bValidRec As Boolean = True
                                If objDetRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.PROMPT_PLU_NO Then
                                    bValidRec = arrMasterPlus.ContainsKey(objDetRec.m_lOffset)
                                End If
                                If objDetRec.m_ePromptType = EposDatabase.cPrompGroupsDetail.ePromptType.PROMPT_PLU_CATEGORY Then
                                    bValidRec = arrMasterPlus.ContainsKey(objDetRec.m_lOffset)
                                End If
                                If bValidRec = True Then
                                    objMenu.AddPromptGroup(objPromptGroups.LongValue("PromptGroupNo") _
                                                       , objPromptGroups.StringValue("Description") _
                                                       , objPromptGroups.StringValue("DialogPrompt") _
                                                       , objDetRec)
                                End If
                                objPromptGroupsDetails.MoveNext()
                            Loop
                        End If
                        ' The detail reader is closed after each header, so it can be reopened for
                        ' the next group number.
                        objPromptGroupsDetails.Close()
                        objPromptGroups.MoveNext()
                    Loop
                End If
                objPromptGroups.Close()

                ' Exports the real condiment keyboards used by exported PLUs. It scans the kiosk
                ' keyboard heads returned for keyboard number -1. For each head listed in
                ' arrCondimentPlus, it reads that keyboard's PLU and adjustment keys and keeps
                ' only PLU keys whose PLU is being exported. A keyboard whose keys are all
                ' filtered out never creates a header.
                If arrCondimentPlus.Count > 0 Then
                    If objKeyboardHead.Find(-1, EposDatabase.cKeyboardHeadRec.eKeyBoardType.KioskScreen, True) Then
                        Do Until objKeyboardHead.EOF = True
                            Dim objMenu1 As New EposDatabase.cKeyboardHeadRec
                            If arrCondimentPlus.ContainsKey(objKeyboardHead.IntValue("KeyboardNo")) Then
                                If objKeyboardDef.Find(objKeyboardHead.IntValue("KeyboardNo"), -1, -1, -1, arrKeyTypes, True) = True Then
                                    objMenu1.InitFromDatabase(objKeyboardHead)
                                    Do Until objKeyboardDef.EOF = True
                                        objKeyboardRec.InitFromDatabase(objKeyboardDef)
                                        If objKeyboardRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.AutoPluNo Then
                                            If arrMasterPlus.ContainsKey(objKeyboardRec.m_KeyOffset) Then
                                                objMenu.AddCondiment(objMenu1, objKeyboardRec)
                                            End If
                                        End If
                                        objKeyboardDef.MoveNext()
                                    Loop
                                End If
                                objKeyboardDef.Close()
                            End If
                            objKeyboardHead.MoveNext()
                        Loop
                    End If
                    objKeyboardHead.Close()
                End If
                ' Synthetic lists are added after the real ones, so AddCondiment drops any
                ' synthetic list whose number matches a real list already added.
                If arrApplyCondiments.Count > 0 Then
                    For Each objDummy As ApplyCondiment In arrApplyCondiments
                        objMenu.AddCondiment(objDummy.objDummyList)
                    Next
                End If
            End If

        End If


        ' Removes sales-group sub-levels that never received a PLU, which happens when every item
        ' on them failed the price check. The sub-levels are gathered first and removed after the
        ' loop, because a list cannot change while For Each is walking it.
        For Each objMenuRec As MenuRec In objMenu.menus
            For Each objMenuLevel As MenuLevelRec In objMenuRec.menuLevels
                If objMenuLevel Is Nothing = False Then
                    Dim arr2Delete As New ArrayList
                    For Each objMenuSubLevel In objMenuLevel.menuLevels
                        If objMenuSubLevel Is Nothing = False Then
                            If objMenuSubLevel.plus Is Nothing = True Then
                                ''Just for do levels sub levels
                                ''Only processing like this because both end points should have been updated.
                                arr2Delete.Add(objMenuSubLevel)
                            End If
                        End If
                    Next
                    For Each o As MenuLevelsRec In arr2Delete
                        objMenuLevel.menuLevels.Remove(o)
                    Next
                End If
            Next
        Next

        ' When ToJson returns an empty string, the result is marked as an error and no file is
        ' written or sent.
        objRetVal.m_szJson = EposDatabase.cUtilities.ToJson(Of MenusRec)(objMenu)

        If String.IsNullOrEmpty(objRetVal.m_szJson) = True Then
            objRetVal.m_bError = True
            objRetVal.m_szError = "Failed To Create Json"
        Else
            ' The file is written before any send, so it exists even when sending fails
            ' afterwards.
            EposDatabase.cUtilities.WriteToFile("MenuOutPut.json", objRetVal.m_szJson, False)
        End If

        If objRetVal.m_bError = False Then
            If Me.m_bSendIt = True Then
                Dim objOrderGenieSettings As EposDatabase.cInterfaces.cOrderGenie = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.OrderGenie)
                ' With no URL configured, sending is skipped without an error and m_bSent stays
                ' False.
                If objOrderGenieSettings.URL.Length > 0 Then
                    Dim objRequest As New cOrderGenieRequests(gblOptions.cThisECR, gblOptions.szAppPath, objOrderGenieSettings.URL, objOrderGenieSettings.TimeOut, objOrderGenieSettings.APIKey _
                                                          , EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                    Dim objRes As cOrderGenieRequests.cExportMenuResult = objRequest.ExportMenu(objRetVal.m_szJson)
                    objRequest.Dispose()
                    ' A failed send puts the request's message on the result and logs it, while
                    ' the JSON stays on the result.
                    If objRes.m_bError = True Then
                        objRetVal.m_bError = True
                        objRetVal.m_szError = objRes.m_szError
                        EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.Application, "Send Error: " & objRes.m_szError)
                    Else
                        objRetVal.m_bSent = True
                    End If
                End If
            End If
        End If
        Return objRetVal

    End Function

    ''' <summary>
    ''' Collects the distinct positive default price levels across the ECR records in the cache, in
    ''' the order they are enumerated. When there are none, the list holds just level 1.
    ''' </summary>
    Private Function GetUniqueDefaultPriceLevels() As List(Of Integer)
        Dim objRetVal As New List(Of Integer)

        Dim objIRCc As EposDatabase.cIRCFile = New EposDatabase.cIRCFile()
        Dim objHash As Hashtable = objIRCc.GetAllIRCCache(False)
        If objHash Is Nothing = False Then
            Dim it As IDictionaryEnumerator = objHash.GetEnumerator()
            Do While it.MoveNext()
                Dim objDef As DictionaryEntry = CType(it.Current, DictionaryEntry)
                Dim objECRRec As EposDatabase.cECRRec = DirectCast(objDef.Value, EposDatabase.cECRRec)
                If objECRRec.DefaultPriceLevel > 0 AndAlso objRetVal.Contains(objECRRec.DefaultPriceLevel) = False Then
                    objRetVal.Add(objECRRec.DefaultPriceLevel)
                End If
            Loop
        End If
        If objRetVal.Count = 0 Then
            objRetVal.Add(1)
        End If

        Return objRetVal

    End Function

    ''' <summary>
    ''' Collects the distinct positive default keyboard levels across the ECR records, which serve
    ''' as starting keyboards. When there are none, the list holds just keyboard 1.
    ''' </summary>
    Private Function GetUniqueStartingKeyboards() As List(Of Long)
        Dim objRetVal As New List(Of Long)

        Dim objIRCc As EposDatabase.cIRCFile = New EposDatabase.cIRCFile()
        Dim objHash As Hashtable = objIRCc.GetAllIRCCache(False)
        If objHash Is Nothing = False Then
            Dim it As IDictionaryEnumerator = objHash.GetEnumerator()
            Do While it.MoveNext()
                Dim objDef As DictionaryEntry = CType(it.Current, DictionaryEntry)
                Dim objECRRec As EposDatabase.cECRRec = DirectCast(objDef.Value, EposDatabase.cECRRec)
                If objECRRec.DefaultKeyboardLevel > 0 AndAlso objRetVal.Contains(objECRRec.DefaultKeyboardLevel) = False Then
                    objRetVal.Add(objECRRec.DefaultKeyboardLevel)
                End If
            Loop
        End If
        If objRetVal.Count = 0 Then
            objRetVal.Add(1)
        End If

        Return objRetVal
    End Function

    ''' <summary>
    ''' Collects every keyboard reachable from the given one. The starting number is removed in case
    ''' a cycle led back to it, so it is not extracted twice.
    ''' </summary>
    Private Function GetAllChildKeyboards(ByVal keyboardNo As Long) As List(Of Long)
        Dim objRetVal As New List(Of Long)
        Me.FindChildKeyboards(keyboardNo, objRetVal)
        objRetVal.Remove(keyboardNo)
        Return objRetVal
    End Function

    ''' <summary>
    ''' Works depth-first. Each move-to or call key whose positive target is not in the list yet
    ''' adds that target and recurses; the membership check stops loops on cyclic keyboards. PLU
    ''' keys add the PLU's condiment-list keyboards without recursing into them. Each call opens its
    ''' own cKeyboardDet, so the caller's cursor is not disturbed.
    ''' </summary>
    Private Function FindChildKeyboards(ByVal keyboardNo As Long, ByVal childKeyboards As List(Of Long)) As List(Of Long)
        Dim objKeyboardRec As New EposDatabase.cKeyboardDetRec
        Dim arrKeyTypes() As Integer = {CustomControl.KeyboardControl.cButton.enumKeyTypes.MoveToKeyboardNo _
                                       , CustomControl.KeyboardControl.cButton.enumKeyTypes.CallKeyboardNo _
                                       , CustomControl.KeyboardControl.cButton.enumKeyTypes.AutoPluNo _
                                       }
        Dim objKeyboardDef As New EposDatabase.cKeyboardDet
        If objKeyboardDef.Find(keyboardNo, -1, -1, -1, arrKeyTypes, True) = True Then
            Do Until objKeyboardDef.EOF = True
                objKeyboardRec.InitFromDatabase(objKeyboardDef)
                If objKeyboardRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.MoveToKeyboardNo _
                  Or objKeyboardRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.CallKeyboardNo Then
                    If objKeyboardRec.m_KeyOffset > 0 AndAlso childKeyboards.Contains(objKeyboardRec.m_KeyOffset) = False Then
                        childKeyboards.Add(objKeyboardRec.m_KeyOffset)
                        Me.FindChildKeyboards(objKeyboardRec.m_KeyOffset, childKeyboards)
                    End If
                Else
                    If objKeyboardRec.m_KeyOffset <> 0 Then
                        Dim objPLUItem As EposDatabase.cPluRec = New EposDatabase.cPlu().FindCache(objKeyboardRec.m_KeyOffset)
                        If objPLUItem Is Nothing = False Then
                            If objPLUItem.CondimentLists Is Nothing = False Then
                                For Each objHeader As EposDatabase.cKeyboardHeadRec In objPLUItem.CondimentLists
                                    If childKeyboards.Contains(objHeader.m_KeyboardNo) = False Then
                                        childKeyboards.Add(objHeader.m_KeyboardNo)
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
                objKeyboardDef.MoveNext()
            Loop
        End If
        objKeyboardDef.Close()
        Return childKeyboards
    End Function

    ''' <summary>
    ''' Feeds each PLU and adjustment key of one keyboard to MenuRec.ProcessItem. Afterwards it may
    ''' build a synthetic options list for the keyboard. The arrAllPlus passed in is DoExportProc's
    ''' export-wide collection.
    ''' </summary>
    Private Sub ExtractKeyboard(ByVal objMenu As MenuRec, ByVal keyboardNo As Long _
                                , ByVal keyboardDescription As String _
                                , ByRef lNextListNo As Long _
                                , ByVal arrAllPlus As SortedList _
                                , ByVal arrCondimentKeyboards As Dictionary(Of Long, Long) _
                                , ByVal arrPlusMaster As Dictionary(Of Long, PlusRec) _
                                , ByVal arrKeyTypes() As Integer _
                                , ByVal arrApplyCondiments As List(Of ApplyCondiment))
        Dim objKeyboardDef As New EposDatabase.cKeyboardDet
        Dim objKeyboardRec As New EposDatabase.cKeyboardDetRec
        ' Local to this keyboard, so options lists never mix condiment items from different
        ' keyboards.
        Dim arrTreatAsCondimentPlus As New SortedList          ''Track treat as condiment items - so that can add condiment panel
        Dim arrAddedItems As New SortedList       ''Track items added to menus so don't add them again

        If objKeyboardDef.Find(keyboardNo, -1, -1, -1, arrKeyTypes, True) = True Then
            Do Until objKeyboardDef.EOF = True
                objKeyboardRec.InitFromDatabase(objKeyboardDef)
                objMenu.ProcessItem(objKeyboardRec, arrTreatAsCondimentPlus, arrAddedItems, arrAllPlus, arrCondimentKeyboards, arrPlusMaster)
                objKeyboardDef.MoveNext()
            Loop
        End If
        objKeyboardDef.Close()

        ' A keyboard with both treat-as-condiment items and menu items gets an options list. For a
        ' keyboard described "Burgers" with two such items and five menu items, the list takes the
        ' current counter number, is described "Burgers Options" with min 1 and max 0, and holds
        ' the two items. The five menu items later receive that list number.
        If arrTreatAsCondimentPlus.Count > 0 AndAlso arrAddedItems.Count > 0 Then
            Dim objNewApply As New ApplyCondiment
            objNewApply.objDummyList.keyboardNo = lNextListNo
            objNewApply.objDummyList.minItems = 1
            objNewApply.objDummyList.maxItems = 0
            objNewApply.objDummyList.untilClear = False
            objNewApply.objDummyList.description = keyboardDescription & " Options"
            objNewApply.objDummyList.condPLUs = New List(Of CondPLUsRec)
            For Each objPluRec As CondPLUsRec In arrTreatAsCondimentPlus.Values
                objNewApply.objDummyList.condPLUs.Add(objPluRec)
                ' Registering each item's modifier on its master lets that modifier's price
                ' survive the second pricing pass.
                If arrPlusMaster.ContainsKey(objPluRec.pluNo) = True Then
                    Dim objMasterPlu As PlusRec = arrPlusMaster(objPluRec.pluNo)
                    objMasterPlu.AddModifier(objPluRec.modifier)
                End If
            Next
            ' Each call creates its own arrAddedItems, so the stored list is never shared between
            ' keyboards.
            objNewApply.arrApplyToPLUS = arrAddedItems
            arrApplyCondiments.Add(objNewApply)
            lNextListNo += 1
        End If

    End Sub

End Class
