''' <summary>The font names a setup screen offers: the installed fonts and those shipped under the till's Fonts folder.</summary>
Public Class cFontFamily

    ''' <summary>
    ''' Font names in case-insensitive sorted order, each listed once, filled only by the
    ''' constructor.
    ''' </summary>
    Private ReadOnly m_arrNames As New List(Of String)

    Public Sub New(ByVal szAppPath As String)
        ' With OrdinalIgnoreCase, "Arial" and "ARIAL" count as one name; Add keeps the spelling
        ' already stored, so an installed font's spelling wins over a shipped file's.
        Dim colNames As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Try
            For Each objFamily As FontFamily In FontFamily.Families
                colNames.Add(objFamily.Name)
            Next
            ' szAppPath is joined as it stands, so it needs its trailing separator: "C:\Till\"
            ' gives "C:\Till\Fonts".
            Dim szFolder As String = szAppPath & "Fonts"
            If IO.Directory.Exists(szFolder) Then
                Using objPrivate As New Drawing.Text.PrivateFontCollection
                    ' Extensions are lowercased first, so ".TTF" files are loaded too.
                    For Each szFile As String In IO.Directory.GetFiles(szFolder).Where(Function(sz) {".ttf", ".otf"}.Contains(IO.Path.GetExtension(sz).ToLowerInvariant))
                        objPrivate.AddFontFile(szFile)
                    Next
                    For Each objFamily As FontFamily In objPrivate.Families
                        colNames.Add(objFamily.Name)
                    Next
                End Using
            End If
        Catch ex As Exception
        End Try
        ' This runs after the Try, so if a font file fails to load, the names gathered before the
        ' failure are still kept.
        m_arrNames.AddRange(colNames)
    End Sub

    ''' <summary>Lists the font names in each combo (kept selections survive by name).</summary>
    Public Sub InitCombo(ByVal ParamArray arrCombos() As ComboBox)
        For Each objCombo As ComboBox In arrCombos
            If objCombo Is Nothing Then Continue For
            ' The text is read before Items.Clear and is set back only when it was not empty.
            Dim szSelected As String = objCombo.Text
            objCombo.BeginUpdate()
            objCombo.Items.Clear()
            For Each szName As String In m_arrNames
                objCombo.Items.Add(szName)
            Next
            objCombo.EndUpdate()
            If szSelected.Length > 0 Then objCombo.Text = szSelected
        Next
    End Sub

End Class
