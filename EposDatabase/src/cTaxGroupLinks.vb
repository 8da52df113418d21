Public Class cTaxGroupLinks
    Inherits cRecordset

    Public Class cTaxGroupsLinksTreeRec

        Public m_lID As Long
        Public m_lItemOffset As Long
        Public m_lSeatingArea As Long
        Public m_lTaxGroup As Long

        Public Enum eTaxGroupLinkNodeType
            DateTypeNode
            Description
            LinkType
            ltn_HEADER
            ltn_ITEM
            ltn_TAXGROUP
            NODETYPE_DISPLAY_LINE
            NODETYPE_HEADER
            NODETYPE_LINE
            Plu
            SeatArea
            TaxGroupLink
            TimeNode
            TypeNode
        End Enum

    End Class

    Public Enum eLinkType
        Major
        MajorGroupNode
        Plu
        PluNode
        re_MajorGroup
        re_PLU
        re_PLUTaxCodes
        re_SalesGroup
        re_System
        RULE_TYPE_INITIAL
        RULE_TYPE_TAXGROUP_FOR_MAJORGROUP
        RULE_TYPE_TAXGROUP_FOR_PRODUCT
        RULE_TYPE_TAXGROUP_FOR_PRODUCT_CODE
        RULE_TYPE_TAXGROUP_FOR_SALESGROUP
        SalesGroupNode
        System
        TaxRateNode
    End Enum

End Class
