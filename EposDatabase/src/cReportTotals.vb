' Everything the ReportTotals recordset uses besides its queries. cReports describes a kind of
' report by number, name and up to three offset kinds. cReportTotalsDatabaseRec carries one row's
' figures at one level between a recordset row and a sales file line. cReturnedTotalsResult hands
' back the level 1 figures and any error after UpdateQtyVal. cTimeBandArray cuts the day into
' bands set by the global option. The enums' integer values are what the rows, offsets and files
' store, so the order of their members fixes those numbers.
Partial Public Class cReportTotals
    Inherits cRecordset

    ' A kind of report: its number, name and what its three offsets hold.
    Public Class cReports

        ''' <summary>
        ''' Shorter than three, or empty, is allowed: OffsetType answers eNotUsed past its end.
        ''' </summary>
        Private ReadOnly m_arrOffsetTypes() As eNumMainOffsetTypes

        Public Sub New(ByVal eReportNo As eNumReports, ByVal arrOffsetTypes() As eNumMainOffsetTypes)
            ReportNo = eReportNo
            Description = EnumText(eReportNo)
            m_arrOffsetTypes = arrOffsetTypes
        End Sub

        ' A report named by the caller, with its settings: its offsets are the first three kinds of
        ' offset among them.
        Public Sub New(ByVal eReportNo As eNumReports, ByVal szDescription As String, ByVal ParamArray arrSettings() As Object)
            ReportNo = eReportNo
            Description = szDescription
            ' Settings that are not offset kinds are skipped. For example, ("x", MEDIA, 5, CLERK)
            ' gives MEDIA then CLERK, and OffsetType(3) is then eNotUsed.
            m_arrOffsetTypes = arrSettings.OfType(Of eNumMainOffsetTypes).Take(3).ToArray
        End Sub

        Public ReadOnly Property ReportNo As eNumReports
        Public ReadOnly Property Description As String

        ' What offset iIndex (1 the report offset, 2 and 3 its sub offsets) holds.
        Public ReadOnly Property OffsetType(ByVal iIndex As Integer) As eNumMainOffsetTypes
            Get
                ' An index outside 1 to the array's length gives eNotUsed instead of throwing.
                ' BuildSingleReport relies on this when it asks for offset 2 of a report with one
                ' offset kind.
                Return If(iIndex >= 1 AndAlso iIndex <= m_arrOffsetTypes.Length, m_arrOffsetTypes(iIndex - 1), eNumMainOffsetTypes.eNotUsed)
            End Get
        End Property

    End Class

    ' One row's figures (at one level) as a sales file line carries them: the report, terminal and
    ' offsets, then quantity, value, stock quantity and weight, separated by ChrW(31).
    Public Class cReportTotalsDatabaseRec

        Public Property ReportType As eNumReports
        Public Property TerminalNo As Integer
        Public Property ReportOffset As Long
        Public Property SubReportOffset As Long
        Public Property SubReportOffset2 As Long
        Public Property Quantity As Double
        Public Property Value As Double
        Public Property StockQuantity As Double
        Public Property Weight As Double

        ' The current row of a ReportTotals recordset (with what was set on it), at a level.
        Public Sub initFromDataBase(ByVal objRep As cReportTotals, Optional ByVal iLevel As Integer = 1)
            ReportType = CType(objRep.IntValue("ReportType"), eNumReports)
            TerminalNo = objRep.IntValue("TerminalNo")
            ReportOffset = objRep.LongValue("ReportOffset")
            SubReportOffset = objRep.LongValue("SubReportOffset")
            SubReportOffset2 = objRep.LongValue("SubReportOffset2")
            ' iLevel picks which of the four column sets is read. For example, 2 reads
            ' RepQuantityL2, RepValueL2 and so on. The figures are read in a different order from
            ' the one a file line carries them in.
            Quantity = objRep.DoubleValue("RepQuantityL" & iLevel)
            Value = objRep.DoubleValue("RepValueL" & iLevel)
            StockQuantity = objRep.DoubleValue("RepStockQuantityL" & iLevel)
            Weight = objRep.DoubleValue("RepWeightL" & iLevel)
        End Sub

        Public Sub InitFromReportTotalsString(ByVal arrFields() As String)
            ' A missing trailing field reads as "0", so a short line gives zero figures instead of
            ' an index error. For example, a five-field line keeps its report, terminal and
            ' offsets, with every figure 0.
            Dim fnField = Function(i As Integer) If(i < arrFields.Length, arrFields(i), "0")
            ' StringToLong parses the text; the cast is not checked, so an undefined number stays
            ' as it is in ReportType.
            ReportType = CType(cUtilities.StringToLong(fnField(0)), eNumReports)
            TerminalNo = CInt(cUtilities.StringToLong(fnField(1)))
            ReportOffset = cUtilities.StringToLong(fnField(2))
            SubReportOffset = cUtilities.StringToLong(fnField(3))
            SubReportOffset2 = cUtilities.StringToLong(fnField(4))
            Quantity = ToDouble(fnField(5))
            Value = ToDouble(fnField(6))
            StockQuantity = ToDouble(fnField(7))
            Weight = ToDouble(fnField(8))
        End Sub

        Private Shared Function ToDouble(ByVal szValue As String) As Double
            Dim dValue As Double
            ' A failed parse leaves dValue at 0. The invariant culture matches StockNetFileString,
            ' so "1.5" reads the same on a terminal whose culture uses a comma.
            Double.TryParse(szValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, dValue)
            Return dValue
        End Function

        Public ReadOnly Property StockNetFileString As String
            Get
                Dim objInv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                ' Fields go in the order InitFromReportTotalsString reads them: report, terminal,
                ' three offsets, quantity, value, stock quantity, weight. The doubles are
                ' invariant-culture text, so the decimal separator is always a dot.
                Return String.Join(ChrW(31), CInt(ReportType), TerminalNo, ReportOffset, SubReportOffset, SubReportOffset2, Quantity.ToString(objInv),
                                   Value.ToString(objInv), StockQuantity.ToString(objInv), Weight.ToString(objInv))
            End Get
        End Property

    End Class

    Public Class cReturnedTotalsResult

        ''' <summary>
        ''' The row's level 1 figures after the new figure went in; with replacing reports they
        ''' equal that figure.
        ''' </summary>
        Public m_dQty1 As Double
        Public m_dStockQty1 As Double
        Public m_dValue1 As Double
        Public m_dWeight1 As Double
        ''' <summary>
        ''' Empty unless the row lookup or the Update failed; then it holds the database's error
        ''' text.
        ''' </summary>
        Public m_szError As String

    End Class

    ' The bands a day is cut into for the time zone reports (the option's interval, an hour when none).
    Public Class cTimeBandArray

        Public Enum eBandIntervals
            None
            e15Minutes
            e30Minutes
            e60Minutes
        End Enum

        Private Shared Function BandMinutes() As Integer
            ' Any other option value, None included, gives 60-minute bands.
            Select Case cGlobalOptions.GetOption.m_eReportTimeZone
                Case eBandIntervals.e15Minutes : Return 15
                Case eBandIntervals.e30Minutes : Return 30
                Case Else : Return 60
            End Select
        End Function

        ' Band n (from 1) as "hh:mm - hh:mm".
        Private Shared Function BandText(ByVal iBand As Integer) As String
            ' Date.MinValue is midnight, so adding minutes gives the band's start. For example,
            ' band 3 at 30 minutes reads "01:00 - 01:30". The last band ends at "00:00".
            Dim dtFrom As Date = Date.MinValue.AddMinutes((iBand - 1) * BandMinutes())
            Return dtFrom.ToString("HH:mm") & " - " & dtFrom.AddMinutes(BandMinutes()).ToString("HH:mm")
        End Function

        ' The band a time falls in.
        Public Shared Function BandOf(ByVal dtTime As Date) As Integer
            ' CInt rounds the minutes to the nearest whole before the integer division. For
            ' example, 09:47 with 15-minute bands is 587 \ 15 = 39, plus 1 = band 40, whose text
            ' is "09:45 - 10:00".
            Return CInt(dtTime.TimeOfDay.TotalMinutes) \ BandMinutes() + 1
        End Function

        Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx)
            ' 1440 minutes a day makes 96, 48 or 24 bands, numbered from 1 as BandOf returns them.
            For iBand As Integer = 1 To 1440 \ BandMinutes()
                AddComboItem(objCombo.Items, BandText(iBand), iBand)
            Next
        End Sub

        Public Sub InitListView(ByVal objList As Object)
            StartList(objList)
            For iBand As Integer = 1 To 1440 \ BandMinutes()
                AddListItem(objList, iBand, BandText(iBand))
            Next
        End Sub

        Public Sub InitTimeZonesCombo(ByVal objCombo As CustomControl.ComboBoxEx)
            StartCombo(objCombo.Items, String.Empty)
            AddEnumItems(objCombo.Items, GetType(eBandIntervals))
        End Sub

    End Class

    Public Shared ReadOnly Property TimeBands As New cTimeBandArray

    Public Enum eFunctionCounts
        ''' <summary>
        ''' The rows store these numbers as offsets of the FUNCTIONCOUNTS kind, and OffsetText casts
        ''' them back. Adding a member anywhere but the end changes the meaning of stored rows.
        ''' </summary>
        eCorrectionAfterStore
        eCorrections
        eCovers
        eEftCashBack
        eEftGratuity
        eFloat
        eNoSales
        eNoTraining
        eOnAccount
        ePaidOuts
        eRefundBackToStock
        eRefunds
        eRemoveServiceCharge
        eServiceCharges
        eTips
        eTransCounts
        eVoidTrans
        ' The paid ins (beside ePaidOuts) of the PAID_IN_OUT report.
        ePaidIns
    End Enum

    ' What a report's offset holds; the e_NumOffset_ names are the same kinds under the set-up screens' names.
    Public Enum eNumMainOffsetTypes
        eNotUsed
        ADJUSTMENTS
        AGEVERIFY_PASS_FAIL
        CID
        CLERK
        FUNCTIONCOUNTS
        GT
        HOUR
        HOURS
        MAJORGROUP
        MEDIA
        MODIFIER
        PLUS
        PRICELEVELSOLD
        SALESGROUP
        TAXRATES
        TIMEZONES
        e_NumOffset_DRS
        e_NumOffset_Interval
        e_NumOffset_ManagerOnly_SelectClerk
        e_NumOffset_PrimaryGroups
        e_NumOffset_Reason_Coupons
        e_NumOffset_Reason_Exception
        e_NumOffset_Reason_ForcedEmployeeLogout
        e_NumOffset_Reason_ManagerOverride
        e_NumOffset_Reason_NoSales
        e_NumOffset_Reason_PostVoids
        e_NumOffset_Reason_Rain
        e_NumOffset_Reason_Refund
        e_NumOffset_Reason_Transfer
        e_NumOffset_ResGuestType
        e_NumOffset_SeatingArea
        e_NumOffset_TaxGroup
        ''' <summary>
        ''' From here each name takes the value of the name it equals: no new kind is added, and
        ''' either name matches the same stored offset.
        ''' </summary>
        e_NumOffset_Adjustments = ADJUSTMENTS
        e_NumOffset_Age = AGEVERIFY_PASS_FAIL
        e_NumOffset_CID = CID
        e_NumOffset_Clerk = CLERK
        e_NumOffset_FunctionKeys = FUNCTIONCOUNTS
        e_NumOffset_GT = GT
        e_NumOffset_Hour = HOUR
        e_NumOffset_MajorGroup = MAJORGROUP
        e_NumOffset_Media = MEDIA
        e_NumOffset_Modifier = MODIFIER
        e_NumOffset_PLU = PLUS
        e_NumOffset_PLULevel = PRICELEVELSOLD
        e_NumOffset_SalesGroup = SALESGROUP
        e_NumOffset_Tax = TAXRATES
        e_NumOffset_TimeBands = TIMEZONES
    End Enum

    ' The reports (0 is none: a sales file line of type 0 is no report's).
    Public Enum eNumReports
        ''' <summary>
        ''' GetReport returns Nothing for eNone, so InitCombo leaves it out and BuildSingleReport
        ''' reports no rows for it.
        ''' </summary>
        eNone
        BOOTS_WKANALYSIS
        BOOTSSTAFFDISCOUNT
        ''' <summary>
        ''' Rows and sales file lines hold these members' integer values, so a member inserted above
        ''' others renumbers every report after it.
        ''' </summary>
        Cash
        CASH_LIFT
        CASH_LIFT_TTL
        DEP_WITH_DRAW
        DEP_WITH_DRAW_ALL
        DISCOUNTS
        DISCOUNTS_ALL
        DOWNLOADRECON
        DOWNLOADRECON_ALL
        ''' <summary>
        ''' CashDecRequired compares this report's level 1 value with Cash's. Its new figures, like
        ''' the floats' and lifts', replace a row's figures instead of adding to them.
        ''' </summary>
        eCashDec
        eCustomCashDec
        eEnterFloat
        eEnterFloatClerk
        eMediaSales
        EOD_2_SUM_PRN
        eOpenTracks
        FOOD_ANALYSIS
        FOOD_ANALYSIS_ALL
        MediaBalanceValueWithoutCashlessTips
        MediaCashIn
        MEMBER_DETAILS
        NOTES_S_TCDEP_WD_REPORT
        NOTES_S_TCDEP_WD_REPORT_ALL
        NOTES_SP1100_TCDEP_WD_REPORT
        NOTES_SP1100_TCDEP_WD_REPORT_ALL
        PAID_IN_OUT
        PAYMENT_TYPES
        PAYMENT_TYPES_ALL
        PENDING_SALES
        Plu
        Sales
        SHIFTCASH_WCARDS
        SHIFTCASH_WCARDS_ALL
        SHIFTCASH_WCARDS_NET_PRN
        SHIFTCASH_WCARDS_NET_PRN_ALL
        STAFFDISCOUNT_ONACCOUNT
        StockWeighReport
        SURCHARGES
        SURCHARGES_ALL
        TCDEP_WD_REPORT
        TCDEP_WD_REPORT_ALL
        TrackReport
        Weighing
        ' The items sold for an interval, by interval, PLU and modifier (cTransaction.RecordIntervalDrinksTotals).
        IntervalDrinks
        ' The tax the sales carried, by tax rate (cTransaction.SalesRows); cPosLinkDBEvent.RPT_VAT_TOTALS.
        VatTotals
    End Enum

    Public Enum eNumStockNetCommands
        ''' <summary>
        ''' CreateStockNetCommand writes the command's integer value, then ChrW(31), then its text,
        ''' so the member order fixes the numbers the receiver gets.
        ''' </summary>
        CASHOFFTABLERECORD
        eBreakInOut
        eClockOff
        eClockOn
        eLogEOD
        enCmd63
        eTa
        LiveStoreFailureLogged
        UpdateClerk
    End Enum

End Class
