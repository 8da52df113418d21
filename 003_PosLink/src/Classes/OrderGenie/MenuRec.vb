' Builds one exported menu from keyboard key records. Each call to ProcessItem takes a single key
' and sorts it into a menu level, a condiment PLU list, a modifier on a master PLU record, or an
' adjustment. PLU keys pass through cached PLU, sales group and major group lookups, and only PLUs
' that are not flagged HideOnOrderGenie, have a sales group and resolve to a major group go
' further. The caller owns the sorted lists and dictionaries passed in, so state builds up across
' keys. menuLevels and adjustments grow here and are found again by number, so repeated keys merge
' into one entry.
Imports EposDatabase
Imports CustomControl.KeyboardControl.cButton

Namespace Classes.OrderGenie
Public Class MenuRec
    Public Property menuId As Long
    Public Property menuName As String
    Public Property menuLevels As List(Of MenuLevelRec) = New List(Of MenuLevelRec)
    Public Property adjustments As List(Of AdjustmentsRec)
    Public Property keyboards As List(Of KeyboardRec)

    ''' <summary>
    ''' Record set helpers used here only for their FindCache lookups by number.
    ''' </summary>
    Private ReadOnly m_rstAdjustments As New cAdjustments
    Private ReadOnly m_rstPlus As New cPlu
    Private ReadOnly m_rstSalesGroups As New cSalesGroups
    Private ReadOnly m_rstMajorGroups As New cMajorGroups

    Public Sub ProcessItem(objDetRec As cKeyboardDetRec, ByRef arrTreatAsCondimentPlus As SortedList, ByRef arrAddedItems As SortedList, ByRef arrAllPlus As SortedList, arrCondimentKeyboards As Dictionary(Of Int64, Int64), arrPlusMaster As Dictionary(Of Int64, PlusRec),
                             accessedThroughKeyboardChange As Boolean)
        ' Keys with an offset of zero or less point at nothing and are ignored, as are key types
        ' other than Plu and Adjustment.
        If objDetRec.m_KeyOffset > 0 Then
            Select Case objDetRec.m_KeyType
                Case enumKeyTypes.Plu

                    ' When the key shows its own text instead of the item description, that text
                    ' becomes the master record's keyboard description; this runs before the
                    ' hidden and group checks, so PLUs filtered out below still get it.
                    If objDetRec.m_UseItemDescription = False AndAlso arrPlusMaster.ContainsKey(objDetRec.m_KeyOffset) Then
                        arrPlusMaster(objDetRec.m_KeyOffset).keyboardDescription = objDetRec.KeyText
                    End If

                    Dim objPlu As cPluRec = Me.m_rstPlus.FindCache(objDetRec.m_KeyOffset)

                    If objPlu Is Nothing = False AndAlso objPlu.HideOnOrderGenie = False AndAlso objPlu.m_iSalesGroup > 0 Then

                        Dim objSalesGroup As cSalesGroupRec = Me.m_rstSalesGroups.FindCache(objPlu.m_iSalesGroup)
                        If objSalesGroup Is Nothing = False AndAlso objSalesGroup.m_iMajorGroup > 0 Then
                            Dim objMajorGroup As cMajorGroupRec = Me.m_rstMajorGroups.FindCache(objSalesGroup.m_iMajorGroup)

                            If objMajorGroup Is Nothing = False Then
                                If objPlu.TreatAsCondiment = True Then
                                    ' Condiment PLUs are recorded once per PLU number, so a later
                                    ' key for the same PLU keeps the first key's description and
                                    ' modifier.
                                    If arrTreatAsCondimentPlus.ContainsKey(objPlu.m_lPluNo) = False Then
                                        Dim rec1 As New CondPLUsRec
                                        rec1.pluNo = objPlu.m_lPluNo

                                        If objDetRec.m_UseItemDescription = True Then
                                            rec1.pluDescription = objPlu.Description
                                        Else
                                            rec1.pluDescription = objDetRec.KeyText
                                        End If

                                        ' Modifiers of 1 or less are stored as 1, so 3 stays 3
                                        ' while 0 becomes 1.
                                        If objDetRec.m_iModifier > 1 Then
                                            rec1.modifier = objDetRec.m_iModifier
                                        Else
                                            rec1.modifier = 1
                                        End If

                                        arrTreatAsCondimentPlus.Add(objPlu.m_lPluNo, rec1)

                                        If arrAllPlus.ContainsKey(objPlu.m_lPluNo) = False Then arrAllPlus.Add(objPlu.m_lPluNo, objPlu)
                                    End If
                                Else
                                    ' A key counts as top level when its keyboard is not in the
                                    ' condiment keyboard map. For example, if keyboard 12 is in
                                    ' the map, keys on keyboard 12 take the Else branch unless
                                    ' accessedThroughKeyboardChange is True.
                                    If arrCondimentKeyboards.ContainsKey(objDetRec.m_KeyboardNo) = False Or accessedThroughKeyboardChange = True Then
                                        ' top level keyboard
                                        If Me.menuLevels Is Nothing Then Me.menuLevels = New List(Of MenuLevelRec)
                                        ' Levels are keyed by major group number, so PLUs whose
                                        ' sales groups share a major group land in one level, and
                                        ' the sequence reuses that number to order the levels.
                                        Dim objMenuLevel As MenuLevelRec = Me.menuLevels.Find(Function(p) p.menuLevelNo = objSalesGroup.m_iMajorGroup)

                                        If objMenuLevel Is Nothing Then
                                            objMenuLevel = New MenuLevelRec
                                            objMenuLevel.menuLevelNo = objMajorGroup.m_iMajorGroup
                                            objMenuLevel.menuLevelName = objMajorGroup.Description
                                            objMenuLevel.menuLevelSequence = objMajorGroup.m_iMajorGroup

                                            Me.menuLevels.Add(objMenuLevel)
                                        End If

                                        ' Placement within the level is passed to
                                        ' MenuLevelRec.ProcessItem, along with the shared
                                        ' added-item, all-PLU and master lists.
                                        objMenuLevel.ProcessItem(objSalesGroup, objPlu, arrAddedItems, arrAllPlus, arrPlusMaster)
                                    Else
                                        ' Keys on condiment keyboards add no menu entry; they only
                                        ' register the PLU and record the key's raw modifier on
                                        ' its master record, so here 0 is not raised to 1.
                                        If arrAllPlus.ContainsKey(objPlu.m_lPluNo) = False Then arrAllPlus.Add(objPlu.m_lPluNo, objPlu)

                                        If arrPlusMaster.ContainsKey(objPlu.m_lPluNo) Then
                                            arrPlusMaster(objPlu.m_lPluNo).AddModifier(objDetRec.m_iModifier)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                ' Adjustment keys need no group lookup; one AdjustmentsRec is kept per adjustment
                ' number, and its name and service charge flag come from the first key found.
                Case enumKeyTypes.Adjustment
                    Dim objAdjustment As cAdjustmentsItem = Me.m_rstAdjustments.FindCache(objDetRec.m_KeyOffset)

                    If objAdjustment Is Nothing = False Then
                        If Me.adjustments Is Nothing Then Me.adjustments = New List(Of AdjustmentsRec)
                        Dim objAdjRec As AdjustmentsRec = Me.adjustments.Find(Function(p) p.adjustmentNo = objDetRec.m_KeyOffset)

                        If objAdjRec Is Nothing Then
                            objAdjRec = New AdjustmentsRec
                            objAdjRec.adjustmentNo = objDetRec.m_KeyOffset
                            objAdjRec.adjustmentName = objAdjustment.Description(False)
                            objAdjRec.isServiceCharge = objAdjustment.m_bServiceCharge
                            Me.adjustments.Add(objAdjRec)
                        End If

                        ' Security groups from every security-enabled key for this adjustment
                        ' merge into one allowed list.
                        If objDetRec.m_SecurityEnabled = True Then
                            objAdjRec.AddClerkSecurity(objDetRec.m_SecurityGroups)
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The list stays Nothing until the first keyboard is added; there is no duplicate check, so
    ''' adding the same keyboard twice lists it twice.
    ''' </summary>
    Public Sub AddKeyboard(objRec As KeyboardRec)
        If Me.keyboards Is Nothing Then Me.keyboards = New List(Of KeyboardRec)
        Me.keyboards.Add(objRec)
    End Sub

End Class

End Namespace
