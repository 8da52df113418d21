''' <summary>
''' The day's till for jobs 3 to 9: DaySeed.sql, what a till's owner programs, loaded once on the
''' tests' till, and its keys pressed by their text through the keyboards' own presses.
''' </summary>
Friend Module Day
    Private m_bSeeded As Boolean

    ''' <summary>Seeds the till once (its caches and terminal read again) and lays the sales screen out from the seeded keyboards.</summary>
    Friend Sub Seed(ByVal objTill As TillFixture)
        If m_bSeeded Then Return
        m_bSeeded = True
        Assert.True(New cRecordset().Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DaySeed.sql"))))
        For Each objType As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(objType), cRecordset).RemoveCacheRec(Nothing)
        Next
        Dim objTerminal As New cTerminalConfig
        objTerminal.Find(String.Empty, True)
        objTerminal.LoadEcrRec(objTill.AppPath, gblOptions.cThisECR)
        objTerminal.Close()
        objTill.OnUi(Sub()
                         objTill.Engine.CurrentMode = eMode.eSalesMode
                         objTill.Engine.SafeDoLayout(eMode.eMenu, gblOptions.objCurrentTransaction)
                     End Sub)
    End Sub

    ''' <summary>Seeds the till and signs clerk 1 on by number when no clerk is on.</summary>
    Friend Sub SignedOn(ByVal objTill As TillFixture)
        Seed(objTill)
        If gblOptions.objCurrentClerk IsNot Nothing AndAlso gblOptions.objCurrentClerk.ClerkID = 1 Then Return
        Keypad(objTill, "1")
        Press(objTill, "FunctionBar", "Clerk Logon")
    End Sub

    ''' <summary>Presses the key showing szText on keyboard szControl; False while a dialog it opened is open.</summary>
    Friend Function Press(ByVal objTill As TillFixture, ByVal szControl As String, ByVal szText As String, Optional ByVal iTimeOutMs As Integer = 20000) As Boolean
        Dim objKeyboard As KeyboardControl = CType(objTill.Ctl(szControl), KeyboardControl)
        Dim objKey As KeyboardControl.cButton = Nothing
        objTill.OnUi(Sub() objKey = objKeyboard.GetKeys(objKeyboard.CurrentPage).Values.Cast(Of KeyboardControl.cButton).First(Function(k) k.KeyText = szText))
        Return objTill.Press(objKeyboard, objKey, iTimeOutMs)
    End Function

    Friend Sub Keypad(ByVal objTill As TillFixture, ByVal szDigits As String)
        For Each chDigit As Char In szDigits
            Press(objTill, "NumericKeyboard", chDigit)
        Next
    End Sub

    ''' <summary>The prompt of the message box or entry on show (frmMsgBox, frmClerkEntry, frmEntry ...), answered by pressing its keys szKeys.</summary>
    Friend Function Answer(ByVal objTill As TillFixture, ByVal ParamArray szKeys() As String) As String
        Dim szPrompt As String = Nothing
        Dim objPad As Keypad = Nothing
        Dim dtStop As Date = Date.Now.AddSeconds(15)
        Do
            objTill.OnUi(Sub()
                             Dim objForm As frmPopupBase = Application.OpenForms.OfType(Of frmPopupBase).LastOrDefault()
                             If objForm Is Nothing OrElse Not objForm.Visible Then Return
                             szPrompt = objForm.Prompt
                             objPad = CType(objForm.Controls.Find("KeyPadControl1", True).First(), Keypad)
                         End Sub)
            If objPad IsNot Nothing OrElse Date.Now > dtStop Then Exit Do
            Thread.Sleep(200)
        Loop
        For Each szKey As String In szKeys
            Dim objKey As Keypad.Keypadkey = objPad.GetKeys().Values.Cast(Of Keypad.Keypadkey).First(Function(k) k.Text = szKey)
            objTill.Press(objPad, objKey, 3000)
        Next
        Return szPrompt
    End Function

    ''' <summary>Touches journal line iLine (from 0) as a click on it does: the line is selected and the engine told.</summary>
    Friend Sub TouchLine(ByVal objTill As TillFixture, ByVal iLine As Integer)
        Const NONPUBLIC As System.Reflection.BindingFlags = System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance
        Dim objJournal As CustomJournal = CType(objTill.Ctl("CustomJournal1"), CustomJournal)
        objTill.OnUi(Sub()
                         Dim objArea As Rectangle = CType(GetType(CustomJournal).GetProperty("LinesArea", NONPUBLIC).GetValue(objJournal), Rectangle)
                         Dim iHeight As Integer = CInt(GetType(CustomJournal).GetProperty("LineHeight", NONPUBLIC).GetValue(objJournal))
                         GetType(CustomJournal).GetMethod("OnMouseClick", NONPUBLIC).Invoke(objJournal, {New MouseEventArgs(MouseButtons.Left, 1, objArea.Left + 5, objArea.Top + iLine * iHeight + iHeight \ 2, 0)})
                     End Sub)
    End Sub

    ''' <summary>Tenders szPence of cash on the payment screen's subtotal; the sale is paid and stored.</summary>
    Friend Sub PayCash(ByVal objTill As TillFixture, ByVal szPence As String)
        Press(objTill, "FunctionBar", "Payment Screen")
        Keypad(objTill, szPence)
        Press(objTill, "FunctionBar", "Cash")
    End Sub

    ''' <summary>The journal's lines as "description value" (" voided" after a corrected one), then " = " and its subtotal.</summary>
    Friend Function Journal(ByVal objTill As TillFixture) As String
        Dim objJournal As CustomJournal = CType(objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim szLines As String = Nothing
        objTill.OnUi(Sub() szLines = String.Join("; ", objJournal.Items.Cast(Of CustomJournal.CJournalItem).Select(
            Function(o) o.Description & " " & o.Items.Values.Cast(Of CustomJournal.CJournalItem.cItem).Where(Function(i) Not i.ErrorCorrected).Sum(Function(i) Val(i.Value)).ToString("0.00") &
                        If(o.Items.Values.Cast(Of CustomJournal.CJournalItem.cItem).All(Function(i) i.ErrorCorrected), " voided", ""))) &
                                     " = " & objJournal.SubTotal.ToString("0.00"))
        Return szLines
    End Function
End Module
