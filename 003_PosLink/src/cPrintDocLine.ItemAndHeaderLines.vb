' Builds one printable line per call: each Add method sets m_Colls to a fresh array of cPrinterCol
' cells, tags the line with m_LineType, and assigns the template section it belongs to through
' m_eTemplateLineType. Column count and column order differ by line type, so callers must use the
' method that matches the line they want. Text cells take bold, justification, double width,
' double height, underline and red flags in that order, and money cells get their text from
' FormatVal after underscores in the currency symbol become spaces. Some methods also set extra
' per-line fields (print group, wrap, refund type, barcode data), and no method clears the fields
' it does not set, so those keep whatever an earlier call stored on the same instance.
Option Explicit On
Option Strict On

Imports EposDatabase

Partial Public Class cPrintDocLine



    ''' <summary>
    ''' One-cell voucher line. The single cell takes its justification from the StringAlignment
    ''' mapping below and its style from the caller's flags, and any {validto} placeholder is
    ''' replaced with the expiry date before the cell is built.
    ''' </summary>
    Public Sub AddVoucherLine(ByVal szLine As String, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean, ByVal bDBLHeight As Boolean, _
                     ByVal bUnderLine As Boolean, ByVal bRed As Boolean, ByVal eJustify As StringAlignment, _
                     ByVal dtExpireDate As Date)
        ' ReDim with upper bound 0 creates exactly one element, index 0, and drops any cells from
        ' an earlier call.
        ReDim m_Colls(0)
        Dim eNewJustify As enumJustify
        ' Only Center and Far are mapped, and there is no Case Else, so Near (or any other value)
        ' leaves eNewJustify at its enum default.
        Select Case eJustify
            Case StringAlignment.Center
                eNewJustify = enumJustify.eCentre
            Case StringAlignment.Far
                eNewJustify = enumJustify.eRight
        End Select

        ' Replace changes every occurrence, so "{validto} ... {validto}" gets the date twice,
        ' separated by "/" as FormatDateString is told; text without the token is kept as it is.
        If szLine.IndexOf("{validto}") > -1 Then
            szLine = szLine.Replace("{validto}", cUtilities.FormatDateString(dtExpireDate, False, "/"))
        End If

        m_Colls(0) = New cPrinterCol(szLine, bBold, eNewJustify, bDBLWidth, bDBLHeight, bUnderLine, bRed, False, False)
        m_LineType = eLineType.eVoucherLine
        m_eTemplateLineType = eTemplateLineType.eItems
    End Sub


    ''' <summary>
    ''' Three-column tax line (quantity, description, value) in the eTaxLines section, with the bold
    ''' flag applied to all three cells.
    ''' </summary>
    Public Sub AddTaxItem(ByVal szCurrencySymbol As String, ByVal dQty As Double, ByVal szDesc As String, _
                                   ByVal dValue As Double, ByVal bBold As Boolean)
        ReDim m_Colls(2)
        Dim szFormattedQty As String = String.Empty
        szCurrencySymbol = szCurrencySymbol.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb
        ' A quantity of 0 leaves the first cell empty, while a non-zero value is shown as CStr
        ' gives it, e.g. 2 becomes "2" and -1.5 becomes "-1.5".
        If dQty <> 0 Then
            szFormattedQty = CStr(dQty)
        End If
        m_Colls(0) = New cPrinterCol(szFormattedQty, bBold, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc, bBold, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySymbol, dValue), bBold, enumJustify.eRight, False, False, False, False, False, False)
        m_LineType = eLineType.eTaxItem
        m_eTemplateLineType = eTemplateLineType.eTaxLines
    End Sub

    ''' <summary>
    ''' Same three-cell layout and blank-on-zero quantity rule as AddTaxItem; only the line type and
    ''' template section (both eDRSItem) differ.
    ''' </summary>
    Public Sub AddDRSItem(ByVal szCurrencySymbol As String, ByVal dQty As Double, ByVal szDesc As String, _
                               ByVal dValue As Double, ByVal bBold As Boolean)
        m_Colls = New cPrinterCol(2) {}
        Dim szFormattedQty As String = String.Empty
        szCurrencySymbol = szCurrencySymbol.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb
        If dQty <> 0 Then
            szFormattedQty = CStr(dQty)
        End If


        m_Colls(0) = New cPrinterCol(szFormattedQty, bBold, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc, bBold, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySymbol, dValue), bBold, enumJustify.eRight, False, False, False, False, False, False)
        m_LineType = eLineType.eDRSItem
        m_eTemplateLineType = eTemplateLineType.eDRSItem
    End Sub

    ''' <summary>
    ''' Four-column tax summary row: rate with a "%" suffix, net, tax and a total calculated here,
    ''' all unbolded; its header row comes from AddTaxItemNewHeader.
    ''' </summary>
    Public Sub AddTaxItemNew(ByVal szCurrencySymbol As String, ByVal dRate As Double, ByVal dNet As Double, ByVal dVat As Double)
        ReDim m_Colls(3)
        Dim dTotal As Double

        szCurrencySymbol = szCurrencySymbol.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb

        ' The total is not passed in, so net 10 and tax 2 give a printed total of 12 built from
        ' the same two values.
        dTotal = dNet + dVat
        ' The rate goes through FormatVal with an empty symbol, so it gets the same number
        ' formatting as the money columns, and "%" is appended after that.
        m_Colls(0) = New cPrinterCol(FormatVal(String.Empty, dRate) & "%", False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(FormatVal(szCurrencySymbol, dNet), False, enumJustify.eRight, False, False, False, False, False, False)
        m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySymbol, dVat), False, enumJustify.eRight, False, False, False, False, False, False)
        m_Colls(3) = New cPrinterCol(FormatVal(szCurrencySymbol, dTotal), False, enumJustify.eRight, False, False, False, False, False, False)
        m_LineType = eLineType.eTaxItemNew
        m_eTemplateLineType = eTemplateLineType.eTaxLines
    End Sub
    ''' <summary>
    ''' Bold header for the AddTaxItemNew rows: the first title is left-justified and the other
    ''' three right-justified, matching the alignment of the value columns beneath.
    ''' </summary>
    Public Sub AddTaxItemNewHeader(ByVal szCol1 As String, ByVal szCol2 As String, ByVal szCol3 As String, ByVal szCol4 As String)
        ReDim m_Colls(3)
        m_Colls(0) = New cPrinterCol(szCol1, True, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szCol2, True, enumJustify.eRight, False, False, False, False, False, False)
        m_Colls(2) = New cPrinterCol(szCol3, True, enumJustify.eRight, False, False, False, False, False, False)
        m_Colls(3) = New cPrinterCol(szCol4, True, enumJustify.eRight, False, False, False, False, False, False)
        m_LineType = eLineType.eTaxHeaderNew
        m_eTemplateLineType = eTemplateLineType.eTaxLines
    End Sub


    ''' <summary>
    ''' Two cells, media description on the left and formatted value on the right, tagged with the
    ''' generic description-left/value-right line type.
    ''' </summary>
    Public Sub AddCashLiftTotalLine(ByVal szCurrencySymbol As String, ByVal szMediaDesc As String, ByVal dValue As Double)
        ReDim m_Colls(1)
        szCurrencySymbol = szCurrencySymbol.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb

        m_Colls(0) = New cPrinterCol(szMediaDesc, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(FormatVal(szCurrencySymbol, dValue), False, enumJustify.eRight, False, False, False, False, False, False)
        m_LineType = eLineType.eDescriptionLeftValueRight
        m_eTemplateLineType = eTemplateLineType.eNone ' We do not have this control in Parameters
    End Sub

    ''' <summary>
    ''' Item line without a price: quantity (empty when 0), description, and an empty
    ''' right-justified third cell, so the column count matches the priced AddItem overload.
    ''' </summary>
    Public Sub AddItem(ByVal dQty As Double, ByVal szDesc As String)

        m_Colls = New cPrinterCol(2) {}
        Dim szFormattedQty As String = String.Empty
        If dQty <> 0 Then
            szFormattedQty = CStr(dQty)
        End If


        m_Colls(0) = New cPrinterCol(szFormattedQty, False, enumJustify.eLeft, False, False, False, False, False, False)
        ' Only the description cell sets the eighth cPrinterCol flag; the priced AddItem overload
        ' does the same.
        m_Colls(1) = New cPrinterCol(szDesc, False, enumJustify.eLeft, False, False, False, False, True, False)

        ' Blank cell for value totals (used at end of day)
        m_Colls(2) = New cPrinterCol(String.Empty, False, enumJustify.eRight, False, False, False, False, False, False)

        m_LineType = eLineType.eItemLine
        m_eTemplateLineType = eTemplateLineType.eItems
    End Sub

    ''' <summary>
    ''' Payment-method line. The first cell is left empty so the description sits in the second
    ''' column, and the value is printed bold and double width.
    ''' </summary>
    Public Sub AddMediaItem(ByVal szDesc As String, ByVal szCurrencyChar As String, ByVal dValue As Double)

        m_Colls = New cPrinterCol(2) {}
        szCurrencyChar = szCurrencyChar.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb

        m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc, True, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(2) = New cPrinterCol(FormatVal(szCurrencyChar, dValue), True, enumJustify.eRight, True, False, False, False, False, False)
        m_LineType = eLineType.eMediaLine
        m_eTemplateLineType = eTemplateLineType.ePayMethods
    End Sub

    ''' <summary>
    ''' Two cells with no value column: an empty first cell and a bold description, in the same
    ''' ePayMethods section as AddMediaItem.
    ''' </summary>
    Public Sub AddMediaGuestItem(ByVal szDesc As String)

        m_Colls = New cPrinterCol(1) {}

        m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc, True, enumJustify.eLeft, False, False, False, False, False, False)
        m_LineType = eLineType.eMediaGuestLine
        m_eTemplateLineType = eTemplateLineType.ePayMethods
    End Sub

    '*********************************************************************************************************
    'PURPOSE: Adding the Deposited and Items Ordered statement lines for credit card pre-auths
    '*********************************************************************************************************
    Public Sub AddDepositTakenStatementItem(ByVal szDesc1 As String, ByVal szDesc2 As String)
        ' The first description is right-justified and plain, and the second is left-justified and
        ' bold.
        m_Colls = New cPrinterCol(1) {}

        m_Colls(0) = New cPrinterCol(szDesc1, False, enumJustify.eRight, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc2, True, enumJustify.eLeft, False, False, False, False, False, False)
        m_LineType = eLineType.eDepositTakenStatementLine
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub

    '*********************************************************************************************************
    'PURPOSE: Adding the tax ID line
    '*********************************************************************************************************
    Public Sub AddTaxIDItem(ByVal szDesc1 As String, ByVal szDesc2 As String)
        ' Two left-justified cells, label plain and value bold, placed in the footer section.
        m_Colls = New cPrinterCol(1) {}

        m_Colls(0) = New cPrinterCol(szDesc1, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc2, True, enumJustify.eLeft, False, False, False, False, False, False)
        m_LineType = eLineType.eTaxIDLine
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub

    ''' <summary>
    ''' Three plain cells, the last right-justified, tagged as a room statement line in the footers.
    ''' </summary>
    Public Sub AddRoomStatementItem(ByVal szDesc1 As String, ByVal szDesc2 As String, ByVal szDesc3 As String)
        m_Colls = New cPrinterCol(2) {}

        m_Colls(0) = New cPrinterCol(szDesc1, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc2, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(2) = New cPrinterCol(szDesc3, False, enumJustify.eRight, False, False, False, False, False, False)
        m_LineType = eLineType.eRoomStatementLine
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub

    ''' <summary>
    ''' Instruction on the left and miles on the right, sharing the same bold and size flags, with
    ''' text wrapping turned on.
    ''' </summary>
    Public Sub AddDeliveryInstructionLine(ByVal szInstrction As String, ByVal szMiles As String, _
                    ByVal bBold As Boolean, ByVal bDblWidth As Boolean, ByVal bDblHeight As Boolean)

        m_Colls = New cPrinterCol(1) {}

        m_Colls(0) = New cPrinterCol(szInstrction, bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szMiles, bBold, enumJustify.eRight, bDblWidth, bDblHeight, False, False, False, False)
        m_LineType = eLineType.eDeliveryInstructionLine
        m_eTemplateLineType = eTemplateLineType.eFooters
        ' There is no RefundType parameter here, so this copies the value of the class's own
        ' RefundType member into the field.
        m_eRefundType = RefundType
        m_bWrapText = True
    End Sub


#Region "-------------------------------------------------- New Text Wrap ----------------------------------------------------------"


    ''' <summary>
    ''' Adding Text Line
    ''' </summary>
    Public Sub AddTextWrapLine(ByVal szTxt As String, Optional ByVal bBold As Boolean = False, Optional ByVal bDblWidth As Boolean = False, Optional ByVal bDblHeight As Boolean = False)

        ' Single left-justified footer cell. All style flags are optional and default to False,
        ' and wrapping is always turned on.
        m_Colls = New cPrinterCol(0) {}

        m_Colls(0) = New cPrinterCol(szTxt, bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, False, False, False)
        m_LineType = eLineType.eAddTextWrapLine
        m_eTemplateLineType = eTemplateLineType.eFooters

        ' As in AddDeliveryInstructionLine, this reads the class's RefundType member, not an
        ' argument.
        m_eRefundType = RefundType
        m_bWrapText = True
    End Sub


#End Region


    ''' <summary>
    ''' LineKey, LinkedLineKey and MainPLUKey each only read and write their backing field; none of
    ''' the Add methods here touches them.
    ''' </summary>
    Public Property LineKey() As Long
        Get
            Return m_lLineKey
        End Get
        Set(ByVal Value As Long)
            m_lLineKey = Value
        End Set
    End Property

    Public Property LinkedLineKey() As Long
        Get
            Return m_lLinkedLineKey
        End Get
        Set(ByVal Value As Long)
            m_lLinkedLineKey = Value
        End Set
    End Property

    Public Property MainPLUKey() As Long
        Get
            Return m_lMainPLUKey
        End Get
        Set(ByVal Value As Long)
            m_lMainPLUKey = Value
        End Set
    End Property

#Region "********************************** SUB /FUNC / PROP  ***********************************"
    'PURPOSE: Adds a Kitchen Print Line to this collection
#Region "Procedure : AddKPItem"
    ''' <summary>
    ''' Kitchen print line. It stores the item's numeric data in fields and builds seven cells that
    ''' share one style: quantity, description, value, offset, an empty cell, weight, and another
    ''' empty cell. Condiments are indented and marked as non-consolidating, and the quantity can be
    ''' hidden by the two "greater than 1" options.
    ''' </summary>
    Public Sub AddKPItem(ByVal szCurrencySymbol As String, ByVal szDescription As String, ByVal iQty As Integer, _
                         ByVal dValue As Double, ByVal bSoldAsCondiment As Boolean, ByVal iPrinterGroup As Integer, _
                         ByVal lOffset As Long, ByVal bErrorCorrected As Boolean, ByVal bCompedItem As Boolean, _
                         ByVal RefundType As cTransItem.eRefundType, ByVal iModifierNo As Integer, _
                         ByVal bHasCondiments As Boolean, ByVal bDblHeight As Boolean, ByVal bDblWidth As Boolean, _
                         ByVal bRed As Boolean, ByVal bOnlyShowQtyGreaterThan1 As Boolean, ByVal bBold As Boolean, _
                         ByVal bOnlyShowCondimentQtyGreaterThan1 As Boolean, ByVal bLastCondiment As Boolean, _
                         ByVal dPluWeight As Double, ByVal iSeatNo As Integer, ByVal bAdHocCondiment As Boolean, ByVal dCompValue As Double, ByVal dTotalValueExcludingComps As Double)

        ' Upper bound 6 gives the seven cells filled below.
        ReDim m_Colls(6)
        Dim szQty As String = String.Empty
        Dim szDesc As String = szDescription
        ' Only this method's RefundType parameter is used below; in this method it hides the class
        ' member of the same name.
        szCurrencySymbol = szCurrencySymbol.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb


        m_iQty = iQty
        m_dValue = dValue
        m_dCompValue = dCompValue
        m_dPluWeight = dPluWeight
        m_iSeatNo = iSeatNo
        m_dTotalValueExcludingComps = dTotalValueExcludingComps

        ' Condiment descriptions get three leading spaces, so "Ketchup" prints as "   Ketchup".
        If bSoldAsCondiment = True Then
            ' Font type, indents '
            szDesc = "   " & szDesc
        End If

        If m_iQty <> 0 Then
            szQty = CStr(m_iQty)
        Else
            szQty = String.Empty
        End If

        ' With the relevant option set, any quantity of 1 or less is blanked. For example, qty 1
        ' becomes blank and qty 2 stays "2", and a negative quantity such as -1 is also blanked.
        ' Condiments use the condiment option, and all other items use the item option.
        If bSoldAsCondiment = True Then
            m_bNonConsolidateItem = True
            m_bIsCondiment = True
            If bOnlyShowCondimentQtyGreaterThan1 And m_iQty <= 1 Then
                szQty = String.Empty
            End If
        Else
            m_bIsCondiment = False
            If bOnlyShowQtyGreaterThan1 And m_iQty <= 1 Then
                szQty = String.Empty
            End If
        End If

        ' A print group of 0 is treated as unassigned and replaced with the global
        ' UnknownPrinterGroup option, so m_iPrintGroup is never left at 0 by this path unless that
        ' option is 0.
        If iPrinterGroup = 0 Then
            m_iPrintGroup = cGlobalOptions.GetOption.UnknownPrinterGroup
        Else
            m_iPrintGroup = iPrinterGroup
        End If
        m_LineType = eLineType.eKPItemLine
        m_eTemplateLineType = eTemplateLineType.eItems
        ' The offset is kept both in m_lLineOffset and, as text, in the fourth cell.
        m_lLineOffset = lOffset
        m_bErrorCorrected = bErrorCorrected
        m_bCompedItem = bCompedItem

        m_eRefundType = RefundType
        m_iModifierNo = iModifierNo
        m_bLastCondiment = bLastCondiment
        m_bHasCondiments = bHasCondiments
        m_bOnlyShowQtyGreaterThan1 = bOnlyShowQtyGreaterThan1
        m_bOnlyShowCondQtyGreaterThan1 = bOnlyShowCondimentQtyGreaterThan1
        m_bAdHocCondiment = bAdHocCondiment

        ' All seven cells share bold, size and red, and unlike the receipt item lines the value
        ' cell here is left-justified.
        m_Colls(0) = New cPrinterCol(szQty, bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, bRed, False, False)
        m_Colls(1) = New cPrinterCol(szDesc, bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, bRed, False, False)
        m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySymbol, dValue), bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, bRed, False, False)
        m_Colls(3) = New cPrinterCol(lOffset.ToString, bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, bRed, False, False)
        m_Colls(4) = New cPrinterCol(String.Empty, bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, bRed, False, False)
        ' Weight is always written with CStr, so 0 becomes "0" and is not blanked the way a zero
        ' quantity is.
        m_Colls(5) = New cPrinterCol(CStr(dPluWeight), bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, bRed, False, False)
        m_Colls(6) = New cPrinterCol(String.Empty, bBold, enumJustify.eLeft, bDblWidth, bDblHeight, False, bRed, False, False)

        If bHasCondiments = True Then
            ' for error correct, if an item has condiments, then 
            ' the whole item must be confirmed or denied by the operator '
            ' so the whole line must be printed '
            m_bNonConsolidateItem = True
        End If
    End Sub
#End Region
#End Region


    'PURPOSE: Adds an Item Receipt Line to this collection
#Region "Procedure : AddItem"
    ''' <summary>
    ''' Priced item line for receipts: the quantity is blank when 0, the description sets the eighth
    ''' flag, and the value is right-justified. It also records the print group and the
    ''' error-corrected state.
    ''' </summary>
    Public Sub AddItem(ByVal szCurrencySymbol As String, ByVal dQty As Double, ByVal szDesc As String, _
                       ByVal dValue As Double, ByVal iPrintGroup As Integer, ByVal bErrorCorrected As Boolean)

        m_Colls = New cPrinterCol(2) {}
        Dim szFormattedQty As String = String.Empty
        If dQty <> 0 Then
            szFormattedQty = CStr(dQty)
        End If
        '************************************************
        ' Use value totals for items (needed for X & Z)
        '***********************************************
        szCurrencySymbol = szCurrencySymbol.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb
        m_iPrintGroup = iPrintGroup
        m_Colls(0) = New cPrinterCol(szFormattedQty, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc, False, enumJustify.eLeft, False, False, False, False, True, False)
        m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySymbol, dValue), False, enumJustify.eRight, False, False, False, False, False, False)
        m_LineType = eLineType.eItemLine
        m_eTemplateLineType = eTemplateLineType.eItems
        m_bErrorCorrected = bErrorCorrected

    End Sub
#End Region


#Region "********************************** SUB /FUNC / PROP  ***********************************"
    'PURPOSE: Adds a dashes line
#Region "Procedure : AddDashesLine"
    ''' <summary>
    ''' Full-width form gives one "-" cell. The partial form gives an empty first cell followed by a
    ''' "-" cell, so the dash starts in the second column. Both use the given justification, and the
    ''' template section defaults to eNone.
    ''' </summary>
    Public Sub AddDashesLine(ByVal bFullWidthDash As Boolean, Optional ByVal eJustify As enumJustify = enumJustify.eCentre, _
           Optional ByVal TemplateLineType As eTemplateLineType = eTemplateLineType.eNone)

        If bFullWidthDash Then
            m_Colls = New cPrinterCol(0) {}
            m_Colls(0) = New cPrinterCol("-", False, eJustify, False, False, False, False, False, False)
            m_LineType = eLineType.eFullDashesLine
        Else
            m_Colls = New cPrinterCol(1) {}  ' dash line for section of print group on voucher
            m_Colls(0) = New cPrinterCol("", False, eJustify, False, False, False, False, False, False)
            m_Colls(1) = New cPrinterCol("-", False, eJustify, False, False, False, False, False, False)
            m_LineType = eLineType.ePartDashesLine
        End If

        m_eTemplateLineType = TemplateLineType

    End Sub
#End Region
#End Region

    'PURPOSE: Adds a signature line
#Region "Procedure : AddSignatureLine"
    ''' <summary>
    ''' The label is the user-text lookup for "Signature" with ":" appended, right-justified and
    ''' double height. The second cell is a run of spaces with bold, double width, double height and
    ''' underline set, so it holds no text and carries only that styling.
    ''' </summary>
    Public Sub AddSignatureLine()
        m_Colls = New cPrinterCol(1) {}

        m_Colls(0) = New cPrinterCol(cUsrTxt.Txt("Signature") & ":", False, enumJustify.eRight, False, True, False, False, False, False)
        m_Colls(1) = New cPrinterCol("                                            ", True, enumJustify.eLeft, True, True, True, False, False, False)
        m_LineType = eLineType.eSignatureLine
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub
#End Region

#Region "********************************** SUB /FUNC / PROP  ***********************************"
    'PURPOSE: Adds a Header, Footer or Txt Line
#Region "AddHeader"
    ''' <summary>
    ''' Single header cell with the eighth flag set; the gift and duplicate receipt methods below
    ''' build the identical cell and differ only in m_LineType.
    ''' </summary>
    Public Sub AddHeader(ByVal szText As String, ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean, _
                    ByVal eJustify As enumJustify)
        m_Colls = New cPrinterCol(0) {}
        m_Colls(0) = New cPrinterCol(szText, bBold, eJustify, bdblWidth, bdblHeight, False, False, True, False)
        m_LineType = eLineType.eHeaderLineText
        m_eTemplateLineType = eTemplateLineType.eHeadings
    End Sub
#End Region

#Region "AddGiftReceiptMsg"
    ''' <summary>
    ''' Same cell as AddHeader in the eHeadings section, tagged eGiftReceiptLine.
    ''' </summary>
    Public Sub AddGiftReceiptMsg(ByVal szText As String, ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean, _
                    ByVal eJustify As enumJustify)
        m_Colls = New cPrinterCol(0) {}
        m_Colls(0) = New cPrinterCol(szText, bBold, eJustify, bdblWidth, bdblHeight, False, False, True, False)
        m_LineType = eLineType.eGiftReceiptLine
        m_eTemplateLineType = eTemplateLineType.eHeadings
    End Sub
#End Region

#Region "AddDuplicateReceiptMsg"
    ''' <summary>
    ''' Same cell as AddHeader in the eHeadings section, tagged eDuplicateReceiptLine.
    ''' </summary>
    Public Sub AddDuplicateReceiptMsg(ByVal szText As String, ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean, _
                    ByVal eJustify As enumJustify)
        m_Colls = New cPrinterCol(0) {}
        m_Colls(0) = New cPrinterCol(szText, bBold, eJustify, bdblWidth, bdblHeight, False, False, True, False)
        m_LineType = eLineType.eDuplicateReceiptLine
        m_eTemplateLineType = eTemplateLineType.eHeadings
    End Sub
#End Region


#Region "AddFooter"
    ''' <summary>
    ''' Like AddHeader but without the eighth flag, in the footers, with wrapping taken from the
    ''' caller instead of being forced on.
    ''' </summary>
    Public Sub AddFooter(ByVal szText As String, ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean, _
                    ByVal eJustify As enumJustify, ByVal bWrapText As Boolean)
        m_Colls = New cPrinterCol(0) {}
        m_Colls(0) = New cPrinterCol(szText, bBold, eJustify, bdblWidth, bdblHeight, False, False, False, False)
        m_LineType = eLineType.eFooterLineText
        m_eTemplateLineType = eTemplateLineType.eFooters
        m_bWrapText = bWrapText
    End Sub
#End Region

#Region "AddLoyaltyNameLine "
    ''' <summary>
    ''' Single left-justified cell in the footers; the caller supplies only size and bold.
    ''' </summary>
    Public Sub AddLoyaltyNameLine(ByVal szName As String, ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean)
        m_Colls = New cPrinterCol(0) {}
        m_Colls(0) = New cPrinterCol(szName, bBold, enumJustify.eLeft, bdblWidth, bdblHeight, False, False, False, False)
        m_LineType = eLineType.eLoyaltyName
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub
#End Region

#Region "AddRoomSummaryLine"
    ''' <summary>
    ''' Room description on the left and formatted value on the right, both with the caller's style.
    ''' </summary>
    Public Sub AddRoomSummaryLine(ByVal szRoomDesc As String, ByVal dValue As Double, ByVal szCurrencySym As String, ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean)

        szCurrencySym = szCurrencySym.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb

        m_Colls = New cPrinterCol(1) {}
        m_Colls(0) = New cPrinterCol(szRoomDesc, bBold, enumJustify.eLeft, bdblWidth, bdblHeight, False, False, False, False)
        m_Colls(1) = New cPrinterCol(FormatVal(szCurrencySym, dValue), bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)
        m_LineType = eLineType.eRoomSummary
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub
#End Region

    'PURPOSE: Simplifies the printing of loyalty points info (used on Member info & on Tran Header)
#Region "Procedure : AddLoyaltyPointsLine"
    ''' <summary>
    ''' Three cells: description, a scheme-dependent middle cell, and a cash value. Cash is rounded
    ''' to 2 places before formatting, and Math.Round's default rounds halves to even, so 0.125
    ''' becomes 0.12.
    ''' </summary>
    Public Sub AddLoyaltyPointsLine(ByVal szDesc As String, ByVal szCurrencySymbol As String, _
      ByVal lPoints As Long, ByVal dCash As Double, _
      ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean, _
      ByVal eSchemeType As cTransactionItems.cLoyaltyInfo.eNumSchemeType, ByVal bNoValue As Boolean)

        m_Colls = New cPrinterCol(2) {}
        szCurrencySymbol = szCurrencySymbol.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb

        dCash = Math.Round(dCash, 2)

        m_Colls(0) = New cPrinterCol(szDesc, bBold, enumJustify.eLeft, bdblWidth, bdblHeight, False, False, False, False)

        ' handle new types of award
        Select Case eSchemeType
            Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eDays
                m_Colls(1) = New cPrinterCol(String.Empty, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)
            Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eStamps
                m_Colls(1) = New cPrinterCol(String.Empty, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)
            Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.ePoints
                m_Colls(1) = New cPrinterCol(lPoints.ToString(), bBold, enumJustify.eLeft, bdblWidth, bdblHeight, False, False, False, False)
            Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eSpend_over_X
                m_Colls(1) = New cPrinterCol(String.Empty, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)
            Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.eStreet_cred_Points
                m_Colls(1) = New cPrinterCol(String.Empty, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)
            Case Else
                m_Colls(1) = New cPrinterCol(String.Empty, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)
        End Select

        Dim szValue As String = String.Empty
        ' When bNoValue is True the value cell is empty but still present, so the line always has
        ' three cells.
        If Not bNoValue Then
            szValue = FormatVal(szCurrencySymbol, dCash)
        End If
        m_Colls(2) = New cPrinterCol(szValue, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)

        m_LineType = eLineType.eLoyaltyPoints
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' String form of the loyalty points line, with the same line type. The points text is placed
    ''' right-justified as given, and the cash text is converted to a number before it is formatted.
    ''' </summary>
    Public Sub AddPointsLine(ByVal szDesc As String, ByVal szCurrencySymbol As String, _
      ByVal szPoints As String, ByVal szCash As String, _
      ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean, _
      ByVal bNoValue As Boolean)

        m_Colls = New cPrinterCol(2) {}
        szCurrencySymbol = szCurrencySymbol.Replace("_", " ") ' Replace underscore so as not to get Char 30 in rtb
        m_Colls(0) = New cPrinterCol(szDesc, bBold, enumJustify.eLeft, bdblWidth, bdblHeight, False, False, False, False)

        m_Colls(1) = New cPrinterCol(szPoints, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)

        Dim szValue As String = String.Empty

        ' Empty cash text is skipped before conversion. Text that CDbl cannot convert
        ' (culture-dependent, e.g. "abc") throws, and the catch leaves the value cell blank
        ' instead of failing the line.
        If Not bNoValue Then
            If szCash.Length > 0 Then
                Try
                    szValue = FormatVal(szCurrencySymbol, CDbl(szCash))
                Catch ex As Exception
                    szValue = String.Empty
                End Try
            End If
        End If
        m_Colls(2) = New cPrinterCol(szValue, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)

        m_LineType = eLineType.eLoyaltyPoints
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub

#Region "********************************** SUB /FUNC / PROP  ***********************************"
    'PURPOSE: Prints a loyalty card points line
#Region "Procedure : AddCardPointsLine"
    ''' <summary>
    ''' Card points line: an empty leading cell, the description, then the points text
    ''' right-justified, all with the caller's style.
    ''' </summary>
    Public Sub AddCardPointsLine(ByVal szDesc As String, ByVal szPoints As String, _
      ByVal bdblHeight As Boolean, ByVal bdblWidth As Boolean, ByVal bBold As Boolean)
        m_Colls = New cPrinterCol(3) {}
        m_Colls(0) = New cPrinterCol(String.Empty, bBold, enumJustify.eLeft, bdblWidth, bdblHeight, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDesc, bBold, enumJustify.eLeft, bdblWidth, bdblHeight, False, False, False, False)
        m_Colls(2) = New cPrinterCol(szPoints, bBold, enumJustify.eRight, bdblWidth, bdblHeight, False, False, False, False)
        m_LineType = eLineType.eLoyaltyCardPoints
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub
#End Region
#End Region

    'PURPOSE: Adds a Barcode to this collection
#Region "******************************** PUBLIC SUB/FUNC/PROPERTIES ******************************"
#Region "Procedure : AddBarcode"
    ''' <summary>
    ''' A Nothing code makes the call return at once, before m_Colls or any field is changed, so a
    ''' reused instance keeps its previous line; an empty string is not caught by this check.
    ''' </summary>
    Public Sub AddBarcode(ByVal szCode As String, ByVal eBarCodeType As cPrintDocument.eBarcodePrintType2, ByVal iBarCodeHeight As Integer, ByVal iBarCodeWidth As Integer)
        If szCode Is Nothing Then
            Exit Sub
        End If
        m_Colls = New cPrinterCol(0) {}
        m_Colls(0) = New cPrinterCol(szCode, False, enumJustify.eCentre, False, False, False, False, False, False)
        m_LineType = eLineType.eBarCodeLine
        ' The barcode type, height and width are stored in the three generic item-data fields, in
        ' that order, and the code text itself goes in the single centred cell.
        m_lItemData = eBarCodeType
        m_lItemData2 = iBarCodeHeight
        m_lItemData3 = iBarCodeWidth
        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub
#End Region

    ''' <summary>
    ''' Add barcodes for PLU Labels
    ''' </summary>
    Public Sub AddPLULabelBarcode(ByVal szCode As String, ByVal eBarCodeType As cPrintDocument.eBarcodePrintType2, ByVal iBarCodeHeight As Integer, ByVal iBarCodeWidth As Integer)
        ' Same Nothing check and field layout as AddBarcode; only the line type
        ' ePluLabelBarcodeLine differs.
        If szCode Is Nothing Then
            Exit Sub
        End If
        m_Colls = New cPrinterCol(0) {}
        m_Colls(0) = New cPrinterCol(szCode, False, enumJustify.eCentre, False, False, False, False, False, False)
        m_LineType = eLineType.ePluLabelBarcodeLine

        m_lItemData = eBarCodeType
        m_lItemData2 = iBarCodeHeight
        m_lItemData3 = iBarCodeWidth

        m_eTemplateLineType = eTemplateLineType.eFooters
    End Sub

    ''' <summary>
    ''' Bold, centred, double-height heading. It shares eHeaderLineText with AddHeader but leaves
    ''' the eighth flag False.
    ''' </summary>
    Public Sub AddReportHeading(ByVal szHeading As String)
        m_Colls = New cPrinterCol(0) {}
        m_Colls(0) = New cPrinterCol(szHeading, True, enumJustify.eCentre, False, True, False, False, False, False)
        m_LineType = eLineType.eHeaderLineText
        m_eTemplateLineType = eTemplateLineType.eHeadings
    End Sub


#Region "AddClerkTillHeader"
    ''' <summary>
    ''' Clerk on the left and till description on the right, with no template section (eNone).
    ''' </summary>
    Public Sub AddClerkTillHeader(ByVal szClerk As String, ByVal szTillDesc As String)
        m_Colls = New cPrinterCol(1) {}
        m_Colls(0) = New cPrinterCol(szClerk, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szTillDesc, False, enumJustify.eRight, False, False, False, False, False, False)
        m_LineType = eLineType.eHeaderLineClerkTillDesc
        m_eTemplateLineType = eTemplateLineType.eNone
    End Sub
#End Region
#End Region


End Class
