Namespace FunctionFlags

    ''' <summary>
    ''' The options of a function key, read from its function record (cFunctionsRec): its flag mask
    ''' (Flags1, named by the kind's Flags enum) and the values of its two drop-downs, two numbers
    ''' and two texts. Each kind names which of its fields each value fills, with a caption for the
    ''' function setup screen, which it lays out: captions, choices and defaults.
    ''' </summary>
    Partial Public Class cBaseFunctionFlags

        Public Enum eSlot
            eDropDown1
            eDropDown2
            eDoubleValue1
            eDoubleValue2
            eStringValue1
            eStringValue2
        End Enum

        Private Class cSlotMap
            Public m_eSlot As eSlot
            Public m_szField As String
            Public m_szCaption As String
            Public m_objChoices As Type
        End Class

        Private ReadOnly m_objRec As cFunctionsRec
        Private ReadOnly m_arrMaps As New List(Of cSlotMap)
        Private ReadOnly m_arrCombos(1) As CustomControl.ComboBoxEx
        Protected m_lFlag1 As Long

        Public Sub New()
        End Sub

        Public Sub New(ByVal objRec As cFunctionsRec)
            m_objRec = objRec
            If objRec IsNot Nothing Then m_lFlag1 = objRec.m_lFlag1
        End Sub

        ''' <summary>Whether the flag (a value of the kind's Flags enum, a bit mask) is set for the function.</summary>
        Public Function GetFlag(ByVal lFlag As Long) As Boolean
            Return (m_lFlag1 And lFlag) <> 0
        End Function

        ''' <summary>
        ''' Names the field a value of the record fills, with its caption; a drop-down lists the
        ''' field's enum (or objChoices), Yes/No for a Boolean, else numbers 0 to 99. The field takes
        ''' the record's value at once.
        ''' </summary>
        Protected Sub Map(ByVal eWhere As eSlot, ByVal szField As String, ByVal szCaption As String, Optional ByVal objChoices As Type = Nothing)
            Dim objField As Reflection.FieldInfo = Me.GetType().GetField(szField)
            If objChoices Is Nothing AndAlso objField.FieldType.IsEnum Then objChoices = objField.FieldType
            m_arrMaps.Add(New cSlotMap With {.m_eSlot = eWhere, .m_szField = szField, .m_szCaption = szCaption, .m_objChoices = objChoices})
            If m_objRec Is Nothing Then Return
            Dim objValue As Object = Nothing
            Select Case eWhere
                Case eSlot.eDropDown1 : objValue = m_objRec.m_lDropDownVal1
                Case eSlot.eDropDown2 : objValue = m_objRec.m_lDropDownVal2
                Case eSlot.eDoubleValue1 : objValue = m_objRec.m_dDoubleVal1
                Case eSlot.eDoubleValue2 : objValue = m_objRec.m_dDoubleVal2
                Case eSlot.eStringValue1 : objValue = m_objRec.m_szStringVal1
                Case eSlot.eStringValue2 : objValue = m_objRec.m_szStringVal2
            End Select
            If objField.FieldType.IsEnum Then
                objField.SetValue(Me, [Enum].ToObject(objField.FieldType, CLng(objValue)))
            ElseIf objField.FieldType Is GetType(Boolean) Then
                objField.SetValue(Me, CDbl(objValue) <> 0)
            Else
                objField.SetValue(Me, Convert.ChangeType(objValue, objField.FieldType, Globalization.CultureInfo.InvariantCulture))
            End If
        End Sub

        Private Function FindMap(ByVal eWhere As eSlot) As cSlotMap
            Return m_arrMaps.Find(Function(m) m.m_eSlot = eWhere)
        End Function

        Private Sub ShowSlot(ByVal eWhere As eSlot, ByVal objLabel As Label, ByVal objControl As Control)
            Dim objMap As cSlotMap = FindMap(eWhere)
            objLabel.Visible = objMap IsNot Nothing
            objControl.Visible = objMap IsNot Nothing
            If objMap IsNot Nothing Then objLabel.Text = cUsrTxt.Txt(objMap.m_szCaption)
        End Sub

        Private Sub InitCombo(ByVal eWhere As eSlot, ByVal objLabel As Label, ByVal objCombo As CustomControl.ComboBoxEx)
            ShowSlot(eWhere, objLabel, objCombo)
            m_arrCombos(CInt(eWhere)) = objCombo
            Dim objMap As cSlotMap = FindMap(eWhere)
            If objMap Is Nothing Then Return
            objCombo.Items.Clear()
            If objMap.m_objChoices IsNot Nothing Then
                cUtilities.InitEnumCombo(objCombo, objMap.m_objChoices)
            ElseIf Me.GetType().GetField(objMap.m_szField).FieldType Is GetType(Boolean) Then
                objCombo.Items.Add(New CustomControl.ComboBoxExItem(cUsrTxt.Txt("No"), 0))
                objCombo.Items.Add(New CustomControl.ComboBoxExItem(cUsrTxt.Txt("Yes"), 1))
            Else
                For i As Integer = 0 To 99
                    objCombo.Items.Add(New CustomControl.ComboBoxExItem(CStr(i), i))
                Next
            End If
        End Sub

        Public Sub InitCombo1(ByVal objLabel As Label, ByVal objCombo As CustomControl.ComboBoxEx)
            InitCombo(eSlot.eDropDown1, objLabel, objCombo)
        End Sub

        Public Sub InitCombo2(ByVal objLabel As Label, ByVal objCombo As CustomControl.ComboBoxEx)
            InitCombo(eSlot.eDropDown2, objLabel, objCombo)
        End Sub

        Public Sub InitDoubleValue1(ByVal objLabel As Label, ByVal objInput As Control)
            ShowSlot(eSlot.eDoubleValue1, objLabel, objInput)
        End Sub

        Public Sub InitDoubleValue2(ByVal objLabel As Label, ByVal objInput As Control)
            ShowSlot(eSlot.eDoubleValue2, objLabel, objInput)
        End Sub

        Public Sub InitStringValue1(ByVal objLabel As Label, ByVal objInput As Control)
            ShowSlot(eSlot.eStringValue1, objLabel, objInput)
        End Sub

        Public Sub InitStringValue2(ByVal objLabel As Label, ByVal objInput As Control)
            ShowSlot(eSlot.eStringValue2, objLabel, objInput)
        End Sub

        ''' <summary>
        ''' Names the kind's flags (its Flags enum: bit masks, or bit numbers where the enum is not marked
        ''' Flags) in the flags control, which shows only when there are some.
        ''' </summary>
        Public Sub InitFlags1(ByVal objFlags As CustomControl.FlagsControl)
            Dim objEnum As Type = Me.GetType().GetNestedType("Flags")
            objFlags.Visible = objEnum IsNot Nothing
            If objEnum Is Nothing Then Return
            objFlags.ClearFlagDescriptions()
            For Each objValue As Object In [Enum].GetValues(objEnum)
                Dim lBit As Long = CLng(objValue)
                If lBit > 0 AndAlso Not objEnum.IsDefined(GetType(FlagsAttribute), False) Then
                    objFlags.SetFlagText(CInt(lBit), cUsrTxt.Txt([Enum].GetName(objEnum, objValue)))
                ElseIf lBit > 0 Then
                    objFlags.SetFlagText(CInt(Math.Log(lBit, 2)) + 1, cUsrTxt.Txt([Enum].GetName(objEnum, objValue)))
                End If
            Next
        End Sub

        ''' <summary>Selects the function record's choices in the drop-downs laid out by InitCombo1 and InitCombo2.</summary>
        Public Sub InitSetupScreen(ByVal objRec As cFunctionsRec)
            If objRec Is Nothing Then Return
            If m_arrCombos(0) IsNot Nothing AndAlso FindMap(eSlot.eDropDown1) IsNot Nothing Then m_arrCombos(0).SelectedItemData = objRec.m_lDropDownVal1
            If m_arrCombos(1) IsNot Nothing AndAlso FindMap(eSlot.eDropDown2) IsNot Nothing Then m_arrCombos(1).SelectedItemData = objRec.m_lDropDownVal2
        End Sub

        ''' <summary>A new function of this kind starts with the first choice of each drop-down and no flags.</summary>
        Public Sub SetDefaults(ByVal objCombo1 As CustomControl.ComboBoxEx, ByVal objCombo2 As CustomControl.ComboBoxEx, ByVal objDouble1 As Control, ByVal objString1 As Control, ByVal objString2 As Control, ByVal objFlags As CustomControl.FlagsControl, ByVal objDouble2 As Control)
            If FindMap(eSlot.eDropDown1) IsNot Nothing Then objCombo1.SelectFirstItem()
            If FindMap(eSlot.eDropDown2) IsNot Nothing Then objCombo2.SelectFirstItem()
            objFlags.Flag = 0
        End Sub

        ''' <summary>A choice made in drop-down iCombo (1 or 2) on the setup screen takes effect in its field.</summary>
        Public Sub ComboChanged(ByVal sender As Object, ByVal iCombo As Integer)
            Dim objMap As cSlotMap = FindMap(If(iCombo = 2, eSlot.eDropDown2, eSlot.eDropDown1))
            Dim objCombo As CustomControl.ComboBoxEx = TryCast(sender, CustomControl.ComboBoxEx)
            If objMap Is Nothing OrElse objCombo Is Nothing OrElse objCombo.SelectedItemData Is Nothing Then Return
            Dim objField As Reflection.FieldInfo = Me.GetType().GetField(objMap.m_szField)
            Dim lValue As Long = cUtilities.ObjectToLong(objCombo.SelectedItemData)
            If objField.FieldType.IsEnum Then
                objField.SetValue(Me, [Enum].ToObject(objField.FieldType, lValue))
            ElseIf objField.FieldType Is GetType(Boolean) Then
                objField.SetValue(Me, lValue <> 0)
            Else
                objField.SetValue(Me, Convert.ChangeType(lValue, objField.FieldType))
            End If
        End Sub

        ''' <summary>Lists the drawers a function can open (ItemData: the DrawerFlags value).</summary>
        Public Shared Sub InitDrawerCombo(ByVal objCombo As CustomControl.ComboBoxEx)
            cUtilities.InitEnumCombo(objCombo, GetType(DrawerFlags))
        End Sub

        ''' <summary>Lists the drawer choices for a clerk (ItemData: the ClerkDrawerFlags value).</summary>
        Public Shared Sub InitClerkDrawerCombo(ByVal objCombo As CustomControl.ComboBoxEx)
            cUtilities.InitEnumCombo(objCombo, GetType(ClerkDrawerFlags))
        End Sub

    End Class

End Namespace
