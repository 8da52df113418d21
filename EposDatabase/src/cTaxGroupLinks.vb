''' <summary>
''' The tax group links (TaxGroupLinks table): which tax group a seating area uses for a PLU, a PLU tax code,
''' a sales group, a major group or the whole system.
''' </summary>
Public Class cTaxGroupLinks
    Inherits cRecordset

    ''' <summary>A node of the tax group links tree: a header, an item line, or a link of a seating area to a tax group.</summary>
    Public Class cTaxGroupsLinksTreeRec

        Public m_eNodeType As eTaxGroupLinkNodeType
        Public m_eLinkType As eLinkType
        Public m_lID As Long
        Public m_lSeatingArea As Long
        Public m_lTaxGroup As Long
        Public m_lItemOffset As Long

        ' The kinds of node; the names of one kind share its value.
        Public Enum eTaxGroupLinkNodeType
            NODETYPE_HEADER = 0
            ltn_HEADER = 0
            Plu = 0
            NODETYPE_LINE = 1
            ltn_ITEM = 1
            Description = 1
            TypeNode = 1
            NODETYPE_DISPLAY_LINE = 2
            ltn_TAXGROUP = 2
            LinkType = 2
            TaxGroupLink = 2
            DateTypeNode = 2
            SeatArea = 3
            TimeNode = 4
        End Enum

        Public Sub New(ByVal eNodeType As eTaxGroupLinkNodeType, ByVal eLink As eLinkType, ByVal lID As Long, ByVal lSeatingArea As Long, ByVal lTaxGroup As Long, ByVal lItemOffset As Long)
            m_eNodeType = eNodeType
            m_eLinkType = eLink
            m_lID = lID
            m_lSeatingArea = lSeatingArea
            m_lTaxGroup = lTaxGroup
            m_lItemOffset = lItemOffset
        End Sub

        Public Sub New()
            m_eNodeType = eTaxGroupLinkNodeType.NODETYPE_DISPLAY_LINE
        End Sub

        ''' <summary>A stored link (a row of TaxGroupLinks).</summary>
        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lID = objRs.LongValue("ID")
            m_eLinkType = CType(objRs.IntValue("LinkType"), eLinkType)
            m_lItemOffset = objRs.LongValue("LinkTypeOffset")
            m_lSeatingArea = objRs.LongValue("SeatingArea")
            m_lTaxGroup = objRs.LongValue("TaxGroup")
        End Sub

        ''' <summary>A link names both its seating area and its tax group.</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return m_lSeatingArea > 0 AndAlso m_lTaxGroup > 0
            End Get
        End Property

        ''' <summary>"Seating area = tax group", with a number for either that is not found.</summary>
        Public ReadOnly Property NodeText As String
            Get
                Dim objArea As cSeatingAreasRec = New cSeatingAreas().FindCache(m_lSeatingArea)
                Dim objGroup As cTaxGroupsHeader.cTaxGroupsHeaderRec = New cTaxGroupsHeader().FindCache(m_lTaxGroup)
                Dim szArea As String = If(objArea Is Nothing, "Seating Area " & m_lSeatingArea, objArea.Description)
                Dim szGroup As String = If(objGroup Is Nothing, "Tax Group " & m_lTaxGroup, objGroup.Description)
                Return szArea & " = " & szGroup
            End Get
        End Property

    End Class

    ' What a link applies to; the names of one kind share its value.
    Public Enum eLinkType
        RULE_TYPE_INITIAL = 0
        re_System = 0
        System = 0
        RULE_TYPE_TAXGROUP_FOR_PRODUCT_CODE = 1
        re_PLUTaxCodes = 1
        TaxRateNode = 1
        RULE_TYPE_TAXGROUP_FOR_MAJORGROUP = 2
        re_MajorGroup = 2
        Major = 2
        MajorGroupNode = 2
        RULE_TYPE_TAXGROUP_FOR_SALESGROUP = 3
        re_SalesGroup = 3
        SalesGroupNode = 3
        RULE_TYPE_TAXGROUP_FOR_PRODUCT = 4
        re_PLU = 4
        Plu = 4
        PluNode = 4
    End Enum

    Private Shared ReadOnly m_objCache As New cTableCache(Of cTaxGroupsLinksTreeRec)(Function() New cTaxGroupLinks, Function(objRec) objRec.m_lID, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("TaxGroupLinks")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramTaxGroupLinks, .Description = "Tax Group Links", .SetupForm = "frmTaxGroupLinks", .CanSend = True})
    End Sub

    ''' <summary>Drops the cached links: the next lookup reads them again.</summary>
    Public Sub ClearCache()
        m_objCache.Clear()
    End Sub

    ''' <summary>
    ''' The tax group a seating area uses for an item: its PLU's link, else its tax code's, its sales group's,
    ''' its major group's, else the system's; 0 when none applies.
    ''' </summary>
    Public Function GetTaxGroup(ByVal lSeatingArea As Long, ByVal lPluNo As Long, ByVal lTaxCode As Long, ByVal lSalesGroup As Long, ByVal lMajorGroup As Long) As Long
        Dim arrOrder() As eLinkType = {eLinkType.Plu, eLinkType.TaxRateNode, eLinkType.SalesGroupNode, eLinkType.Major, eLinkType.System}
        Dim arrOffsets() As Long = {lPluNo, lTaxCode, lSalesGroup, lMajorGroup, 0}
        For iRule As Integer = 0 To arrOrder.Length - 1
            For Each objLink As cTaxGroupsLinksTreeRec In m_objCache.Items.Values
                If objLink.m_eLinkType = arrOrder(iRule) AndAlso objLink.m_lItemOffset = arrOffsets(iRule) AndAlso objLink.m_lSeatingArea = lSeatingArea Then Return objLink.m_lTaxGroup
            Next
        Next
        Return 0
    End Function

End Class
