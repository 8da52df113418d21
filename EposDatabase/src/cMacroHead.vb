''' <summary>The macros (number and description); their lines, keys pressed in turn, are in cMacroDet.</summary>
Public Class cMacroHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("MacroHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMacros, .Description = "Macros", .SetupForm = "frmMacros", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "MacroNo"
    End Sub

    ''' <summary>Reads each macro in number order and hands it to addItem with its number and description.</summary>
    Private Sub ForEachMacro(ByVal addItem As Action(Of Long, String))
        Dim objRs As New cMacroHead
        objRs.OrderBy = "MacroNo"
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                addItem(objRs.LongValue("MacroNo"), objRs.StringValue("Description"))
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
    End Sub

    ''' <summary>Lists the macros (number, description) in a ListView or ListBoxEx.</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        ForEachMacro(Sub(lNo, szText) AddListItem(objList, lNo, szText))
    End Sub

    ''' <summary>Lists the macros a macro line can run.</summary>
    Public Sub InitSpecialFunctionsCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        ForEachMacro(Sub(lNo, szText) AddComboItem(objCombo.Items, szText, lNo))
    End Sub

    ''' <summary>Lists the kinds of line a macro can hold (ItemData the kind; the macro presses the key that runs an item of its list).</summary>
    Public Sub InitMacroCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        For Each eType As CustomControl.KeyboardControl.cButton.enumKeyTypes In New CustomControl.KeyboardControl.cButton.enumKeyTypes() {
                CustomControl.KeyboardControl.cButton.enumKeyTypes.eOperation, CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunctionKey,
                CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey, CustomControl.KeyboardControl.cButton.enumKeyTypes.eMedia,
                CustomControl.KeyboardControl.cButton.enumKeyTypes.eMacro}
            AddComboItem(objCombo.Items, EnumText(eType), CInt(eType))
        Next
        AddEnumItems(objCombo.Items, GetType(CustomControl.KeyboardControl.cButton.enumExtendedKeyTypes))
    End Sub

End Class
