''' <summary>The clerks: number, name, sign-on, swipe card and Dallas key codes, security levels, drawer and terminal restrictions, job codes and rates.</summary>
Public Class cClerk
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cClerkRec)(Function() New cClerk, Function(objRec) objRec.ClerkID, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("Clerks")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.Clerks, .Description = "Clerks", .SetupForm = "frmClerk", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "ClerkID"
    End Sub

    ''' <summary>The fields the clerk list can be filtered by (security level, till location).</summary>
    Public ReadOnly Property ClerkFilterFields() As ArrayList
        Get
            Return New ArrayList From {New cFilterField With {.m_szFieldName = "SecurityLevel", .m_szDesc = "Security Level"},
                                       New cFilterField With {.m_szFieldName = "OnlyAllowedOnPosLocation", .m_szDesc = "Location"}}
        End Get
    End Property

    ''' <summary>
    ''' Lists the clerks whose security level is lSecurityLevel or above (0 lists all) and, with a filter field,
    ''' whose szFilterField is szFilterValue: column 1 the clerk number, 2 the name, ItemData the number.
    ''' </summary>
    Public Sub InitProgramViewWithSecurity(ByVal objList As CustomControl.RoundedListview, ByVal eProgNo As cProgramItems.enumProgramOptions,
                                           ByVal szFilterField As String, ByVal szFilterValue As String, ByVal szAppPath As String, ByVal lSecurityLevel As Long)
        objList.ClearItems()
        Dim objRs As New cClerk
        objRs.OrderBy = "ClerkID"
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim bShow As Boolean = objRs.LongValue("SecurityLevel") >= lSecurityLevel
                If bShow AndAlso Not String.IsNullOrEmpty(szFilterField) Then bShow = String.Equals(objRs.GetField(szFilterField, String.Empty).ToString(), If(szFilterValue, String.Empty), StringComparison.OrdinalIgnoreCase)
                If bShow Then
                    Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, objRs.LongValue("ClerkID"))
                    objItem.SetItem(2, 1, objRs.StringValue("Description"))
                    objItem.ItemData = objRs.LongValue("ClerkID")
                    objList.AddItem(objItem)
                End If
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
    End Sub

    ''' <summary>Deletes the current row (a clerk); False when there is none.</summary>
    Public Function Delete() As Boolean
        If EOF Then Return False
        Dim lClerkID As Long = LongValue("ClerkID")
        m_objCache.Clear()
        Return Query("DELETE FROM " & TableName & " WHERE ClerkID=@p0", False, lClerkID)
    End Function

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lClerkID As Long) As cClerkRec
        Return m_objCache.Find(lClerkID)
    End Function

    ''' <summary>The clerks by number.</summary>
    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    ''' <summary>The first clerk that matches, or Nothing.</summary>
    Private Function FindFirst(ByVal fnMatch As Func(Of cClerkRec, Boolean)) As cClerkRec
        For Each objRec As cClerkRec In m_objCache.Items.Values
            If fnMatch(objRec) Then Return objRec
        Next
        Return Nothing
    End Function

    ''' <summary>Opens the row of clerk lClerkID for editing; False when there is none.</summary>
    Public Function FindClerk(ByVal lClerkID As Long) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE ClerkID=@p0", False, lClerkID) AndAlso Not EOF
    End Function

    ''' <summary>The clerk with the sign-on code (0 finds none).</summary>
    Public Function FindClerkBySignOnCode(ByVal lSignOnCode As Long) As cClerkRec
        If lSignOnCode = 0 Then Return Nothing
        Return FindFirst(Function(objRec) objRec.SignOnCode = lSignOnCode)
    End Function

    Public Function FindClerkBySwipeCardCode(ByVal szCode As String) As cClerkRec
        If String.IsNullOrEmpty(szCode) Then Return Nothing
        Return FindFirst(Function(objRec) String.Equals(objRec.SwipeCardCode, szCode, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function FindClerkByDallasCode(ByVal szCode As String) As cClerkRec
        If String.IsNullOrEmpty(szCode) Then Return Nothing
        Return FindFirst(Function(objRec) String.Equals(objRec.DallasCode, szCode, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The sign-on code of the engineer clerk (0 when the table holds none).</summary>
    Public Shared Function EngineerCode() As Long
        Dim objRec As cClerkRec = New cClerk().FindCache(cClerkRec.ENGINEER_CLERK)
        If objRec Is Nothing Then Return 0
        Return objRec.SignOnCode
    End Function

    ''' <summary>Lists the clerks after szNoneText (ItemData 0); ItemData is the clerk number.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        InitComboWithSecurity(objCombo, 0, szNoneText)
    End Sub

    ''' <summary>Lists the clerks whose security level is lSecurityLevel or above (0 lists all).</summary>
    Public Sub InitComboWithSecurity(ByVal objCombo As CustomControl.ComboBoxEx, ByVal lSecurityLevel As Long, Optional ByVal szNoneText As String = "")
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cClerkRec In m_objCache.Items.Values
            If objRec.m_lSecurityLevel >= lSecurityLevel Then AddComboItem(objCombo.Items, objRec.ClerkNumberAndName, objRec.ClerkID)
        Next
    End Sub

    ''' <summary>Lists the clerks (number, name) in a ListView or ListBoxEx.</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        For Each objRec As cClerkRec In m_objCache.Items.Values
            AddListItem(objList, objRec.ClerkID, objRec.Description)
        Next
    End Sub

    ''' <summary>
    ''' Moves the code read by eMethod (a Dallas key, a swipe card, else the sign-on PIN) from clerk lFromClerk
    ''' to clerk lToClerk, leaving lFromClerk without one.
    ''' </summary>
    Public Function SwapSignOn(ByVal lFromClerk As Long, ByVal lToClerk As Long, ByVal eMethod As cKeyboardWedge.ReaderTypes) As Boolean
        Dim szColumn As String = "SignOnCode"
        If eMethod = cKeyboardWedge.ReaderTypes.Dallas Then szColumn = "DallasCode"
        If eMethod = cKeyboardWedge.ReaderTypes.Mag1 OrElse eMethod = cKeyboardWedge.ReaderTypes.Mag2 Then szColumn = "SwipeCardCode"
        Dim objRs As New cClerk
        If Not MoveToRow(objRs, "ClerkID", lFromClerk) Then Return False
        Dim objCode As Object = objRs.Fields(szColumn)
        objRs.SetFields(szColumn, If(szColumn = "SignOnCode", CObj(0L), CObj(String.Empty)))
        Dim bOK As Boolean = objRs.Update() AndAlso MoveToRow(objRs, "ClerkID", lToClerk)
        If bOK Then
            objRs.SetFields(szColumn, objCode)
            bOK = objRs.Update()
        End If
        objRs.Close()
        m_objCache.Clear()
        Return bOK
    End Function

End Class
