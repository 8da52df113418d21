''' <summary>The PLUs (Plus table): the cache of PLU records and the lists of PLUs the programming screens show.</summary>
Public Class cPlu
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPluRec)(Function() New cPlu, Function(objRec) objRec.m_lPluNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("Plus")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLUs", .SetupForm = "frmPlus", .HasOffsets = True, .CanSend = True, .CanAddTo = True})
        m_szOffsetField = "PLUNo"
    End Sub

    ''' <summary>Reads the PLUs again into the cache.</summary>
    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal lPluNo As Long) As cPluRec
        Return m_objCache.Find(lPluNo)
    End Function

    ''' <summary>The PLU a barcode belongs to, or Nothing.</summary>
    Public Function FindCacheBarCode(ByVal szBarCode As String) As cPluRec
        Dim objBarcode As cBarcodeRec = New cBarcodes().FindCache(szBarCode)
        If objBarcode Is Nothing Then Return Nothing
        Return FindCache(objBarcode.m_lPluNo)
    End Function

    ''' <summary>Every PLU, in PLU number order.</summary>
    Public Function GetCache() As cPluRec()
        Dim arrRecs(m_objCache.Items.Count - 1) As cPluRec
        m_objCache.Items.Values.CopyTo(arrRecs, 0)
        Return arrRecs
    End Function

    ''' <summary>The PLU's description, or "" when there is no such PLU.</summary>
    Public Function GetDescription(ByVal lPluNo As Long) As String
        Dim objRec As cPluRec = FindCache(lPluNo)
        If objRec Is Nothing Then Return String.Empty
        Return objRec.Description
    End Function

    Public Function GetLongValue(ByVal szField As String) As Long
        Return LongValue(szField)
    End Function

    ''' <summary>Lists the PLUs (ItemData their number), after szNoneText (ItemData 0) when it is given.</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, Optional ByVal szNoneText As String = "")
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cPluRec In m_objCache.Items.Values
            AddComboItem(objCombo.Items, objRec.DescriptionWithNumber, objRec.m_lPluNo)
        Next
    End Sub

    ''' <summary>
    ''' Lists the PLUs of a sales group (every group when iSalesGroup is 0 or less), by number or by description,
    ''' with their price at iPriceLevel when bShowPrice.
    ''' </summary>
    Public Sub InitListView(ByVal objList As Object, Optional ByVal iSalesGroup As Integer = 0, Optional ByVal bSortByNumber As Boolean = True, Optional ByVal bShowPrice As Boolean = False, Optional ByVal iPriceLevel As Integer = 1)
        Dim arrRecs As New List(Of cPluRec)
        For Each objRec As cPluRec In m_objCache.Items.Values
            If iSalesGroup <= 0 OrElse objRec.m_iSalesGroup = iSalesGroup Then arrRecs.Add(objRec)
        Next
        If Not bSortByNumber Then arrRecs.Sort(Function(objA, objB) String.Compare(objA.Description, objB.Description, StringComparison.CurrentCultureIgnoreCase))
        StartList(objList)
        Dim objRounded As CustomControl.RoundedListview = TryCast(objList, CustomControl.RoundedListview)
        If objRounded Is Nothing Then
            For Each objRec As cPluRec In arrRecs
                AddListItem(objList, objRec.m_lPluNo, objRec.Description)
            Next
            Return
        End If
        bShowPrice = bShowPrice AndAlso iPriceLevel > 0
        objRounded.ClearCols()
        objRounded.AddCol(1, 1, "0000000", StringAlignment.Near, cUsrTxt.Txt("Plu"))
        objRounded.AddCol(2, 1, "WWWWWWWWWWWWWWWWWWWW", StringAlignment.Near, cUsrTxt.Txt("Description"))
        If bShowPrice Then objRounded.AddCol(3, 1, "000000.00", StringAlignment.Far, cUsrTxt.Txt("Price"))
        Dim objPrices As New cPluPrices
        For Each objRec As cPluRec In arrRecs
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            objItem.SetItem(1, 1, objRec.m_lPluNo)
            objItem.SetItem(2, 1, objRec.Description)
            If bShowPrice Then
                Dim objPrice As cPluPricesRec = objPrices.FindCache(objRec.m_lPluNo, iPriceLevel, True)
                objItem.SetItem(3, 1, objPrice.Price(cPluPricesRec.ePriceNumbered.One).ToString("0.00"))
            End If
            objItem.ItemData = objRec.m_lPluNo
            objRounded.AddItem(objItem)
        Next
    End Sub

    ''' <summary>Adds a line for each PLU under a tax group links tree's PLU header.</summary>
    Public Sub InitTree(ByVal objTree As CustomControl.TriStateTreeViewEx, ByVal objNodes As TreeNodeCollection, ByVal eState As CustomControl.CheckBoxState)
        For Each objRec As cPluRec In m_objCache.Items.Values
            objTree.AddTreeNode(objNodes, objRec.m_lPluNo & ": " & objRec.Description, 0, eState, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_LINE, cTaxGroupLinks.eLinkType.RULE_TYPE_TAXGROUP_FOR_PRODUCT, -1, -1, 0, objRec.m_lPluNo))
        Next
    End Sub

    ''' <summary>
    ''' Names the bits of a PLU flags column on a flags control: PrinterFlags the printer control flags, KPFlag the
    ''' kitchen printers (each box the printer that the default mapping puts in its slot, as the print groups' screen).
    ''' </summary>
    Public Sub InitFlagDescriptions(ByVal szField As String, ByVal objFlags As CustomControl.FlagsControl)
        Select Case szField.ToUpperInvariant()
            Case "PRINTERFLAGS"
                SetFlagTexts(objFlags, cPrinterControlFlags.Descriptions)
            Case "KPFLAG"
                Dim objPrinters As New cPrinters
                objFlags.ClearFlagDescriptions()
                For iCount As Integer = 1 To cKPKVOptions.MaxKP
                    objFlags.SetFlagText(iCount, objPrinters.GetKPMappingDesc(cKPKVOptions.DefaultMapping(cKPKVOptions.ePrinterRecType.KP, iCount)))
                Next
        End Select
    End Sub

End Class
