''' <summary>The printing groups (PrintingGroups table) that order and head the lines of kitchen tickets, and their cache.</summary>
Public Class cPrintGroup
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPrintGroupRec)(Function() New cPrintGroup, Function(objRec) objRec.m_lPrintGroupNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("PrintingGroups")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPrintingGroups, .Description = "Printing Groups", .SetupForm = "frmPrintingGroups", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "PrintGroupNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public ReadOnly Property CacheCount As Integer
        Get
            Return m_objCache.Items.Count
        End Get
    End Property

    Public Function FindCache(ByVal lPrintGroupNo As Long) As cPrintGroupRec
        Return m_objCache.Find(lPrintGroupNo)
    End Function

    ''' <summary>The group numbered next above lPrintGroupNo, or Nothing when there is none.</summary>
    Public Function FindNextHighestGroup(ByVal lPrintGroupNo As Long) As cPrintGroupRec
        For Each objRec As cPrintGroupRec In m_objCache.Items.Values
            If objRec.m_lPrintGroupNo > lPrintGroupNo Then Return objRec
        Next
        Return Nothing
    End Function

    ''' <summary>The groups in the order they print (PrintOrder, then number).</summary>
    Public ReadOnly Property PrintOrderCache As ArrayList
        Get
            Dim arrGroups As New ArrayList(m_objCache.Items.Values)
            arrGroups.Sort(New cPrintOrderComparer)
            Return arrGroups
        End Get
    End Property

    Private Class cPrintOrderComparer
        Implements IComparer

        Public Function Compare(ByVal objX As Object, ByVal objY As Object) As Integer Implements IComparer.Compare
            Dim objA As cPrintGroupRec = CType(objX, cPrintGroupRec)
            Dim objB As cPrintGroupRec = CType(objY, cPrintGroupRec)
            If objA.m_lPrintOrder <> objB.m_lPrintOrder Then Return objA.m_lPrintOrder.CompareTo(objB.m_lPrintOrder)
            Return objA.m_lPrintGroupNo.CompareTo(objB.m_lPrintGroupNo)
        End Function

    End Class

    ''' <summary>Lists the groups (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cPrintGroupRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lPrintGroupNo)
        Next
    End Sub

    ''' <summary>Names the bits of a group's Flags1 (how its heading prints).</summary>
    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        SetFlagTexts(objFlags, New String() {"Print Double Height", "Print Double Width", "Print In Red", "Print In Bold"})
    End Sub

End Class
