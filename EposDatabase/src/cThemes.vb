''' <summary>
''' Screen themes: the look settings of the global options (colours, fonts, key gap ...) kept as
''' a file Themes\&lt;GUID&gt;.txt. The theme editor registers each of its controls with the
''' option it shows (AddControl); the theme then loads into, saves from and applies those
''' controls. A theme file holds "Description=", "GUID=", "Master=", "Company=" lines and one
''' "Table|Key|Value" line an option. Master themes (from head office) can't be changed here.
''' </summary>
Public Class cThemes

    Public Class cControlRec

        Public Enum eTable
            eConfig
            eGlobalOptions
            eTable1
        End Enum

        Public m_objControl As Control
        Public m_eTable As eTable
        ''' <summary>The option's column name (eTable1), or its config number (eConfig); eGlobalOptions controls choose how a theme is applied.</summary>
        Public m_szKey As String = String.Empty

    End Class

    Public Class cThemeRec

        Public m_arrLines As New ArrayList
        Public Property GUID As String = String.Empty

        Private Function Header(ByVal szName As String) As String
            Dim szPrefix As String = szName & "="
            For Each szLine As String In m_arrLines
                If szLine.StartsWith(szPrefix, StringComparison.OrdinalIgnoreCase) Then Return szLine.Substring(szPrefix.Length)
            Next
            Return String.Empty
        End Function

        Public ReadOnly Property Description As String
            Get
                Return Header("Description")
            End Get
        End Property

        ''' <summary>The company the theme was made for (empty: any).</summary>
        Public ReadOnly Property Company As String
            Get
                Return Header("Company")
            End Get
        End Property

        Public ReadOnly Property MasterTheme As Boolean
            Get
                Return Header("Master") = "1"
            End Get
        End Property

        Public Sub AddLine(ByVal szLine As String)
            m_arrLines.Add(If(szLine, String.Empty))
        End Sub

        ''' <summary>The value lines: by "Table|Key", the value.</summary>
        Public Function Values() As Dictionary(Of String, String)
            Dim colValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each szLine As String In m_arrLines
                Dim arrParts() As String = szLine.Split("|"c)
                If arrParts.Length = 3 Then colValues(arrParts(0) & "|" & arrParts(1)) = arrParts(2)
            Next
            Return colValues
        End Function

        ''' <summary>Writes the theme to Themes\&lt;GUID&gt;.txt under the application folder.</summary>
        Public Function SaveTheme(ByVal szAppPath As String) As Boolean
            If String.IsNullOrEmpty(GUID) Then Return False
            Return cUtilities.WriteToFile(ThemeFile(szAppPath, GUID), String.Join(vbCrLf, m_arrLines.Cast(Of String)) & vbCrLf, False, True)
        End Function

    End Class

    ''' <summary>The config numbers of the journal colours, and the option columns they are.</summary>
    Private Shared ReadOnly m_colConfigColumns As New Dictionary(Of String, String) From {
        {"231", "JournalBackGroundColour"}, {"232", "JournalTextColour"}, {"233", "JournalHilightColour"}}

    Private ReadOnly m_arrControls As New List(Of cControlRec)

    Private Shared Function ThemeFile(ByVal szAppPath As String, ByVal szGUID As String) As String
        Return szAppPath & "Themes\" & szGUID & ".txt"
    End Function

    Public Sub AddControl(ByVal objControl As Control, ByVal eTable As cControlRec.eTable, ByVal objKey As Object)
        m_arrControls.Add(New cControlRec With {.m_objControl = objControl, .m_eTable = eTable, .m_szKey = CStr(If(objKey, String.Empty))})
    End Sub

    ''' <summary>The Options column a registered control shows, or empty.</summary>
    Private Shared Function OptionColumn(ByVal objRec As cControlRec) As String
        Select Case objRec.m_eTable
            Case cControlRec.eTable.eTable1 : Return objRec.m_szKey
            Case cControlRec.eTable.eConfig
                Dim szColumn As String = String.Empty
                m_colConfigColumns.TryGetValue(objRec.m_szKey, szColumn)
                Return szColumn
            Case Else : Return String.Empty
        End Select
    End Function

    Private Shared Function GetValue(ByVal objControl As Control) As Object
        If TypeOf objControl Is CustomControl.ColorPicker Then Return CType(objControl, CustomControl.ColorPicker).Color.ToArgb
        If TypeOf objControl Is CustomControl.ComboBoxEx Then Return CType(objControl, CustomControl.ComboBoxEx).SelectedItemData
        If TypeOf objControl Is CheckBox Then Return CType(objControl, CheckBox).Checked
        Return objControl.Text
    End Function

    Private Shared Sub SetValue(ByVal objControl As Control, ByVal objValue As Object)
        If objValue Is Nothing Then Return
        If TypeOf objControl Is CustomControl.ColorPicker Then
            CType(objControl, CustomControl.ColorPicker).Color = If(TypeOf objValue Is Color, CType(objValue, Color), Color.FromArgb(CInt(Val(objValue))))
        ElseIf TypeOf objControl Is CustomControl.ComboBoxEx Then
            Dim objCombo As CustomControl.ComboBoxEx = CType(objControl, CustomControl.ComboBoxEx)
            Dim objItem = objCombo.Items.Cast(Of Object).FirstOrDefault(Function(o) TypeOf o Is CustomControl.ComboBoxExItem AndAlso String.Equals(CStr(CType(o, CustomControl.ComboBoxExItem).ItemData), CStr(If(TypeOf objValue Is [Enum], CInt(objValue), objValue)), StringComparison.OrdinalIgnoreCase))
            If objItem IsNot Nothing Then objCombo.SelectedItem = objItem
        ElseIf TypeOf objControl Is CheckBox Then
            CType(objControl, CheckBox).Checked = CBool(objValue)
        Else
            objControl.Text = CStr(objValue)
        End If
    End Sub

    ''' <summary>Reads a theme file (Nothing when it can't be read) and shows its values on the registered controls.</summary>
    Public Function Load(ByVal szFile As String) As cThemeRec
        If Not IO.File.Exists(szFile) Then Return Nothing
        Dim objTheme As New cThemeRec With {.GUID = IO.Path.GetFileNameWithoutExtension(szFile)}
        Try
            For Each szLine As String In IO.File.ReadAllLines(szFile)
                If szLine.Length > 0 Then objTheme.AddLine(szLine)
            Next
        Catch ex As IO.IOException
            Return Nothing
        End Try
        Dim colValues As Dictionary(Of String, String) = objTheme.Values
        For Each objRec As cControlRec In m_arrControls
            Dim szValue As String = Nothing
            If colValues.TryGetValue(objRec.m_eTable.ToString & "|" & objRec.m_szKey, szValue) Then SetValue(objRec.m_objControl, szValue)
        Next
        Return objTheme
    End Function

    ''' <summary>Shows the options' default values on the registered controls.</summary>
    Public Sub LoadFromDefaults()
        Dim objDefaults As New cOptionsRec
        For Each objRec As cControlRec In m_arrControls
            Dim szColumn As String = OptionColumn(objRec)
            If szColumn.Length = 0 Then Continue For
            Dim objMember As Reflection.MemberInfo = GetType(cOptionsRec).GetMembers.FirstOrDefault(
                Function(m) (TypeOf m Is Reflection.FieldInfo OrElse TypeOf m Is Reflection.PropertyInfo) AndAlso
                            String.Equals(Text.RegularExpressions.Regex.Replace(m.Name, "^m_[a-z]*(?=[A-Z])|^m_", String.Empty), szColumn, StringComparison.OrdinalIgnoreCase))
            If objMember Is Nothing Then Continue For
            SetValue(objRec.m_objControl, If(TypeOf objMember Is Reflection.FieldInfo, CType(objMember, Reflection.FieldInfo).GetValue(objDefaults), CType(objMember, Reflection.PropertyInfo).GetValue(objDefaults, Nothing)))
        Next
    End Sub

    Public Sub DisableControls()
        For Each objRec As cControlRec In m_arrControls
            objRec.m_objControl.Enabled = False
        Next
    End Sub

    ''' <summary>
    ''' Saves the controls' values as the theme szGUID (and queues it to send to head office);
    ''' False for a master theme or when it can't be written.
    ''' </summary>
    Public Function Save(ByVal szAppPath As String, ByVal szGUID As String, ByVal szDescription As String, ByVal bMaster As Boolean, ByVal szCompanyCode As String) As Boolean
        If bMaster OrElse String.IsNullOrEmpty(szGUID) Then Return False
        Dim objTheme As New cThemeRec With {.GUID = szGUID}
        objTheme.AddLine("Description=" & If(szDescription, String.Empty).Replace(vbCr, " ").Replace(vbLf, " "))
        objTheme.AddLine("GUID=" & szGUID)
        objTheme.AddLine("Master=0")
        objTheme.AddLine("Company=" & szCompanyCode)
        For Each objRec As cControlRec In m_arrControls.Where(Function(o) o.m_eTable <> cControlRec.eTable.eGlobalOptions)
            objTheme.AddLine(objRec.m_eTable.ToString & "|" & objRec.m_szKey & "|" & CStr(If(GetValue(objRec.m_objControl), String.Empty)))
        Next
        If Not objTheme.SaveTheme(szAppPath) Then Return False
        Return cUtilities.CopyFile(ThemeFile(szAppPath, szGUID), szAppPath & "Themes\ToSend\" & szGUID & ".txt")
    End Function

    ''' <summary>Deletes a theme of this company (not a master one) and queues its deletion at head office.</summary>
    Public Function DeleteFile(ByVal szAppPath As String, ByVal szGUID As String, ByVal szCompanyCode As String, ByVal bMaster As Boolean) As Boolean
        If bMaster OrElse String.IsNullOrEmpty(szGUID) Then Return False
        Dim szFile As String = ThemeFile(szAppPath, szGUID)
        Dim objTheme As cThemeRec = (New cThemes).Load(szFile)
        If objTheme Is Nothing OrElse objTheme.MasterTheme Then Return False
        If objTheme.Company.Length > 0 AndAlso Not String.Equals(objTheme.Company, szCompanyCode, StringComparison.OrdinalIgnoreCase) Then Return False
        cUtilities.CopyFile(szFile, szAppPath & "Themes\ToDelete\" & szGUID & ".txt")
        Return cUtilities.DeleteFile(szFile)
    End Function

    Private Function ApplyChoice(ByVal szName As String) As Boolean
        Dim objRec As cControlRec = m_arrControls.FirstOrDefault(Function(o) o.m_eTable = cControlRec.eTable.eGlobalOptions AndAlso o.m_objControl.Name.IndexOf(szName, StringComparison.OrdinalIgnoreCase) >= 0)
        Return objRec IsNot Nothing AndAlso TypeOf objRec.m_objControl Is CheckBox AndAlso CType(objRec.m_objControl, CheckBox).Checked
    End Function

    ''' <summary>
    ''' Writes the controls' values into the global options. Colours go in unless an "apply
    ''' colour" box is there and unticked; an "apply to all keyboards" box ticked gives every
    ''' keyboard the theme's button theme.
    ''' </summary>
    Public Function ApplyTheme() As Boolean
        Dim bColours As Boolean = ApplyChoice("Colour") OrElse Not m_arrControls.Any(Function(o) o.m_eTable = cControlRec.eTable.eGlobalOptions AndAlso o.m_objControl.Name.IndexOf("Colour", StringComparison.OrdinalIgnoreCase) >= 0)
        Dim objRs As New cGlobalOptions
        If Not objRs.Find("RowNo = 1") Then
            objRs.AddNew()
            objRs.SetFields("RowNo", 1)
        Else
            objRs.Edit()
        End If
        For Each objRec As cControlRec In m_arrControls
            Dim szColumn As String = OptionColumn(objRec)
            If szColumn.Length = 0 OrElse (Not bColours AndAlso TypeOf objRec.m_objControl Is CustomControl.ColorPicker) Then Continue For
            objRs.SetFields(szColumn, GetValue(objRec.m_objControl))
        Next
        Dim bOK As Boolean = objRs.Update()
        objRs.Close()
        If bOK AndAlso ApplyChoice("AllKeyboards") Then
            Dim objTheme As cControlRec = m_arrControls.FirstOrDefault(Function(o) o.m_eTable = cControlRec.eTable.eTable1 AndAlso String.Equals(o.m_szKey, "DefaultTheme", StringComparison.OrdinalIgnoreCase))
            If objTheme IsNot Nothing Then bOK = SetKeyboardThemes(CInt(Val(GetValue(objTheme.m_objControl))))
        End If
        Return bOK
    End Function

    Private Shared Function SetKeyboardThemes(ByVal iTheme As Integer) As Boolean
        Dim objRs As New cKeyboardHead
        Dim bOK As Boolean = True
        If objRs.Find(String.Empty) Then
            Do While Not objRs.EOF
                objRs.Edit()
                objRs.SetFields("Theme", iTheme)
                bOK = objRs.Update() AndAlso bOK
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        objRs.RemoveCacheRec(Nothing)
        Return bOK
    End Function

End Class
