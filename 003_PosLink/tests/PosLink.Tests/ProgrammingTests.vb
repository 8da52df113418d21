''' <summary>
''' Programming: a PLU's description and price changed and saved on its screen are what the next sale rings, and
''' one saved unchanged keeps its condiment list; a clerk added on its screen signs on; a key set on its keyboard's edit
''' screen does what it was set to, and keys edited there together keep their security; a media saved on its screen pays at once; a time restriction added on a media's screen
''' refuses the media outside its time; a function type touched on its screen is shown and saved; terminal configuration
''' and a table plan saved on their screens are their rows; a tax rate saved on its screen is what the next sale uses; a
''' tax group link rule added on its screen is saved; a price level chosen with Edit Terminal Config's key is the terminal's;
''' a PLU note's image is picked by its picture; a PLU allocated to a key on the sales screen is the key's; a PLU options key's
''' text takes letters; the refusal reasons' enquiry lists the credit refusal reasons and the tax rules' enquiry the tax
''' groups; global settings' cash drawer group's Test opens the drawer test.
''' </summary>
<Collection("Till")>
Public Class ProgrammingTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub PluChangedOnItsScreenIsWhatTheNextSaleRings()
        Try
            SavePlu("Latte", "2.80")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Assert.Equal("Latte 2.80 = 2.80", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, "300")
        Finally
            SavePlu("Coffee", "2.50")
        End Try
    End Sub

    ''' <summary>PLU 101 on its screen (frmPlus) with the description and modifier 1 price given, then OK as its OK key does.</summary>
    Private Sub SavePlu(ByVal szDescription As String, ByVal szPrice As String)
        Dim bClosed As Boolean = m_objTill.OnUi(
            Sub()
                Using objScreen As New frmPlus
                    objScreen.LoadRecord(101, String.Empty)
                    objScreen.Controls.Find("txtDescription", True).First().Text = szDescription
                    objScreen.Controls.Find("txtModPrice1", True).First().Text = szPrice
                    objScreen.CloseDialog()
                End Using
            End Sub, 10000)
        Assert.True(bClosed)
    End Sub

    ' Latte's condiment list, keyboard 20 (a keyboard as the keyboard setup screen saves one), is what its PLU screen
    ' shows; saved unchanged, Latte keeps it and rings with its condiment prompt.
    <Fact>
    Public Sub PluSavedUnchangedKeepsItsCondimentList()
        Dim lList As Long = 0
        Assert.True(m_objTill.OnUi(
            Sub()
                Using objScreen As New frmPlus
                    objScreen.LoadRecord(105, String.Empty)
                    lList = CLng(CType(objScreen.Controls.Find("comTriggerList01", True).First(), ComboBoxEx).SelectedItemData)
                    objScreen.CloseDialog()
                End Using
            End Sub, 10000))
        Assert.Equal(20L, lList)
        Day.Press(m_objTill, "MainKeyboard", "Latte")
        Assert.Equal(eMode.eCondmentMode, m_objTill.Engine.CurrentMode)
        Day.Press(m_objTill, "MainKeyboard", "Oat Milk")
        Assert.Equal("Latte 2.80; Oat Milk 0.40 = 3.20", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    <Fact>
    Public Sub MediaSavedOnItsScreenPaysAtOnce()
        ' The medias are cached (as the first payment leaves them) before media 3 is saved.
        Assert.Null(New cMedia().FindCache(3))
        Try
            Assert.True(m_objTill.OnUi(
                Sub()
                    Using objScreen As New frmMedias
                        objScreen.LoadRecord(3, String.Empty)
                        objScreen.Controls.Find("txtDescription", True).First().Text = "Cheque"
                        CType(objScreen.Controls.Find("comMediaType", True).First(), ComboBoxEx).SelectedItemData = cMediaRec.eNumMediaTypes.Cheque
                        objScreen.CloseDialog()
                    End Using
                End Sub, 10000))
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            m_objTill.Press(m_objTill.Ctl("FunctionBar"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.MEDIALOOK, .KeyOffset = 3})
            Assert.Equal("Coffee 2.50; SUBTOTAL 2.50; Cheque 2.50 = 0.00", Day.Journal(m_objTill))
        Finally
            m_objTill.OnUi(Sub()
                               Using objScreen As New frmMedias
                                   objScreen.LoadRecord(3, String.Empty)
                                   objScreen.DeleteRecord()
                               End Using
                           End Sub)
        End Try
    End Sub

    Private Const NONPUBLIC As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    ''' <summary>A key of that type and offset pressed on the main keyboard; False while a dialog it opened is open.</summary>
    Private Function Key(ByVal eType As KeyboardControl.cButton.enumKeyTypes, ByVal lOffset As Long) As Boolean
        Return m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = eType, .KeyOffset = lOffset}, 3000)
    End Function

    ''' <summary>The main menu's programming option, by clerk 1 (its code keyed when asked).</summary>
    Private Sub ProgrammingMode()
        If Not Key(KeyboardControl.cButton.enumKeyTypes.MainMenuOptions, cMainMenuProgOptions.eOptions.Programming) Then Day.Answer(m_objTill, "1", "Enter")
        Assert.Equal(eMode.eProgramMode, m_objTill.Engine.CurrentMode)
    End Sub

    ''' <summary>A touch at the middle of objRect on the control: the left button's down and up messages as the window system sends them (a selectable control takes the focus, then mouse down, click and up).</summary>
    Friend Shared Sub Touch(ByVal objControl As Control, ByVal objRect As Rectangle)
        Dim objPoint As New IntPtr((objRect.Y + objRect.Height \ 2) << 16 Or (objRect.X + objRect.Width \ 2))
        GetType(Control).GetMethod("WndProc", NONPUBLIC).Invoke(objControl, {Message.Create(objControl.Handle, &H201, New IntPtr(1), objPoint)})
        GetType(Control).GetMethod("WndProc", NONPUBLIC).Invoke(objControl, {Message.Create(objControl.Handle, &H202, IntPtr.Zero, objPoint)})
    End Sub

    ''' <summary>The button szName of the form clicked; False while a dialog it opened is open.</summary>
    Private Function Click(ByVal objForm As Form, ByVal szName As String) As Boolean
        Dim objButton As Control = objForm.Controls.Find(szName, True)(0)
        Return m_objTill.OnUi(Sub() objButton.GetType().GetMethod("OnClick", NONPUBLIC).Invoke(objButton, {EventArgs.Empty}), 3000)
    End Function

    ''' <summary>The row of the program list whose item data fnRow takes, chosen with the Enter key of the list's keyboard.</summary>
    Private Sub Choose(ByVal objSelect As frmSelectProgram, ByVal fnRow As Func(Of Object, Boolean))
        Dim objList As RoundedListview = CType(objSelect.Controls.Find("RoundedListview1", True)(0), RoundedListview)
        Dim objKeys As OnScreenKeyboard = CType(objSelect.Controls.Find("OnScreenKeyboard1", True)(0), OnScreenKeyboard)
        m_objTill.OnUi(Sub()
                           objList.SelectedIndex = objList.Items.Cast(Of RoundedListview.RoundedListViewItem).ToList().FindIndex(Function(i) fnRow(i.ItemData))
                           Touch(objKeys, CType(GetType(OnScreenKeyboard).GetMethod("KeyRects", NONPUBLIC).Invoke(objKeys, Nothing), List(Of KeyValuePair(Of OnScreenKeyboard.sKeyDef, Rectangle))).
                                 First(Function(k) k.Key.m_eKeyType = OnScreenKeyboard.eKeyTypes.eEnter).Value)
                       End Sub)
    End Sub

    ' A PLU note's image: cake.png, a plain blue picture, in the note images' folder beside notes.txt. The screen's image list
    ' offers the picture alone; List Images on PLU 101's screen lists it with its picture drawn in the list's first column, and
    ' the picture picked (OK) is the note's image.
    <Fact>
    Public Sub PluNoteImageIsPickedByItsPicture()
        Dim szCake As String = Path.Combine(m_objTill.AppPath, "Images", "PluNotes", "cake.png")
        Dim szNotes As String = Path.Combine(m_objTill.AppPath, "Images", "PluNotes", "notes.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(szCake))
        File.WriteAllText(szNotes, "not a picture")
        Using objCake As New Bitmap(40, 40)
            Using g As Graphics = Graphics.FromImage(objCake)
                g.Clear(Color.Blue)
            End Using
            objCake.Save(szCake, Imaging.ImageFormat.Png)
        End Using
        Dim objScreen As frmPlus = Nothing
        m_objTill.OnUi(Sub()
                           objScreen = New frmPlus
                           objScreen.LoadRecord(101, String.Empty)
                       End Sub)
        Try
            Dim objOffered As New List(Of String)
            For Each objItem As ComboBoxExItem In CType(objScreen.Controls.Find("comImage", True)(0), ComboBoxEx).Items
                objOffered.Add(CStr(objItem.ItemData))
            Next
            Assert.Equal({"", "cake.png"}, objOffered)
            Assert.False(Click(objScreen, "FsButton1"))
            Dim objImages As frmImageSelect = m_objTill.Dialog(Of frmImageSelect)()
            Dim objList As RoundedListview = CType(objImages.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            ' The list as it paints: blue in the first row's picture cell.
            Dim iBlue As Integer = 0
            Using objShown As New Bitmap(objList.Width, objList.Height)
                m_objTill.OnUi(Sub() objList.DrawToBitmap(objShown, New Rectangle(0, 0, objList.Width, objList.Height)))
                For iY As Integer = 0 To objShown.Height - 1
                    For iX As Integer = 0 To 99
                        If objShown.GetPixel(iX, iY).ToArgb() = Color.Blue.ToArgb() Then iBlue += 1
                    Next
                Next
            End Using
            Assert.True(iBlue > 100, "the picture is not drawn")
            m_objTill.OnUi(Sub() objList.SelectItemFromItem(CType(objList.GetItems()(0), RoundedListview.RoundedListViewItem)))
            m_objTill.OnUi(Sub() CType(objImages.Controls.Find("btnOK", True)(0), Button).PerformClick())
            Assert.True(m_objTill.Closed(objImages))
            Assert.Equal("cake.png", CType(objScreen.Controls.Find("comImage", True)(0), ComboBoxEx).SelectedItemData)
        Finally
            m_objTill.OnUi(Sub() objScreen.Dispose())
            File.Delete(szCake)
            File.Delete(szNotes)
        End Try
    End Sub

    ' Cake (103) given a note on its screen, then Next: Oat Milk (104), which has none, shows no note.
    <Fact>
    Public Sub PluSteppedToShowsItsOwnNote()
        Dim objScreen As frmPlus = Nothing
        m_objTill.OnUi(Sub()
                           objScreen = New frmPlus
                           objScreen.LoadRecord(103, String.Empty)
                           objScreen.Controls.Find("txtNotes", True)(0).Text = "Contains nuts"
                       End Sub)
        Try
            Click(objScreen, "Button1")
            Assert.Equal("104", objScreen.Controls.Find("txtOffset", True)(0).Text)
            Assert.Equal(String.Empty, objScreen.Controls.Find("txtNotes", True)(0).Text)
        Finally
            m_objTill.OnUi(Sub() objScreen.Dispose())
            Assert.True(New cRecordset().Execute("DELETE FROM PluInfo WHERE PluNo IN (103, 104)"))
            Call New cPluInfo().RemoveCacheRec(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ClerkAddedOnItsScreenSignsOn()
        ProgrammingMode()
        Assert.False(Day.Press(m_objTill, "MainKeyboard", "Select Program", 3000))
        Dim objSelect As frmSelectProgram = m_objTill.Dialog(Of frmSelectProgram)()
        Choose(objSelect, Function(o) CType(o, cRecordset.cProgInfo).ProgramNo = cProgramItems.enumProgramOptions.Clerks)
        Assert.False(Click(objSelect, "btnAddNew"))
        Day.Answer(m_objTill, "Clear", "2", "5", "9", "1", "Enter")
        Dim objClerk As frmClerk = m_objTill.Dialog(Of frmClerk)()
        m_objTill.OnUi(Sub()
                           objClerk.Controls.Find("txtDescription", True)(0).Text = "Bob"
                           Dim objLevel As ComboBoxEx = CType(objClerk.Controls.Find("comSecurity", True)(0), ComboBoxEx)
                           objLevel.SelectedIndex = objLevel.Items.Cast(Of ComboBoxExItem).ToList().FindIndex(Function(i) CStr(i.Item(1)) = "Manager")
                       End Sub)
        Click(objClerk, "btnOK")
        Assert.True(m_objTill.Closed(objClerk))
        ' Saved from the program list, the list of clerks shows again: it is closed.
        objSelect = m_objTill.Dialog(Of frmSelectProgram)()
        m_objTill.OnUi(Sub() objSelect.Close())
        Assert.True(m_objTill.Closed(objSelect))
        Key(KeyboardControl.cButton.enumKeyTypes.MainMenuOptions, cMainMenuProgOptions.eOptions.SalesMode)

        Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        Day.SalesScreen(m_objTill)
        Day.Keypad(m_objTill, "2591")
        Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        Try
            Assert.Equal("2591 Bob", gblOptions.objCurrentClerk.ClerkNumberAndName)
        Finally
            Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        End Try
    End Sub

    <Fact>
    Public Sub KeyEditedOnItsScreenDoesWhatItWasSetTo()
        ProgrammingMode()
        Assert.False(Key(KeyboardControl.cButton.enumKeyTypes.Program, cProgramItems.enumProgramOptions.KeyboardLevels))
        Choose(m_objTill.Dialog(Of frmSelectProgram)(), Function(o) CLng(o) = 1)
        Dim objSetup As frmMainKeyboardSetup = m_objTill.Dialog(Of frmMainKeyboardSetup)()
        Dim objKeyboard As KeyboardControl = CType(objSetup.Controls.Find("KeyboardControl1", True)(0), KeyboardControl)
        ' The empty cell under Coffee's key, touched: it holds a blank key, which Edit Key opens.
        m_objTill.OnUi(Sub()
                           Dim objCell As Rectangle = CType(GetType(KeyboardControl).GetMethod("KeyRect", NONPUBLIC).Invoke(objKeyboard,
                               {objKeyboard.GetKeys(1).Values.Cast(Of KeyboardControl.cButton).First(Function(k) k.KeyText = "Coffee")}), Rectangle)
                           objCell.Offset(0, objCell.Height + objCell.Height \ 4)
                           Touch(objKeyboard, objCell)
                       End Sub)
        Assert.False(Click(objSetup, "btnEditKey"))
        Dim objEdit As frmEditKey = m_objTill.Dialog(Of frmEditKey)()
        m_objTill.OnUi(Sub()
                           objEdit.Controls.Find("txtKeyText", True)(0).Text = "Cuppa"
                           CType(objEdit.Controls.Find("comKeyType", True)(0), ComboBoxEx).SelectedItemData = KeyboardControl.cButton.enumKeyTypes.PLU
                           CType(objEdit.Controls.Find("lstOffsets", True)(0), ListBoxEx).SelectedItemData = 102L
                       End Sub)
        Click(objEdit, "btnOK")
        Assert.True(m_objTill.Closed(objEdit))
        Click(objSetup, "btnOK")
        Assert.True(m_objTill.Closed(objSetup))
        Key(KeyboardControl.cButton.enumKeyTypes.MainMenuOptions, cMainMenuProgOptions.eOptions.SalesMode)

        Day.SignedOn(m_objTill)
        Day.Press(m_objTill, "MainKeyboard", "Cuppa")
        Assert.Equal("Tea 1.80 = 1.80", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, "200")
    End Sub

    ' Two keys of the Manager's level (9), security on, edited together and OK pressed: both keep it.
    <Fact>
    Public Sub KeysEditedTogetherKeepTheirSecurity()
        Dim arrKeys As New ArrayList
        For iCol As Integer = 1 To 2
            arrKeys.Add(New KeyboardControl.cButton(Color.AliceBlue, iCol) With {.SecurityEnabled = True, .SecurityGroupsFlag = "09"})
        Next
        Assert.True(m_objTill.OnUi(Sub()
                                       Using objEdit As New frmEditKey(New KeyboardControl, New ComboBoxEx, cFunctions.ScreenType.EposKeys, arrKeys, cKeyboardHeadRec.eKeyBoardType.MainKeyboard, 1)
                                           objEdit.Show()
                                           objEdit.CloseDialog()
                                       End Using
                                   End Sub, 10000))
        For Each objKey As KeyboardControl.cButton In arrKeys
            Assert.Equal("09 True", objKey.SecurityGroupsFlag & " " & objKey.SecurityEnabled)
        Next
    End Sub

    ' A new keyboard's setup screen, Copy From the Bar keyboard (2) answered Yes: its Bar Tea key is on the screen.
    <Fact>
    Public Sub KeysCopiedFromAKeyboardShowOnTheSetupScreen()
        Dim objSetup As frmMainKeyboardSetup = Nothing
        m_objTill.OnUi(Sub()
                           objSetup = New frmMainKeyboardSetup
                           objSetup.LoadRecord(30, String.Empty)
                           CType(objSetup.Controls.Find("comCopyFrom", True)(0), ComboBoxEx).SelectedItemData = "2:0"
                       End Sub)
        Try
            Assert.False(Click(objSetup, "btnCopyFrom"))
            Dim objAsk As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Day.Answer(m_objTill, "Yes")
            ' The question is disposed once the keys are copied.
            Assert.True(m_objTill.Closed(objAsk))
            Dim objKeyboard As KeyboardControl = CType(objSetup.Controls.Find("KeyboardControl1", True)(0), KeyboardControl)
            Dim bCopied As Boolean = False
            m_objTill.OnUi(Sub() bCopied = objKeyboard.GetKeys(1).Values.Cast(Of KeyboardControl.cButton).Any(Function(k) k.KeyText = "Bar Tea" AndAlso k.KeyOffset = 102))
            Assert.True(bCopied)
        Finally
            m_objTill.OnUi(Sub() objSetup.Dispose())
        End Try
    End Sub

    ' Allocate PLU To Keyboard, then the Latte key, Cake chosen on the PLU list with its OK (Enter): the key's row holds Cake,
    ' and the key, read again from it, sells Cake.
    <Fact>
    Public Sub AllocatePluToKeyboardPutsThePluChosenOnTheKeyPressed()
        Dim lFunction As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eAllocatePLUToKeyboard)
        Try
            Key(KeyboardControl.cButton.enumKeyTypes.FunctionKey, lFunction)
            Assert.False(Day.Press(m_objTill, "MainKeyboard", "Latte", 3000))
            Dim objEnquiry As frmEnquiry = m_objTill.Dialog(Of frmEnquiry)()
            Dim objList As RoundedListview = CType(objEnquiry.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            m_objTill.OnUi(Sub()
                               objList.SelectItemFromItem(objList.GetItems().Cast(Of RoundedListview.RoundedListViewItem).First(Function(i) CLng(i.ItemData) = 103))
                               GetType(RoundedListview).GetMethod("OnKeyDown", NONPUBLIC).Invoke(objList, {New KeyEventArgs(Keys.Enter)})
                           End Sub)
            Assert.True(m_objTill.Closed(objEnquiry))
            Dim objRow As New cKeyboardDet
            Assert.True(objRow.Open("SELECT * FROM KeyboardDet WHERE KeyboardNo=1 AND PageNo=1 AND KeyCol=4 AND KeyRow=1", False))
            Assert.Equal("Cake 103", objRow.StringValue("KeyText") & " " & objRow.LongValue("KeyOffset"))
            objRow.Close()
            Dim objKeyboard As KeyboardControl = CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl)
            Dim objKey As KeyboardControl.cButton = Nothing
            m_objTill.OnUi(Sub() objKey = objKeyboard.GetKeys(1).Values.Cast(Of KeyboardControl.cButton).First(Function(k) k.Col = 4 AndAlso k.Row = 1))
            m_objTill.Press(objKeyboard, objKey)
            Assert.Equal("Cake 3.20 = 3.20", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cRecordset().Execute("UPDATE KeyboardDet SET KeyText = 'Latte', KeyOffset = 105 WHERE KeyboardNo = 1 AND PageNo = 1 AND KeyCol = 4 AND KeyRow = 1"))
            Call New cKeyboardDet().RemoveCacheRec(Nothing)
            Day.SalesScreen(m_objTill)
        End Try
    End Sub

    ' Macro 1 saved on its screen with a line of the kind that lists the PLUs (Coffee) and one of the adjustments' kind
    ' (10% Off): its key sells Coffee and takes 10 % off it.
    <Fact>
    Public Sub MacroSavedOnItsScreenSellsItsPluAndAppliesItsAdjustment()
        Try
            Assert.True(m_objTill.OnUi(
                Sub()
                    Using objScreen As New frmMacros
                        objScreen.LoadRecord(1, String.Empty)
                        objScreen.Controls.Find("txtDescription", True).First().Text = "Coffee Offer"
                        MacroLine(objScreen, "01", KeyboardControl.cButton.enumKeyTypes.eFunctionKey, 101)
                        MacroLine(objScreen, "02", KeyboardControl.cButton.enumExtendedKeyTypes.eAdjustment, 1)
                        objScreen.CloseDialog()
                    End Using
                End Sub, 10000))
            Key(KeyboardControl.cButton.enumKeyTypes.MACRO, 1)
            Assert.Equal("Coffee 2.50; 10% Off -0.25 = 2.25", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            m_objTill.OnUi(Sub()
                               Using objScreen As New frmMacros
                                   objScreen.LoadRecord(1, String.Empty)
                                   objScreen.DeleteRecord()
                               End Using
                           End Sub)
        End Try
    End Sub

    ''' <summary>A line of the macro screen chosen as its user does: the kind (which fills its list), then the list's item.</summary>
    Private Shared Sub MacroLine(ByVal objScreen As frmMacros, ByVal szLine As String, ByVal iKind As Integer, ByVal lItem As Long)
        Dim objKind As ComboBoxEx = CType(objScreen.Controls.Find("ComKeyType" & szLine, True).First(), ComboBoxEx)
        objKind.SelectedItemData = iKind
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", NONPUBLIC).Invoke(objKind, {EventArgs.Empty})
        CType(objScreen.Controls.Find("ComKeyOffset" & szLine, True).First(), ComboBoxEx).SelectedItemData = lItem
    End Sub

    ' Countdown group 1, Drinks (Tea added to it), saved on its screen (program 102) after the keys were read, with 2 in
    ' stock, counting down and not sold below zero: back on the sales screen, two Teas count it to 0 and disable Tea's key.
    <Fact>
    Public Sub CountdownGroupSavedOnItsScreenDisablesItsKeysAtZero()
        Try
            Assert.True(m_objTill.OnUi(
                Sub()
                    Using objScreen As New frmPLUCountDownGroups
                        objScreen.LoadRecord(1, String.Empty)
                        objScreen.Controls.Find("txtDescription", True).First().Text = "Drinks"
                        CType(objScreen.Controls.Find("lstPLUS", True).First(), RoundedListview).SelectItemFromItemDataNoScroll(102L)
                        Dim objAdd As Control = objScreen.Controls.Find("btnAddRemove", True).First()
                        objAdd.GetType().GetMethod("OnClick", NONPUBLIC).Invoke(objAdd, {EventArgs.Empty})
                        objScreen.CloseDialog()
                    End Using
                End Sub, 10000))
            Assert.True(New cPluStock().UpdateDatabase(New cPluStockRec With {.m_lOffset = 1, .m_eType = cPluStockRec.eNumCountDownType.Group,
                                                                             .m_bEnablePluCountdown = True, .m_bPhohibitSaleBelowZero = True, .PluCountDownQty = 2}))
            Day.SalesScreen(m_objTill)
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Dim objTea As KeyboardControl.cButton = CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl).GetKeys(1).Values.Cast(Of KeyboardControl.cButton).First(Function(k) k.KeyText = "Tea")
            ' A group's count is taken on the countdown's own thread, which disables the key when done (up to 10 seconds).
            For iTry As Integer = 1 To 50
                If objTea.KeyDisabled Then Exit For
                Thread.Sleep(200)
            Next
            Assert.True(objTea.KeyDisabled)
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cPluStock().ClearStockLevels(1, cPluStockRec.eNumCountDownType.Group))
            m_objTill.OnUi(Sub()
                               m_objTill.Engine.EnableDisableItemProc(cPluStockRec.eNumCountDownType.Group, 1, EnumPluSelectMode.EnableItem, False, "Test")
                               Using objScreen As New frmPLUCountDownGroups
                                   objScreen.LoadRecord(1, String.Empty)
                                   objScreen.DeleteRecord()
                               End Using
                           End Sub)
        End Try
    End Sub

    ' Function 90, new, on its screen (frmFunctions, program 62): the row under the chosen type touched in its Function Type
    ' list is chosen, drawn highlighted with its name, and saved as the function's type.
    <Fact>
    Public Sub FunctionTypeTouchedOnItsScreenIsShownAndSaved()
        Dim lTouched As Long = -1
        Try
            Assert.True(m_objTill.OnUi(
                Sub()
                    Using objScreen As New frmFunctions
                        objScreen.LoadRecord(90, String.Empty)
                        Dim objList As RoundedListview = CType(objScreen.Controls.Find("lstFunctionType", True).First(), RoundedListview)
                        Dim objRow As Rectangle = HilightedRow(objList)
                        objRow.Offset(0, objRow.Height + 1)
                        Touch(objList, objRow)
                        lTouched = CLng(objList.SelectedItem.ItemData)
                        Assert.Equal(objRow.Top, HilightedRow(objList).Top)
                        objScreen.CloseDialog()
                    End Using
                End Sub, 10000))
            Dim objRec As New cFunctions
            Assert.True(objRec.Find("FunctionNo = 90"))
            Assert.True(lTouched > 0)
            Assert.Equal(lTouched, objRec.LongValue("FunctionType"))
            objRec.Close()
        Finally
            m_objTill.OnUi(Sub()
                               Using objScreen As New frmFunctions
                                   objScreen.LoadRecord(90, String.Empty)
                                   objScreen.DeleteRecord()
                               End Using
                           End Sub)
        End Try
    End Sub

    ''' <summary>The row of the list drawn in its highlight colour (at its right edge), which must hold text in its highlight text colour.</summary>
    Friend Shared Function HilightedRow(ByVal objList As RoundedListview) As Rectangle
        Dim objRow As New Rectangle(0, -1, objList.ClientSize.Width, 0)
        Dim bText As Boolean = False
        Using objBitmap As New Bitmap(objList.ClientSize.Width, objList.ClientSize.Height), g As Graphics = Graphics.FromImage(objBitmap)
            GetType(RoundedListview).GetMethod("DrawControl", NONPUBLIC).Invoke(objList, {g})
            For iY As Integer = 0 To objBitmap.Height - 1
                If objBitmap.GetPixel(objBitmap.Width - 3, iY).ToArgb() <> objList.HilightBackColour.ToArgb() Then Continue For
                If objRow.Y < 0 Then objRow.Y = iY
                objRow.Height = iY - objRow.Y + 1
                For iX As Integer = 0 To objBitmap.Width - 1
                    If objBitmap.GetPixel(iX, iY).ToArgb() = objList.HilightForeColour.ToArgb() Then bText = True
                Next
            Next
        End Using
        Assert.True(objRow.Height > 0)
        Assert.True(bText)
        Return objRow
    End Function

    <Fact>
    Public Sub TimeRestrictionAddedOnTheMediasScreenRefusesCashOutsideIt()
        ' Today only, from two hours on to three: now is outside it.
        Dim dtFrom As Date = Date.Now.AddHours(2)
        RestrictCash(dtFrom, dtFrom.AddHours(1), Date.Now.DayOfWeek)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Day.Keypad(m_objTill, "300")
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Cash", 3000))
            Assert.Equal("No Allowed Due To Time Restriction", Day.Answer(m_objTill, "OK"))
            Assert.Equal("Coffee 2.50; SUBTOTAL 2.50 = 2.50", Day.Journal(m_objTill))
        Finally
            Assert.True(New cTimeRestrictions().DeleteRestriction(cTimeRestrictionsRec.eNumRestrictionTypes.Media, 1))
        End Try
        ' The amount keyed is still there: with the restriction gone, cash takes it.
        Day.Press(m_objTill, "FunctionBar", "Cash")
        Assert.EndsWith("Cash 3.00; CHANGE 0.50 = 0.50", Day.Journal(m_objTill))
    End Sub

    ''' <summary>
    ''' Media 1 (cash) on its screen (frmMedias) with a time restriction added by its Add button (the times and the day
    ''' set on the restriction's screen, then its OK), then OK as its OK key does.
    ''' </summary>
    Private Sub RestrictCash(ByVal dtFrom As Date, ByVal dtTo As Date, ByVal eDay As DayOfWeek)
        Dim objMedias As frmMedias = Nothing
        m_objTill.OnUi(Sub()
                           objMedias = New frmMedias
                           objMedias.LoadRecord(1, String.Empty)
                       End Sub)
        Assert.False(Click(objMedias, "btnAddNewRestriction"))
        Dim objRestriction As frmChangeTimeRestriction = m_objTill.Dialog(Of frmChangeTimeRestriction)()
        m_objTill.OnUi(Sub()
                           CType(objRestriction.Controls.Find("txtStartTime", True)(0), InputBox).DateTimeValue = dtFrom
                           CType(objRestriction.Controls.Find("txtEndTime", True)(0), InputBox).DateTimeValue = dtTo
                           CType(objRestriction.Controls.Find("chk" & eDay.ToString(), True)(0), CheckBox).Checked = True
                       End Sub)
        Click(objRestriction, "btnOK")
        Assert.True(m_objTill.Closed(objRestriction))
        Dim bClosed As Boolean = m_objTill.OnUi(
            Sub()
                Assert.Equal(1, CType(objMedias.Controls.Find("lstRestrictions", True)(0), ListView).Items.Count)
                objMedias.CloseDialog()
                objMedias.Dispose()
            End Sub, 10000)
        Assert.True(bClosed)
    End Sub

    <Fact>
    Public Sub TerminalConfigurationSavedOnItsScreenIsItsRow()
        ProgrammingMode()
        Try
            Key(KeyboardControl.cButton.enumKeyTypes.Program, cProgramItems.enumProgramOptions.optConfiguration)
            Dim objConfig As frmConfig = m_objTill.Dialog(Of frmConfig)()
            m_objTill.OnUi(Sub()
                               objConfig.Controls.Find("txtDescription", True)(0).Text = "Front Till"
                               CType(objConfig.Controls.Find("comTillModel", True)(0), ComboBoxEx).SelectedItemData = cECRRec.eTillModels.Aurora
                           End Sub)
            Click(objConfig, "btnOK")
            Assert.True(m_objTill.Closed(objConfig))
            Dim objRow As New cTerminalConfig
            Assert.True(objRow.Find(String.Empty, True))
            Assert.Equal("Front Till", objRow.StringValue("EcrDescription"))
            Assert.Equal(CInt(cECRRec.eTillModels.Aurora), objRow.IntValue("TillModel"))
            objRow.Close()
            Assert.Equal(cECRRec.eTillModels.Aurora, gblOptions.cThisECR.EcrModel)
        Finally
            Assert.True(New cRecordset().Execute("UPDATE TerminalConfig SET EcrDescription = 'Till', TillModel = 0"))
            Dim objTerminal As New cTerminalConfig
            objTerminal.LoadEcrRec(m_objTill.AppPath, gblOptions.cThisECR)
            objTerminal.Close()
            Key(KeyboardControl.cButton.enumKeyTypes.MainMenuOptions, cMainMenuProgOptions.eOptions.SalesMode)
        End Try
    End Sub

    <Fact>
    Public Sub TablePlanSavedOnItsScreenIsItsLevelAndTables()
        ProgrammingMode()
        Try
            Assert.False(Key(KeyboardControl.cButton.enumKeyTypes.Program, cProgramItems.enumProgramOptions.OP_TABLE_PLAN))
            Assert.False(Click(m_objTill.Dialog(Of frmSelectProgram)(), "btnAddNew"))
            Day.Answer(m_objTill, "Clear", "9", "Enter")
            Dim objSetup As frmTablePlanSetup = m_objTill.Dialog(Of frmTablePlanSetup)()
            Dim objKeys As KeyboardControl = CType(objSetup.Controls.Find("KeyboardControl1", True)(0), KeyboardControl)
            Dim objAdd As KeyboardControl.cButton = Nothing
            m_objTill.OnUi(Sub()
                               objSetup.Controls.Find("txtDescription", True)(0).Text = "Garden"
                               objAdd = objKeys.GetKeys(1).Values.Cast(Of KeyboardControl.cButton).First(Function(k) k.KeyText = "Add New Table")
                           End Sub)
            ' Table 90 keyed on the table picker's keypad (it offers a number first).
            Assert.False(m_objTill.Press(objKeys, objAdd, 3000))
            Dim objPick As frmPickTableForPlan = m_objTill.Dialog(Of frmPickTableForPlan)()
            Dim objPad As Keypad = CType(objPick.Controls.Find("KeyPadControl1", True)(0), Keypad)
            For Each szKey As String In {"Clear", "9", "0", "Enter"}
                m_objTill.Press(objPad, objPad.GetKeys().Values.Cast(Of Keypad.Keypadkey).First(Function(k) k.Text = szKey), 3000)
            Next
            Assert.True(m_objTill.Closed(objPick))
            Click(objSetup, "btnOK")
            Assert.True(m_objTill.Closed(objSetup))
            Assert.Equal("Garden", New cTablePlanHead().FindCache(9).Description)
            Assert.Equal(1L, New cTablePlanDet().GetRecordCount("LevelNo = 9 AND TableNo = 90"))
        Finally
            Assert.True(New cRecordset().Execute("DELETE FROM TablePlanHead WHERE LevelNo = 9; DELETE FROM TablePlanDet WHERE LevelNo = 9"))
            m_objTill.OnUi(Sub()
                               For Each objList As frmSelectProgram In Application.OpenForms.OfType(Of frmSelectProgram)().ToArray()
                                   objList.Close()
                               Next
                           End Sub)
            Key(KeyboardControl.cButton.enumKeyTypes.MainMenuOptions, cMainMenuProgOptions.eOptions.SalesMode)
        End Try
    End Sub

    <Fact>
    Public Sub TaxRateSavedOnItsScreenIsWhatTheNextSaleUses()
        ' The rates are cached (as a sale before leaves them) before VAT is saved at 10 %.
        Assert.Equal(20.0, New cTaxRates().FindCache(1).TaxRate)
        Try
            SaveTaxRate("10")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.Equal(0.23, Math.Round(gblOptions.objCurrentTransaction.TaxTotal(True).TotalTax, 2))
            Day.Press(m_objTill, "FunctionBar", "Cash")
        Finally
            SaveTaxRate("20")
        End Try
    End Sub

    ' Tax group 1 (Eat In Group) beside seating area 1 (Bar): on program 114, Coffee's line chosen, Add Rule opens with
    ' the first tax group and area chosen, and its Save then the program's save the rule Bar = Eat In Group.
    <Fact>
    Public Sub TaxGroupLinkAddedWithItsFirstChoicesIsSaved()
        Dim objGroup As New cTaxGroupsHeader
        objGroup.AddNew()
        objGroup.SetFields("TaxGroupNo", 1)
        objGroup.SetFields("Description", "Eat In Group")
        Assert.True(objGroup.Update())
        objGroup.Close()
        ProgrammingMode()
        Try
            Key(KeyboardControl.cButton.enumKeyTypes.Program, cProgramItems.enumProgramOptions.eProgramTaxGroupLinks)
            Dim objLinks As frmTaxGroupLinks = m_objTill.Dialog(Of frmTaxGroupLinks)()
            m_objTill.OnUi(Sub()
                               Dim objTree As TreeView = CType(objLinks.Controls.Find("treeTaxGroupLinks", True)(0), TreeView)
                               objTree.SelectedNode = objTree.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).First(Function(n) n.Text = "101: Coffee")
                           End Sub)
            Assert.False(Click(objLinks, "btnaddRule"))
            Dim objAdd As frmTaxGroupLinksAdd = m_objTill.Dialog(Of frmTaxGroupLinksAdd)()
            Click(objAdd, "btnOK")
            Assert.True(m_objTill.Closed(objAdd))
            Click(objLinks, "btnOK")
            Assert.True(m_objTill.Closed(objLinks))
            Assert.Equal(1L, New cTaxGroupLinks().GetRecordCount("LinkType = 4 AND LinkTypeOffset = 101 AND SeatingArea = 1 AND TaxGroup = 1"))
        Finally
            Assert.True(New cTaxGroupLinks().DeleteALL())
            Assert.True(New cTaxGroupsHeader().DeleteALL())
            Key(KeyboardControl.cButton.enumKeyTypes.MainMenuOptions, cMainMenuProgOptions.eOptions.SalesMode)
        End Try
    End Sub

    ' Edit Terminal Config's key for the price level (its option ECRMode, as its dialog names it): Happy Hour (level 2) chosen
    ' in the dialog's list and OK set the terminal's price level at once, so Latte and its oat milk ring at level 2; level 1
    ' is chosen back after. The terminal's user-defined price levels are on meanwhile, so the clerk's level doesn't set the sale's.
    <Fact>
    Public Sub EditTerminalConfigSetsThePriceLevelItsDialogChooses()
        Const lFunction As Long = 7101
        Dim objFunctions As New cFunctions
        objFunctions.AddNew()
        objFunctions.Fields("FunctionNo") = lFunction
        objFunctions.Fields("Description") = "Price Level"
        objFunctions.Fields("FunctionType") = cFunctions.FunctionKey.eEditTerminalConfig
        objFunctions.Fields("DropDownValue1") = cECRRec.eChangeFlagOptions.ECRMode
        Assert.True(objFunctions.Update())
        objFunctions.RemoveCacheRec(lFunction)
        objFunctions.Close()
        Dim bUserLevels As Boolean = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.UserDefinedPriceLevels)
        gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.UserDefinedPriceLevels, True)
        Try
            ChoosePriceLevel(lFunction, 2)
            Day.Press(m_objTill, "MainKeyboard", "Latte")
            Day.Press(m_objTill, "MainKeyboard", "Oat Milk")
            Assert.Equal("Latte 2.40; Oat Milk 0.30 = 2.70", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            ChoosePriceLevel(lFunction, 1)
            gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.UserDefinedPriceLevels, bUserLevels)
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo = @p0", False, lFunction))
            objFunctions.RemoveCacheRec(lFunction)
        End Try
    End Sub

    ''' <summary>The Edit Terminal Config key lFunction pressed, the price level lLevel chosen in its dialog's list and OK clicked.</summary>
    Private Sub ChoosePriceLevel(ByVal lFunction As Long, ByVal lLevel As Long)
        Assert.False(Key(KeyboardControl.cButton.enumKeyTypes.FunctionKey, lFunction))
        Dim objDialog As frmEditTerminalConfigOptions = m_objTill.Dialog(Of frmEditTerminalConfigOptions)()
        Dim objList As RoundedListview = CType(objDialog.Controls.Find("RoundedListview1", True)(0), RoundedListview)
        m_objTill.OnUi(Sub() Assert.True(objList.SelectItemFromItemData(lLevel)))
        Click(objDialog, "btnOK")
        Assert.True(m_objTill.Closed(objDialog))
    End Sub

    ''' <summary>Tax rate 1 on its screen (frmTaxRates) at the rate given, then OK as its OK key does.</summary>
    Private Sub SaveTaxRate(ByVal szRate As String)
        Assert.True(m_objTill.OnUi(
            Sub()
                Using objScreen As New frmTaxRates
                    objScreen.LoadRecord(1, String.Empty)
                    objScreen.Controls.Find("txtRate", True).First().Text = szRate
                    objScreen.CloseDialog()
                End Using
            End Sub, 10000))
    End Sub

    ' A PLU options key's text typed on its edit screen, a character at a time as the window system sends them: letters go in.
    <Fact>
    Public Sub PluOptionsKeyTextTakesLetters()
        Dim szText As String = Nothing
        Assert.True(m_objTill.OnUi(Sub()
                                       Using objEdit As New frmEditPluOptionsKey(Nothing, Nothing, Nothing, 0)
                                           Dim objBox As Control = objEdit.Controls.Find("txtKeyText", True)(0)
                                           For Each chKey As Char In "Oat"
                                               GetType(Control).GetMethod("WndProc", NONPUBLIC).Invoke(objBox.Controls(0), {Message.Create(objBox.Controls(0).Handle, &H102, New IntPtr(AscW(chKey)), IntPtr.Zero)})
                                           Next
                                           szText = objBox.Text
                                       End Using
                                   End Sub, 10000))
        Assert.Equal("Oat", szText)
    End Sub

    ' A credit refusal reason (4201) and a refund reason (4202): the refusal reasons' enquiry lists the refusal reason alone, by its text.
    <Fact>
    Public Sub RefusalReasonsEnquiryListsTheRefusalReasons()
        Assert.True(New cReasonCodes().UpdateReason(cReasonCodes.eReasonCodes.eCreditRefusalReasons, 4201, "Card Declined", False))
        Assert.True(New cReasonCodes().UpdateReason(cReasonCodes.eReasonCodes.RefundReasons, 4202, "Faulty", False))
        Try
            Dim objListed As New List(Of String)
            Assert.True(m_objTill.OnUi(Sub()
                                           Using objEnquiry As New frmEnquiry(frmEnquiry.eEnquiryType.eRefusalReasons, gblOptions.cThisECR, -1, 0, False, False, Nothing)
                                               For Each objItem As RoundedListview.RoundedListViewItem In CType(objEnquiry.Controls.Find("RoundedListview1", True)(0), RoundedListview).GetItems()
                                                   objListed.Add(CStr(objItem.Item(2, 1)))
                                               Next
                                           End Using
                                       End Sub, 10000))
            Assert.Equal({"Card Declined"}, objListed)
        Finally
            Assert.True(New cRecordset().Execute("DELETE FROM ReasonCodes WHERE ReasonNo IN (4201, 4202)"))
            Call New cReasonCodes().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' Tax group 1 (Eat In Group): the tax rules' enquiry lists it by its number and text.
    <Fact>
    Public Sub TaxRulesEnquiryListsTheTaxGroups()
        Dim objGroup As New cTaxGroupsHeader
        objGroup.AddNew()
        objGroup.SetFields("TaxGroupNo", 1)
        objGroup.SetFields("Description", "Eat In Group")
        Assert.True(objGroup.Update())
        objGroup.Close()
        Try
            Dim objListed As New List(Of String)
            Assert.True(m_objTill.OnUi(Sub()
                                           Using objEnquiry As New frmEnquiry(frmEnquiry.eEnquiryType.eTaxRules, gblOptions.cThisECR, -1, 0, False, False, Nothing)
                                               For Each objItem As RoundedListview.RoundedListViewItem In CType(objEnquiry.Controls.Find("RoundedListview1", True)(0), RoundedListview).GetItems()
                                                   objListed.Add(CStr(objItem.Item(1, 1)) & " " & CStr(objItem.Item(2, 1)) & " " & CStr(objItem.ItemData))
                                               Next
                                           End Using
                                       End Sub, 10000))
            Assert.Equal({"1 Eat In Group 1"}, objListed)
        Finally
            Assert.True(New cTaxGroupsHeader().DeleteALL())
        End Try
    End Sub

    ' Global settings' cash drawer group, its Test button clicked: the drawer test opens.
    <Fact>
    Public Sub CashDrawerSettingsTestOpensTheDrawerTest()
        Dim objScreen As frmGlobalSettings = Nothing
        m_objTill.OnUi(Sub()
                           objScreen = New frmGlobalSettings
                           objScreen.LoadRecord(cGlobalSettings.eGlobalSettingsType.eCashDrawer, String.Empty)
                       End Sub)
        Try
            Assert.False(Click(objScreen, "btnTest"))
            Dim objTest As frmTestDrawer = m_objTill.Dialog(Of frmTestDrawer)()
            m_objTill.OnUi(Sub() objTest.Close())
            Assert.True(m_objTill.Closed(objTest))
        Finally
            m_objTill.OnUi(Sub() objScreen.Dispose())
        End Try
    End Sub
End Class
