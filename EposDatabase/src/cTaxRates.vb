''' <summary>The tax rates (TaxRates table) and their cache.</summary>
Public Class cTaxRates
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cTaxRatesRec)(Function() New cTaxRates, Function(objRec) objRec.m_lTaxNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("TaxRates")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTaxRates, .Description = "Tax Rates", .SetupForm = "frmTaxRates", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "TaxNo"
    End Sub

    ''' <summary>Reads the tax rates again into the cache.</summary>
    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lTaxNo As Long) As cTaxRatesRec
        Return m_objCache.Find(lTaxNo)
    End Function

    ''' <summary>The tax rates by number.</summary>
    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    ''' <summary>Lists the tax rates (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cTaxRatesRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.Description, objRec.m_lTaxNo)
        Next
    End Sub

    ''' <summary>Adds a line for each tax rate under a tax group links tree's PLU tax code header.</summary>
    Public Sub InitTree(ByVal objTree As CustomControl.TriStateTreeViewEx, ByVal objNodes As TreeNodeCollection, ByVal eState As CustomControl.CheckBoxState)
        For Each objRec As cTaxRatesRec In m_objCache.Items.Values
            objTree.AddTreeNode(objNodes, objRec.m_lTaxNo & ": " & objRec.Description, 0, eState, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_LINE, cTaxGroupLinks.eLinkType.TaxRateNode, -1, -1, 0, objRec.m_lTaxNo))
        Next
    End Sub

End Class
