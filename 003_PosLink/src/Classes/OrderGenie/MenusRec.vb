' A top-level container for exported menu data: the menus, plus shared lists of modifiers, dietary
' suitability, allergens, prompt groups, PLUs and condiments. Each Add method creates its list on
' first use, so a list that nothing is added to stays Nothing. Condiments and prompt groups are
' merged by number, with header fields taken from the first call. Modifier, dietary and allergen
' entries are appended without duplicate checks.
Namespace Classes.OrderGenie
Public Class MenusRec
    Public Property modifiers As List(Of ModifiersRec)
    Public Property dietarySuitabilityData As List(Of DietarySuitabilityDataRec)
    Public Property allergenData As List(Of AllergenDataRec)
    Public Property pluPromptGroups As List(Of PluPromptGroupsRec)
    Public Property plus As List(Of PlusRec)
    Public Property condiments As List(Of CondimentsRec)
    Public Property menus As List(Of MenuRec) = New List(Of MenuRec)

    Public Sub AddCondiment(objRec As CondimentsRec)
        If Me.condiments Is Nothing Then Me.condiments = New List(Of CondimentsRec)
        ' A record whose keyboard number is already present is dropped rather than merged, so the
        ' first record added for a keyboard wins.
        If Me.condiments.Find(Function(p) p.keyboardNo = objRec.keyboardNo) Is Nothing Then Me.condiments.Add(objRec)
    End Sub
    Public Sub AddCondiment(objKeyHead As EposDatabase.cKeyboardHeadRec, objKeyDet As EposDatabase.cKeyboardDetRec)
        If Me.condiments Is Nothing Then Me.condiments = New List(Of CondimentsRec)
        ' Header fields come from the first call for a keyboard; later calls only add their detail
        ' line through AddDetail.
        Dim objext As CondimentsRec = Me.condiments.Find(Function(p) p.keyboardNo = objKeyHead.m_KeyboardNo)
        If objext Is Nothing Then
            objext = New CondimentsRec
            objext.keyboardNo = objKeyHead.m_KeyboardNo
            objext.description = objKeyHead.Description
            objext.kioskText = objKeyHead.KioskText
            objext.minItems = objKeyHead.m_MinItems
            objext.maxItems = objKeyHead.m_MaxItems
            objext.untilClear = objKeyHead.m_UntilClear
            Me.condiments.Add(objext)
        End If

        objext.AddDetail(objKeyDet)
    End Sub

    Public Sub AddModifier(objModRec As EposDatabase.cModifiersRec)
        If Me.modifiers Is Nothing Then Me.modifiers = New List(Of ModifiersRec)

        ' There is no lookup by modifier number, so passing the same modifier twice gives two
        ' entries.
        Dim objext As New ModifiersRec
        objext.modifierNo = objModRec.ModifierNo
        objext.modifierName = objModRec.Description
        objext.modifierFactor = objModRec.Factor
        objext.itemPrefix = objModRec.ItemPrefix
        objext.itemSuffix = objModRec.ItemSuffix
        Me.modifiers.Add(objext)
    End Sub

    Public Sub AddPromptGroup(lPromptGroupNo As Long, szDesc As String, szPrompt As String, objRec As EposDatabase.cPrompGroupsDetail.cPrompGroupsDetailRec)
        If Me.pluPromptGroups Is Nothing Then Me.pluPromptGroups = New List(Of PluPromptGroupsRec)
        ' Prompt groups are keyed by number, so a later call for an existing group ignores its
        ' description and prompt, while every detail still becomes another button.
        Dim objExtended As PluPromptGroupsRec = Me.pluPromptGroups.Find(Function(p) p.promptGroupNo = lPromptGroupNo)
        If objExtended Is Nothing Then
            objExtended = New PluPromptGroupsRec
            objExtended.promptGroupNo = lPromptGroupNo
            objExtended.promptGroupDescription = szDesc
            objExtended.prompt = szPrompt
            Me.pluPromptGroups.Add(objExtended)
        End If

        objExtended.AddDetail(objRec)
    End Sub

    ''' <summary>
    ''' Dietary and allergen entries are appended as given, and a repeated offset is not filtered
    ''' out.
    ''' </summary>
    Public Sub AddDietarySuitability(lOffset As Long, szDescription As String)
        If Me.dietarySuitabilityData Is Nothing Then Me.dietarySuitabilityData = New List(Of DietarySuitabilityDataRec)
        Dim objNew As New DietarySuitabilityDataRec
        objNew.dietarySuitabilityNo = lOffset
        objNew.dietarySuitabilityName = szDescription
        Me.dietarySuitabilityData.Add(objNew)
    End Sub

    Public Sub AddAllergenData(lOffset As Long, szDescription As String)
        If Me.allergenData Is Nothing Then Me.allergenData = New List(Of AllergenDataRec)
        Dim objNew As New AllergenDataRec
        objNew.allergenNo = lOffset
        objNew.allergenName = szDescription
        Me.allergenData.Add(objNew)
    End Sub
End Class
End Namespace
