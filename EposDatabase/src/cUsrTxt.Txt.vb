''' <summary>
''' The texts the till shows a user. The operators' own wording for a text (its translation) is
''' kept in UserText.txt in the program's folder, one text a line: number, original text and
''' translation, tab separated. A text with a translation shows as that translation unless the
''' till is set to plain English; with learn mode on, every new text the till shows is added to the
''' file (without a translation) so that it can be given one. "#1", "#2" ... in a text are replaced
''' by the values passed with it.
''' </summary>
Partial Public Class cUsrTxt

    Private Const USER_TEXT_FILE As String = "UserText.txt"

    Private Shared ReadOnly m_objLock As New Object
    Private Shared m_objTexts As Dictionary(Of String, cUserTextRec)
    Private Shared m_bDirty As Boolean

    ''' <summary>The language texts are shown in; eEnglish shows every text as written.</summary>
    Public Shared Property AutoTransLateLang As eCountrys = eCountrys.eUnknown

    ''' <summary>While on, texts the till shows that the file lacks are added to it.</summary>
    Public Shared Property LearnModeActive As Boolean

    Partial Public Class cUserTextRec

        Public m_lOffset As Long

    End Class

    ''' <summary>The text as the user sees it, with "#1", "#2" ... replaced by the values in order.</summary>
    Public Shared Function Txt(ByVal szText As String, ByVal ParamArray arrValues() As Object) As String
        Dim szRet As String = Translate(szText, LearnModeActive)
        If arrValues IsNot Nothing Then
            ' From the last so that "#1" does not take the start of "#10".
            For i As Integer = arrValues.Length To 1 Step -1
                szRet = szRet.Replace("#" & i, If(arrValues(i - 1) Is Nothing, String.Empty, arrValues(i - 1).ToString()))
            Next
        End If
        Return szRet
    End Function

    ''' <summary>A text the operators programmed (a prompt, a name): its translation where it has one, never learned.</summary>
    Public Shared Function ProgTxt(ByVal szText As String) As String
        Return Translate(szText, False)
    End Function

    Public Shared ReadOnly Property NoTransaction As String
        Get
            Return Txt("No Transaction")
        End Get
    End Property

    Public Shared ReadOnly Property NotAllowedInTrainingMode As String
        Get
            Return Txt("Not Allowed In Training Mode")
        End Get
    End Property

    ''' <summary>"Authorised" where the base currency is sterling, else "Authorized".</summary>
    Public Shared Function AuthorizedString(ByVal szBaseCurrency As String) As String
        If cUtilities.StringtoString(szBaseCurrency).Trim.ToUpper = "GBP" Then Return Txt("Authorised")
        Return Txt("Authorized")
    End Function

    Private Shared Function Translate(ByVal szText As String, ByVal bLearn As Boolean) As String
        If String.IsNullOrEmpty(szText) Then Return cUtilities.StringtoString(szText)
        SyncLock m_objLock
            Dim objRec As cUserTextRec = Nothing
            If Texts().TryGetValue(szText, objRec) = False Then
                If bLearn Then AddText(szText, String.Empty)
                Return szText
            End If
            If AutoTransLateLang = eCountrys.eEnglish OrElse String.IsNullOrEmpty(objRec.m_szTranslation) Then Return szText
            Return objRec.m_szTranslation
        End SyncLock
    End Function

    ''' <summary>The texts by original wording, read from the file the first time they are wanted.</summary>
    Private Shared Function Texts() As Dictionary(Of String, cUserTextRec)
        If m_objTexts Is Nothing Then
            m_objTexts = New Dictionary(Of String, cUserTextRec)
            For Each szLine As String In cUtilities.ReadFileLines(cUtilities.GetAppPath() & USER_TEXT_FILE)
                Dim arrFields() As String = szLine.Split(ControlChars.Tab)
                If arrFields.Length >= 3 AndAlso arrFields(1).Length > 0 AndAlso m_objTexts.ContainsKey(arrFields(1)) = False Then
                    m_objTexts.Add(arrFields(1), New cUserTextRec With {.m_lOffset = cUtilities.StringToLong(arrFields(0)), .m_szOrigText = arrFields(1), .m_szTranslation = arrFields(2)})
                End If
            Next
            m_bDirty = False
        End If
        Return m_objTexts
    End Function

    Private Shared Function AddText(ByVal szText As String, ByVal szTranslation As String) As cUserTextRec
        Dim lOffset As Long = 1
        For Each objRec As cUserTextRec In Texts().Values
            lOffset = Math.Max(lOffset, objRec.m_lOffset + 1)
        Next
        Dim objNew As New cUserTextRec With {.m_lOffset = lOffset, .m_szOrigText = szText, .m_szTranslation = szTranslation}
        Texts().Add(szText, objNew)
        m_bDirty = True
        Return objNew
    End Function

    Private Shared Function FindByOffset(ByVal lOffset As Long) As cUserTextRec
        For Each objRec As cUserTextRec In Texts().Values
            If objRec.m_lOffset = lOffset Then Return objRec
        Next
        Return Nothing
    End Function

    ''' <summary>The user text program: its texts, edited by number and sent to other tills as the file.</summary>
    Public Sub New()
        MyBase.New()
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgUserText, .Description = "User Text", .SetupForm = "frmUserText", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .IsImageProgram = True})
    End Sub

    ''' <summary>Lists the texts by number: column 1 the number (also the row's data), 2 the text.</summary>
    Public Overrides Sub InitProgramView(ByVal objList As CustomControl.RoundedListview, ByVal eProgNo As cProgramItems.enumProgramOptions,
                                         ByVal szFilterField As String, ByVal szFilterValue As String, ByVal szAppPath As String)
        StartList(objList)
        SyncLock m_objLock
            For Each objRec As cUserTextRec In Texts().Values.OrderBy(Function(objText) objText.m_lOffset)
                AddListItem(objList, objRec.m_lOffset, objRec.m_szOrigText)
            Next
        End SyncLock
    End Sub

    ''' <summary>The text numbered lOffset, or Nothing.</summary>
    Public Shared Function GetTextRec(ByVal lOffset As Long) As cUserTextRec
        SyncLock m_objLock
            Return FindByOffset(lOffset)
        End SyncLock
    End Function

    ''' <summary>
    ''' Sets the translation of the text numbered lOffset; where there is no such number the text is
    ''' added (under the next number when its wording is already held under another). Saved at once.
    ''' </summary>
    Public Shared Function UpdateUserTextRec(ByVal lOffset As Long, ByVal szOrigText As String, ByVal szTranslation As String) As Boolean
        SyncLock m_objLock
            Dim objRec As cUserTextRec = FindByOffset(lOffset)
            If objRec Is Nothing Then Texts().TryGetValue(cUtilities.StringtoString(szOrigText), objRec)
            If objRec Is Nothing Then
                If String.IsNullOrEmpty(szOrigText) Then Return False
                objRec = AddText(szOrigText, cUtilities.StringtoString(szTranslation))
                If FindByOffset(lOffset) Is Nothing AndAlso lOffset > 0 Then objRec.m_lOffset = lOffset
            Else
                objRec.m_szTranslation = cUtilities.StringtoString(szTranslation)
            End If
            m_bDirty = True
        End SyncLock
        Return SaveFiles()
    End Function

    ''' <summary>Removes the text numbered lOffset and saves; False when there is none.</summary>
    Public Shared Function DeleteUserTextRec(ByVal lOffset As Long) As Boolean
        SyncLock m_objLock
            Dim objRec As cUserTextRec = FindByOffset(lOffset)
            If objRec Is Nothing Then Return False
            Texts().Remove(objRec.m_szOrigText)
            m_bDirty = True
        End SyncLock
        Return SaveFiles()
    End Function

    ''' <summary>Writes the texts back to UserText.txt when they have changed; True when the file is up to date.</summary>
    Public Shared Function SaveFiles() As Boolean
        SyncLock m_objLock
            If m_objTexts Is Nothing OrElse m_bDirty = False Then Return True
            Dim objFile As New System.Text.StringBuilder
            For Each objRec As cUserTextRec In m_objTexts.Values
                objFile.Append(objRec.m_lOffset & ControlChars.Tab & objRec.m_szOrigText.Replace(ControlChars.Tab, " ") & ControlChars.Tab &
                               cUtilities.StringtoString(objRec.m_szTranslation).Replace(ControlChars.Tab, " ") & vbCrLf)
            Next
            m_bDirty = Not cUtilities.WriteToFile(cUtilities.GetAppPath() & USER_TEXT_FILE, objFile.ToString(), False)
            Return m_bDirty = False
        End SyncLock
    End Function

    ''' <summary>
    ''' Switches the language texts are shown in and reads the texts afresh from the file (another
    ''' till may have sent a new one), telling onChangeText how it goes.
    ''' </summary>
    Public Sub ChangeLanguage(ByVal objSender As Object, ByVal eCountry As eCountrys)
        RaiseEvent onChangeText(If(objSender, Me), Txt("Loading Texts"))
        SyncLock m_objLock
            SaveFiles()
            AutoTransLateLang = eCountry
            m_objTexts = Nothing
            Texts()
        End SyncLock
        RaiseEvent onChangeText(If(objSender, Me), Txt("Language") & ": " & eCountry.ToString().Substring(1))
    End Sub

    ''' <summary>A list item for each language the till can show (ItemData: the language), the current one left out unless bIncludeCurrent.</summary>
    Public Shared Function GetListItems(ByVal bIncludeCurrent As Boolean) As ArrayList
        Dim arrRet As New ArrayList
        For Each eCountry As eCountrys In [Enum].GetValues(GetType(eCountrys))
            If eCountry <> eCountrys.eUnknown AndAlso (bIncludeCurrent OrElse eCountry <> AutoTransLateLang) Then
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                objItem.SetItem(1, 1, eCountry.ToString().Substring(1))
                objItem.ItemData = CInt(eCountry)
                arrRet.Add(objItem)
            End If
        Next
        Return arrRet
    End Function

End Class
