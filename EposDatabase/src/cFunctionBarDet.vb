Public Class cFunctionBarDet
    Inherits cKeyboardDet

    ''' <summary>The push keys of the standard keyboard bar: its columns by rows, one a condiment list.</summary>
    Private Const STANDARD_ROWS As Integer = 6

    Public Sub New()
        MyBase.New("FunctionBarDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.FunctionKey, .Description = "Function Bar Keys", .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "KeyboardNo"
    End Sub

    ''' <summary>
    ''' The standard keyboard bar built afresh (not read from the table): a push key at each place of the bar,
    ''' numbered in turn, whose text comes from the condiment list of that number.
    ''' </summary>
    Public Function InitStandardBar(ByVal eBarType As eFunctionBarTypes, ByVal sFontSize As Single) As cKeyboardDetCache
        Dim objBar As New cKeyboardDetCache With {.m_lKeyboardNo = eBarType}
        For iRow As Integer = 1 To STANDARD_ROWS
            For iCol As Integer = 1 To cGlobalFlags.FunctionCols
                objBar.Add(New cKeyboardDetRec With {.m_KeyboardNo = eBarType, .m_PageNo = 1, .m_KeyCol = iCol, .m_KeyRow = iRow, .m_FontSize = sFontSize,
                    .m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eCmdPushKey, .m_KeyOffset = (iRow - 1) * cGlobalFlags.FunctionCols + iCol,
                    .m_KeyColour = cGlobalOptions.GetOption().m_ButtonColour.ToArgb(), .m_TextColour = cGlobalOptions.GetOption().m_ButtonTextColour.ToArgb()})
            Next
        Next
        Return objBar
    End Function

    ''' <summary>Lists the pages of a bar (number, "Page n") for choosing a terminal's start page.</summary>
    Public Sub InitPageList(ByVal objList As CustomControl.RoundedListview, ByVal eBarType As eFunctionBarTypes, ByVal szAppPath As String)
        StartList(objList)
        Dim objBar As cKeyboardDetCache = FindCache(eBarType)
        If objBar Is Nothing Then Return
        For Each iPage As Integer In objBar.m_CollPages.Values.Select(Function(objKey) objKey.m_PageNo).Distinct().OrderBy(Function(i) i)
            AddListItem(objList, iPage, cUsrTxt.Txt("Page") & " " & iPage)
        Next
    End Sub

    Public Enum eFunctionBarTypes
        eFunctionBar
        eGENERAL
        eMainFunctionBar
        ePluCondiment
        eSalesMode = SalesMode
        eTablePlan_Default = 5
        FloorPlan
        ftOther
        ftSmallDeviceMainFunctionBar
        ftSmallDeviceSecondFunctionBar_F2
        ftStandardKeyboard
        PaymentScreen
        QuickKeys
        Sales
        SalesMode
        TablePlan
    End Enum

End Class