''' <summary>The printer texts (PrinterTextHead table: a row a TextType, the receipt and report texts); their lines are cPrinterTextDetail's.</summary>
Public Class cPrinterTextHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PrinterTextHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPrinterText, .Description = "Printer Text", .SetupForm = "frmPrinterText", .HasOffsets = True, .CanSend = True, .CanAddTo = True})
        ' TextType is also cPrinterTextDetail's offset field, so a text head and its lines are
        ' keyed by the same column.
        m_szOffsetField = "TextType"
    End Sub

    ''' <summary>Lists the alignments a line can have.</summary>
    Public Shared Sub InitJustifyCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        ' No none text is passed, so the list holds only the alignments.
        StartCombo(objCombo.Items, String.Empty)
        ' Only one name of each value is listed, so Left, Centre and Right appear once each, with
        ' ItemData 0, 1 and 2, and their aliases are not shown.
        For Each eValue As cPrinterTextDetail.ePrintAlign In New cPrinterTextDetail.ePrintAlign() {cPrinterTextDetail.ePrintAlign.Left, cPrinterTextDetail.ePrintAlign.Centre, cPrinterTextDetail.ePrintAlign.Right}
            AddComboItem(objCombo.Items, EnumText(eValue), CInt(eValue))
        Next
    End Sub

    ''' <summary>
    ''' No value is set, so each name's number is its place counted from eNone = 0;
    ''' cPrinterTextDetail casts the stored TextType to this enum, so inserting or reordering names
    ''' changes which stored rows each name reads.
    ''' </summary>
    Public Enum eNumTextType
        eNone
        AgeRestriction
        cf_ReportText_BodyText
        DepositStatementLines
        eAddVatNo
        eCCTerms
        eClockedOn
        eClockedOnKP
        eClockOffFooter
        eDeliveryHeader
        eEFTReceiptFooter
        eEFTReceiptHeader
        eEFTReceiptRegistered
        eFooter
        eFooterText
        eFromTo
        eHeading
        eHeadingOfflineBill
        eKPClockOff
        eKPDeliveryHeader
        eKPFooter
        eKPHeading
        eKPOrderListHeader
        eKPSubHead
        eKPTailor
        eKVHeading
        ePreCheckHeader
        ePrintTotals
        ePromoText
        eReceiptFooter
        eReceiptHeader
        eReceiptRegistered
        eReportHead
        eSubHead
        eTailor
        FeedBack
        GratuityMerchant
        Loyalty
        ManagerOverride
        PLUNutritionFoot
        PLUNutritionHead
        Refund
        SignatureBill
        Tax
        TransCode
    End Enum

End Class
