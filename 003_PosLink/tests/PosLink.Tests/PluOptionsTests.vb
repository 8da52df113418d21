Imports System.Reflection

''' <summary>
''' The PLU options screen: a sandwich's options list (Plain by default, Cheese or Ham instead) opened
''' by the PLU Options key on its line; an option pressed only chooses, OK adds it under the sandwich; an option whose PLU
''' is gone adds nothing, and OK still leaves the screen.
''' </summary>
<Collection("Till")>
Public Class PluOptionsTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
    End Sub

    Private Shared Sub Add(ByVal objTable As cRecordset, ByVal ParamArray arrFields() As Object)
        objTable.AddNew()
        For iField As Integer = 0 To arrFields.Length - 1 Step 2
            objTable.SetFields(CStr(arrFields(iField)), arrFields(iField + 1))
        Next
        Assert.True(objTable.Update())
        objTable.Close()
    End Sub

    Private Sub PressKey(ByVal eType As KeyboardControl.cButton.enumKeyTypes, ByVal lOffset As Long)
        m_objTill.Press(m_objTill.Ctl("NumericKeyboard"), New KeyboardControl.cButton With {.KeyType = eType, .KeyOffset = lOffset})
    End Sub

    ''' <summary>A press on the options screen at (x, y) of the control, as a click reaches it.</summary>
    Private Sub Tap(ByVal objList As ButtonOptionsList, ByVal fnPoint As Func(Of Point))
        m_objTill.OnUi(Sub()
                           Dim objPoint As Point = fnPoint()
                           GetType(ButtonOptionsList).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objList, {New MouseEventArgs(MouseButtons.Left, 1, objPoint.X, objPoint.Y, 0)})
                       End Sub)
    End Sub

    <Fact>
    Public Sub AnOptionChosenThenOKIsAddedUnderThePluAndTheSaleGoesOn()
        Add(New cClerkSecurity, "ID", 71, "Description", "Options", "SecurityLevel", 71, "KeyboardLevel", 1, "PriceLevel", 1)
        Add(New cClerk, "ClerkID", 71, "Description", "Olive", "SecurityLevel", 71, "SignOnCode", 71)
        Add(New cFunctions, "FunctionNo", 71, "Description", "Clerk Logon", "FunctionType", CInt(cFunctions.FunctionKey.eClerkLogon))
        Add(New cFunctions, "FunctionNo", 72, "Description", "PLU Options", "FunctionType", CInt(cFunctions.FunctionKey.ePLUOptions))
        Add(New cPlu, "PLUNo", 7110, "Description", "Sandwich", "SalesGroupNo", 1, "PluOptionsList", 71)
        For Each arrPlu As Object() In New Object()() {New Object() {7104, "Plain", 0.0}, New Object() {7105, "Cheese", 0.5}, New Object() {7106, "Ham", 0.7}}
            Add(New cPlu, "PLUNo", arrPlu(0), "Description", arrPlu(1), "SalesGroupNo", 1)
            Add(New cPluPrices, "PLUNo", arrPlu(0), "Price", arrPlu(2), "CondimentPrice", arrPlu(2), "PriceLevel", 1, "ModifierNo", 1)
        Next
        Add(New cPluPrices, "PLUNo", 7110, "Price", 4.0, "CondimentPrice", 0.0, "PriceLevel", 1, "ModifierNo", 1)
        Add(New cCondimentOptionsHeader, "Offset", 71, "Description", "Fillings")
        Add(New cCondimentOptionsSections, "Offset", 71, "SectionNo", 1, "Description", "Filling", "Flags1", 0, "FreeItems", 0)
        For Each arrKey As Object() In New Object()() {New Object() {1, "Plain", 7104, True}, New Object() {2, "Cheese", 7105, False}, New Object() {3, "Ham", 7106, False}}
            Add(New cCondimentOptionsDetail, "Offset", 71, "SectionNo", 1, "RowNo", 1, "ButtonNo", arrKey(0), "KeyText", arrKey(1), "KeyOffset", arrKey(2),
                "KeysRight", 1, "IsDefault", arrKey(3), "GroupGUID", "g71", "Modifier", 1, "Factor", 0, "Flags1", 0)
        Next
        For Each objType As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(objType), cRecordset).RemoveCacheRec(Nothing)
        Next

        If gblOptions.objCurrentClerk Is Nothing OrElse gblOptions.objCurrentClerk.ClerkID <= 0 Then
            m_objTill.OnUi(Sub() CType(m_objTill.Ctl("NumericKeyboard"), KeyboardControl).QtyText = "71")
            PressKey(KeyboardControl.cButton.enumKeyTypes.FUNCTION_KEY, 71)
        End If
        PressKey(KeyboardControl.cButton.enumKeyTypes.PLU, 7110)
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        m_objTill.OnUi(Sub() objJournal.SelectItem(objJournal.Items.Cast(Of CustomJournal.CJournalItem).Last().VisibleKey))
        PressKey(KeyboardControl.cButton.enumKeyTypes.FUNCTION_KEY, 72)
        Assert.Equal(eMode.ePluOptions, m_objTill.Engine.CurrentMode)

        ' Cheese: the second button of the section's first row, under the section's title.
        Dim objList As ButtonOptionsList = CType(m_objTill.Ctl("ButtonOptionsList1"), ButtonOptionsList)
        Tap(objList, Function() New Point(CInt(objList.ClientSize.Width / objList.Cols * 1.5), CInt(objList.HeaderItemHeight + objList.ListItemHeight / 2)))
        Assert.Equal(eMode.ePluOptions, m_objTill.Engine.CurrentMode)
        ' OK: the screen's last key, at its bottom right.
        Tap(objList, Function() New Point(CInt(objList.ClientSize.Width - objList.ClientSize.Width / objList.Cols / 2), CInt(objList.ClientSize.Height - objList.ListItemHeight / 2)))

        Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
        Dim szLast As String = Nothing
        m_objTill.OnUi(Sub() szLast = String.Join("; ", objJournal.Items.Cast(Of CustomJournal.CJournalItem).Reverse().Take(2).Reverse().Select(
            Function(o) o.Description & " " & o.Items.Values.Cast(Of CustomJournal.CJournalItem.cItem).Sum(Function(i) Val(i.Value)).ToString("0.00"))))
        Assert.Equal("Sandwich 4.00; Cheese 0.50", szLast)

        ' Cheese's PLU gone from the PLU file: on another sandwich, Cheese then OK adds no line for it and leaves the options; the
        ' sandwich stays on the sale.
        Assert.True(New cRecordset().Execute("DELETE FROM PLUS WHERE PLUNo = 7105"))
        Call New cPlu().RemoveCacheRec(Nothing)
        PressKey(KeyboardControl.cButton.enumKeyTypes.PLU, 7110)
        m_objTill.OnUi(Sub() objJournal.SelectItem(CType(objJournal.Items(objJournal.Items.Count - 1), CustomJournal.CJournalItem).VisibleKey))
        PressKey(KeyboardControl.cButton.enumKeyTypes.FUNCTION_KEY, 72)
        Tap(objList, Function() New Point(CInt(objList.ClientSize.Width / objList.Cols * 1.5), CInt(objList.HeaderItemHeight + objList.ListItemHeight / 2)))
        Tap(objList, Function() New Point(CInt(objList.ClientSize.Width - objList.ClientSize.Width / objList.Cols / 2), CInt(objList.ClientSize.Height - objList.ListItemHeight / 2)))
        Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
        m_objTill.OnUi(Sub() szLast = CType(objJournal.Items(objJournal.Items.Count - 1), CustomJournal.CJournalItem).Description)
        Assert.Equal("Sandwich", szLast)
    End Sub

    ''' <summary>
    ''' A list of lines kept under a text field's value (cListHandler, as the PLU's variants and the room site's codes
    ''' are kept under a number): the lines under "Bar 71" are listed, and a line added is saved under it.
    ''' </summary>
    <Fact>
    Public Sub ALineListUnderATextValueListsAndSavesItsLines()
        Add(New cRoomSiteChargeCodes, "Description", "Bar 71", "RezChargeCode", "B1")
        Add(New cRoomSiteChargeCodes, "Description", "Food 71", "RezChargeCode", "F1")
        Try
            Using objView As New ListView
                Dim objList As New cListHandler(New cRoomSiteChargeCodes, "RezChargeCode", objView, Nothing, Nothing)
                objList.SetCol(1, "Code", "RezChargeCode", 100, HorizontalAlignment.Left)
                objList.LoadListView(New cListHandler.FieldDef() {New cListHandler.FieldDef("Description", "Bar 71", True)})
                Assert.Equal(1, objList.Rows)
                Assert.Equal("B1", objView.Items(0).Text)
                Dim objLine As New cListHandler.cListItemRec
                objLine.AddColItem(1, "B2")
                objList.AddListItem(objLine)
                Assert.True(objList.SaveListView())
            End Using
            Dim objCodes As New cRoomSiteChargeCodes
            Assert.True(objCodes.Open("SELECT * FROM RoomSiteChargeCodes WHERE Description = 'Bar 71' ORDER BY RezChargeCode", False))
            Dim szCodes As String = String.Empty
            Do Until objCodes.EOF
                szCodes &= objCodes.StringValue("RezChargeCode") & " "
                objCodes.MoveNext()
            Loop
            objCodes.Close()
            Assert.Equal("B1 B2 ", szCodes)
        Finally
            Assert.True(New cRecordset().Execute("DELETE FROM RoomSiteChargeCodes WHERE Description IN ('Bar 71', 'Food 71')"))
        End Try
    End Sub
End Class
