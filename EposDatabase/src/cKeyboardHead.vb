''' <summary>
''' Reads the heads of keyboards of every kind from the KeyboardHead table, caches them and lists
''' them by kind for setup screens. One shared cache holds the heads keyed by kind and number, so
''' different kinds may reuse the same keyboard number. FindCache answers from that cache, while
''' Find queries the table and leaves its rows open on this recordset. OfType filters and sorts the
''' cached heads for InitCombo and InitListView. The constructor registers one program entry per
''' kind of keyboard, each limited to that kind by a KeyboardType where clause.
''' </summary>
Public Class cKeyboardHead
    Inherits cRecordset

    ''' <summary>
    ''' Keyed through HeadKey, so keyboard 5 of MainKeyboard (0) and keyboard 5 of kbPayments (10)
    ''' are the separate entries "0:5" and "10:5".
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cKeyboardHeadRec)(Function() New cKeyboardHead, Function(objRec) HeadKey(objRec.m_eKeyboardType, objRec.m_KeyboardNo), Sub(objRec, objRs) objRec.InitFromDatabase(objRs), True)

    Public Sub New()
        MyBase.New("KeyboardHead")
        ' Each where clause compares KeyboardType with the kind's integer, for example
        ' KeyboardType=0 here and KeyboardType=10 for payment keyboards.
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.KeyboardLevels, .Description = "Main Keyboards", .SetupForm = "frmMainKeyboardSetup", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "KeyboardType=" & CInt(cKeyboardHeadRec.eKeyBoardType.MainKeyboard)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.BottomKeyboard, .Description = "Quick Service Keyboards", .SetupForm = "frmQuickServiceKeyboardSetup", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "KeyboardType=" & CInt(cKeyboardHeadRec.eKeyBoardType.QuickServiceKeyboard)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramMainMenuKeyboard, .Description = "Main Menu Keyboards", .SetupForm = "frmMainMenuKeyboardSetup", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "KeyboardType=" & CInt(cKeyboardHeadRec.eKeyBoardType.eMainMenu)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPaymentsKeyboard, .Description = "Payment Keyboards", .SetupForm = "frmPaymentsKeyboardSetup", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "KeyboardType=" & CInt(cKeyboardHeadRec.eKeyBoardType.kbPayments)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramReportsKeyboard, .Description = "Report Keyboards", .SetupForm = "frmReportKeyboardSetup", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "KeyboardType=" & CInt(cKeyboardHeadRec.eKeyBoardType.eMenusButtonsKeyboard)})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramProgramKeyboard, .Description = "Program Keyboards", .SetupForm = "frmProgramKeyboardSetup", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True, .szWhereClause = "KeyboardType=" & CInt(cKeyboardHeadRec.eKeyBoardType.Mbrs)})
        m_szOffsetField = "KeyboardNo"
    End Sub

    ''' <summary>
    ''' The colon keeps keys apart that plain joining would merge: kind 1 keyboard 23 gives "1:23"
    ''' and kind 12 keyboard 3 gives "12:3", both "123" without it.
    ''' </summary>
    Private Shared Function HeadKey(ByVal eType As cKeyboardHeadRec.eKeyBoardType, ByVal lKeyboardNo As Long) As String
        Return CInt(eType) & ":" & lKeyboardNo
    End Function

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    ''' <summary>
    ''' The key passed is ignored; any change empties the whole cache.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The head of a keyboard of the kind, Nothing when there is none.</summary>
    Public Function FindCache(ByVal eType As cKeyboardHeadRec.eKeyBoardType, ByVal lKeyboardNo As Long) As cKeyboardHeadRec
        Return m_objCache.Find(HeadKey(eType, lKeyboardNo))
    End Function

    ''' <summary>Opens the head of a keyboard of the kind (every one of the kind for -1); True when one is found.</summary>
    Public Overloads Function Find(ByVal lKeyboardNo As Long, ByVal eType As cKeyboardHeadRec.eKeyBoardType, ByVal bReadOnly As Boolean) As Boolean
        ' A negative keyboard number makes the second test true for every row, so -1 opens all
        ' keyboards of the kind in number order; False comes both from a failed query and from no
        ' matching row.
        Return Query("SELECT * FROM KeyboardHead WHERE KeyboardType = @p0 AND (@p1 < 0 OR KeyboardNo = @p1) ORDER BY KeyboardNo", bReadOnly, eType, lKeyboardNo) AndAlso Not EOF
    End Function

    ''' <summary>The keyboards of the kind, by number.</summary>
    Private Function OfType(ByVal eType As cKeyboardHeadRec.eKeyBoardType) As IEnumerable(Of cKeyboardHeadRec)
        ' Sorting here gives the lists number order whatever order the cache holds its entries in.
        Return m_objCache.Items.Values.Cast(Of cKeyboardHeadRec).Where(Function(objRec) objRec.m_eKeyboardType = eType).OrderBy(Function(objRec) objRec.m_KeyboardNo)
    End Function

    ''' <summary>Lists the keyboards of the kind after szNoneText (ItemData 0); ItemData is the keyboard number.</summary>
    Public Sub InitCombo(ByVal eType As cKeyboardHeadRec.eKeyBoardType, ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cKeyboardHeadRec In OfType(eType)
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_KeyboardNo)
        Next
    End Sub

    ''' <summary>Lists the keyboards of the kind (number, description) in a ListView or ListBoxEx.</summary>
    Public Sub InitListView(ByVal eType As cKeyboardHeadRec.eKeyBoardType, ByVal objList As Object)
        StartList(objList)
        For Each objRec As cKeyboardHeadRec In OfType(eType)
            AddListItem(objList, objRec.m_KeyboardNo, objRec.Description)
        Next
    End Sub

    ''' <summary>
    ''' With no values given, eKB1 is 0 and eKB4 is 1.
    ''' </summary>
    Public Enum eKeyBoardType
        eKB1
        eKB4
    End Enum

    Public Enum eKeyboardTypes
        ManagedCondiment
    End Enum

End Class
