''' <summary>
''' A settings record kept in one row of a settings table (Interfaces, GlobalSettings): ten texts
''' (StringVal1..10), fifteen numbers (Combo1..15), two colours (ColourVal1..2) and a flag mask
''' (Flags1), the row found by its key column. A kind of record names the settings it keeps in
''' those slots and lays them out on its settings screen: a text in the input box of its slot, a
''' number or a choice in the combo of its slot, a colour in the colour picker of its slot, its flags
''' in the flags control. The rows are read whole and picked in memory, so no value enters the SQL.
''' </summary>
Public MustInherit Class cSettingsRec

    Public Enum eFieldKind
        eText
        ePassword
        eNumber
        eChoice
        eYesNo
        eColour
    End Enum

    ''' <summary>One setting on the settings screen: its number, caption, kind and slot, and the control showing it.</summary>
    Public Class cFieldDef
        Public m_iFieldNo As Integer
        Public m_szCaption As String
        Public m_eKind As eFieldKind
        Public m_iSlot As Integer
        Public m_objChoices As Type
        Public m_objControl As Object
        Public m_objLabel As Label
    End Class

    Private ReadOnly m_szTable As String
    Private ReadOnly m_szKeyColumn As String
    Private ReadOnly m_iKey As Integer
    Private ReadOnly m_arrStrings(10) As String
    Private ReadOnly m_arrNumbers(15) As Long
    Private ReadOnly m_arrColours(2) As Integer
    Private m_lFlags As Long
    Private m_objFlagsEnum As Type
    Private ReadOnly m_arrFields As New List(Of cFieldDef)
    Private ReadOnly m_arrControls As New List(Of KeyValuePair(Of Label, Control))

    Protected Sub New(ByVal szTable As String, ByVal szKeyColumn As String, ByVal iKey As Integer)
        m_szTable = szTable
        m_szKeyColumn = szKeyColumn
        m_iKey = iKey
        For i As Integer = 0 To 10
            m_arrStrings(i) = String.Empty
        Next
    End Sub

    Private Sub AddField(ByVal iFieldNo As Integer, ByVal eKind As eFieldKind, ByVal szCaption As String, ByVal iSlot As Integer, Optional ByVal objChoices As Type = Nothing)
        m_arrFields.Add(New cFieldDef With {.m_iFieldNo = iFieldNo, .m_eKind = eKind, .m_szCaption = szCaption, .m_iSlot = iSlot, .m_objChoices = objChoices})
    End Sub

    ''' <summary>A text setting kept in input box and column StringVal iSlot.</summary>
    Protected Sub AddText(ByVal iFieldNo As Integer, ByVal szCaption As String, ByVal iSlot As Integer, Optional ByVal bPassword As Boolean = False)
        AddField(iFieldNo, If(bPassword, eFieldKind.ePassword, eFieldKind.eText), szCaption, iSlot)
    End Sub

    ''' <summary>A number setting kept in combo and column Combo iSlot (typed into the combo).</summary>
    Protected Sub AddNumber(ByVal iFieldNo As Integer, ByVal szCaption As String, ByVal iSlot As Integer)
        AddField(iFieldNo, eFieldKind.eNumber, szCaption, iSlot)
    End Sub

    ''' <summary>A setting chosen from the enum's values, kept in combo and column Combo iSlot.</summary>
    Protected Sub AddChoice(ByVal iFieldNo As Integer, ByVal szCaption As String, ByVal iSlot As Integer, ByVal objEnum As Type)
        AddField(iFieldNo, eFieldKind.eChoice, szCaption, iSlot, objEnum)
    End Sub

    Protected Sub AddYesNo(ByVal iFieldNo As Integer, ByVal szCaption As String, ByVal iSlot As Integer)
        AddField(iFieldNo, eFieldKind.eYesNo, szCaption, iSlot)
    End Sub

    ''' <summary>A colour setting kept in colour picker and column ColourVal iSlot.</summary>
    Protected Sub AddColour(ByVal iFieldNo As Integer, ByVal szCaption As String, ByVal iSlot As Integer)
        AddField(iFieldNo, eFieldKind.eColour, szCaption, iSlot)
    End Sub

    ''' <summary>The enum whose values (bit masks) name the bits of the flags control and column Flags1.</summary>
    Protected Sub SetFlags(ByVal objEnum As Type)
        m_objFlagsEnum = objEnum
    End Sub

    Protected Property Text(ByVal iSlot As Integer) As String
        Get
            Return m_arrStrings(iSlot)
        End Get
        Set(ByVal value As String)
            m_arrStrings(iSlot) = cUtilities.StringtoString(value)
        End Set
    End Property

    Protected Property Number(ByVal iSlot As Integer) As Long
        Get
            Return m_arrNumbers(iSlot)
        End Get
        Set(ByVal value As Long)
            m_arrNumbers(iSlot) = value
        End Set
    End Property

    Protected ReadOnly Property Colour(ByVal iSlot As Integer) As Color
        Get
            Return Color.FromArgb(m_arrColours(iSlot))
        End Get
    End Property

    ''' <summary>Whether the flag (a Flags enum value, a bit mask) is set.</summary>
    Protected Function FlagSet(ByVal lFlag As Long) As Boolean
        Return (m_lFlags And lFlag) <> 0
    End Function

    Public Function GetFieldDef(ByVal iFieldNo As Integer) As cFieldDef
        Return m_arrFields.Find(Function(f) f.m_iFieldNo = iFieldNo)
    End Function

    ''' <summary>The table opened on the record's row (True), or on all its rows past the last (False).</summary>
    Private Function OpenRow(ByVal objRst As cRecordset, ByVal bReadOnly As Boolean) As Boolean
        If objRst.Open("SELECT * FROM " & m_szTable, bReadOnly) Then
            While Not objRst.EOF
                If objRst.IntValue(m_szKeyColumn) = m_iKey Then Return True
                objRst.MoveNext()
            End While
        End If
        Return False
    End Function

    ''' <summary>Reads the record's row; with no row the settings stay empty.</summary>
    Friend Sub Load()
        Dim objRst As New cRecordset
        If OpenRow(objRst, True) Then
            For i As Integer = 1 To 10
                m_arrStrings(i) = objRst.StringValue("StringVal" & i)
            Next
            For i As Integer = 1 To 15
                m_arrNumbers(i) = objRst.LongValue("Combo" & i)
            Next
            For i As Integer = 1 To 2
                m_arrColours(i) = objRst.IntValue("ColourVal" & i)
            Next
            m_lFlags = objRst.LongValue("Flags1")
        End If
        objRst.Close()
    End Sub

    ''' <summary>Registers a control of the settings screen with its caption label (Nothing where it has none).</summary>
    Public Sub AddControl(ByVal objLabel As Label, ByVal objControl As Control)
        m_arrControls.Add(New KeyValuePair(Of Label, Control)(objLabel, objControl))
    End Sub

    Private Shared Function IsText(ByVal objField As cFieldDef) As Boolean
        Return objField.m_eKind = eFieldKind.eText OrElse objField.m_eKind = eFieldKind.ePassword
    End Function

    ''' <summary>
    ''' Lays the settings out on the registered controls: each setting on the input box, combo or
    ''' colour picker of its slot, with its caption; controls no setting uses are hidden.
    ''' </summary>
    Protected Function ShowOnForm() As Boolean
        Dim iText As Integer = 0
        Dim iCombo As Integer = 0
        Dim iColour As Integer = 0
        For Each objPair As KeyValuePair(Of Label, Control) In m_arrControls
            Dim objField As cFieldDef = Nothing
            If TypeOf objPair.Value Is CustomControl.InputBox Then
                iText += 1
                objField = m_arrFields.Find(Function(f) f.m_iSlot = iText AndAlso IsText(f))
            ElseIf TypeOf objPair.Value Is CustomControl.ComboBoxEx Then
                iCombo += 1
                objField = m_arrFields.Find(Function(f) f.m_iSlot = iCombo AndAlso Not IsText(f) AndAlso f.m_eKind <> eFieldKind.eColour)
            ElseIf TypeOf objPair.Value Is CustomControl.ColorPicker Then
                iColour += 1
                objField = m_arrFields.Find(Function(f) f.m_iSlot = iColour AndAlso f.m_eKind = eFieldKind.eColour)
            ElseIf TypeOf objPair.Value Is CustomControl.FlagsControl Then
                Dim objFlags As CustomControl.FlagsControl = CType(objPair.Value, CustomControl.FlagsControl)
                objFlags.Visible = m_objFlagsEnum IsNot Nothing
                If m_objFlagsEnum IsNot Nothing Then
                    objFlags.ClearFlagDescriptions()
                    For Each objValue As Object In [Enum].GetValues(m_objFlagsEnum)
                        Dim lBit As Long = CLng(objValue)
                        If lBit > 0 Then objFlags.SetFlagText(CInt(Math.Log(lBit, 2)) + 1, cUsrTxt.Txt([Enum].GetName(m_objFlagsEnum, objValue)))
                    Next
                    objFlags.Flag = m_lFlags
                End If
                Continue For
            Else
                Continue For
            End If
            objPair.Value.Visible = objField IsNot Nothing
            If objPair.Key IsNot Nothing Then objPair.Key.Visible = objField IsNot Nothing
            If objField IsNot Nothing Then
                objField.m_objControl = objPair.Value
                objField.m_objLabel = objPair.Key
                If objPair.Key IsNot Nothing Then objPair.Key.Text = cUsrTxt.Txt(objField.m_szCaption)
                ShowValue(objField)
            End If
        Next
        Return True
    End Function

    Private Sub ShowValue(ByVal objField As cFieldDef)
        Select Case objField.m_eKind
            Case eFieldKind.eText, eFieldKind.ePassword
                Dim objInput As CustomControl.InputBox = CType(objField.m_objControl, CustomControl.InputBox)
                objInput.ISPassword = objField.m_eKind = eFieldKind.ePassword
                objInput.Text = m_arrStrings(objField.m_iSlot)
            Case eFieldKind.eColour
                CType(objField.m_objControl, CustomControl.ColorPicker).Color = Color.FromArgb(m_arrColours(objField.m_iSlot))
            Case Else
                Dim objCombo As CustomControl.ComboBoxEx = CType(objField.m_objControl, CustomControl.ComboBoxEx)
                objCombo.Items.Clear()
                Select Case objField.m_eKind
                    Case eFieldKind.eChoice
                        cUtilities.InitEnumCombo(objCombo, objField.m_objChoices)
                    Case eFieldKind.eYesNo
                        objCombo.Items.Add(New CustomControl.ComboBoxExItem(cUsrTxt.Txt("No"), 0))
                        objCombo.Items.Add(New CustomControl.ComboBoxExItem(cUsrTxt.Txt("Yes"), 1))
                    Case Else
                        objCombo.DropDownStyle = ComboBoxStyle.DropDown
                        objCombo.Text = CStr(m_arrNumbers(objField.m_iSlot))
                        Return
                End Select
                objCombo.SelectedItemData = CInt(m_arrNumbers(objField.m_iSlot))
        End Select
    End Sub

    ''' <summary>Takes the values shown on the settings screen into the settings.</summary>
    Public Sub MapValues()
        For Each objField As cFieldDef In m_arrFields
            If objField.m_objControl Is Nothing Then Continue For
            Select Case objField.m_eKind
                Case eFieldKind.eText, eFieldKind.ePassword
                    m_arrStrings(objField.m_iSlot) = cUtilities.StringtoString(CType(objField.m_objControl, Control).Text)
                Case eFieldKind.eNumber
                    m_arrNumbers(objField.m_iSlot) = cUtilities.StringToLong(CType(objField.m_objControl, Control).Text)
                Case eFieldKind.eColour
                    m_arrColours(objField.m_iSlot) = CType(objField.m_objControl, CustomControl.ColorPicker).Color.ToArgb()
                Case Else
                    m_arrNumbers(objField.m_iSlot) = cUtilities.ObjectToLong(CType(objField.m_objControl, CustomControl.ComboBoxEx).SelectedItemData)
            End Select
        Next
        For Each objPair As KeyValuePair(Of Label, Control) In m_arrControls
            If TypeOf objPair.Value Is CustomControl.FlagsControl AndAlso m_objFlagsEnum IsNot Nothing Then m_lFlags = CType(objPair.Value, CustomControl.FlagsControl).Flag
        Next
    End Sub

    ''' <summary>A choice made in combo iCombo takes effect in the settings at once.</summary>
    Public Sub SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs, ByVal iCombo As Integer)
        Dim objField As cFieldDef = m_arrFields.Find(Function(f) f.m_iSlot = iCombo AndAlso Not IsText(f) AndAlso f.m_eKind <> eFieldKind.eColour)
        If objField IsNot Nothing AndAlso TypeOf sender Is CustomControl.ComboBoxEx Then
            m_arrNumbers(iCombo) = cUtilities.ObjectToLong(CType(sender, CustomControl.ComboBoxEx).SelectedItemData)
        End If
    End Sub

    ''' <summary>Writes the settings (those on the screen first, when one is shown) to the record's row.</summary>
    Public Function SaveRecord(ByVal objForm As Form) As Boolean
        If objForm IsNot Nothing Then MapValues()
        Dim objRst As New cRecordset
        If OpenRow(objRst, False) Then
            objRst.Edit()
        Else
            objRst.AddNew()
            objRst.SetFields(m_szKeyColumn, m_iKey)
        End If
        For i As Integer = 1 To 10
            objRst.SetFields("StringVal" & i, m_arrStrings(i))
        Next
        For i As Integer = 1 To 15
            objRst.SetFields("Combo" & i, m_arrNumbers(i))
        Next
        For i As Integer = 1 To 2
            objRst.SetFields("ColourVal" & i, m_arrColours(i))
        Next
        objRst.SetFields("Flags1", m_lFlags)
        Dim bRet As Boolean = objRst.Update()
        objRst.Close()
        Return bRet
    End Function

End Class
