' Shows a pick-list dialog built on RoundedListview1 and fills it in the constructor according to
' an eEnquiryType. Each type takes one of two paths. Some types add fixed rows. Others open a
' database record set with a where clause, walk it, and add one row per record that passes the
' type's own filter. Extra caller rows, an optional sort and an optional preselection follow. The
' title is set last. The caller then shows the form and, after an OK result, reads SelectedOffset,
' SelectedItem, GetToggledItems or MultiSelectOffsetString. The list's click, double-click, OK and
' cancel events update m_SelectedOffset through GetSelection and close through CloseForm.
Imports System.Windows.Forms

Imports EposDatabase
Imports CustomControl.RoundedListview


Public Class frmEnquiry

    ''' <summary>
    ''' Selects which list the constructor builds. The numbering skips 18 and 32, so the values are
    ''' not contiguous. Give any new member an explicit unused value rather than relying on
    ''' position.
    ''' </summary>
    Enum eEnquiryType
        eUNKNOWN = -1
        eEcrs = 0
        ePlus = 1
        eSalesGroups = 2
        eMajorGroups = 3
        eMedias = 4
        eModifiers = 5
        eAdjustments = 6
        eClerks = 7
        eMainKeyboard = 8
        eAdjustmentGroups = 9
        ePrintGroups = 10
        ePrintNetwork = 11
        ePriceLevels = 12
        eClerkSecurity = 13
        eTaxRates = 14
        eTaxRules = 15
        eFunctionBar = 16
        eKeyPad = 17
        eLocations = 19
        eBatchReports = 20
        eEcrsAndALL = 21
        eFunctionCounts = 22
        eEcrsAndAllExceptSelf = 23
        ePrinterScreenSelect = 24
        eCID = 25
        eGT = 26
        eTimeZones = 27
        eAgeVerifyPassOrFail = 28
        eEcrsAndALLThisOneTop = 29
        eEcrsAndALLThisOneTopExcludeHandheld = 30
        eTablePlanHeader = 31
        eEFTDeviceSelection = 33
        eHours = 34
        eTrackTypes = 35
        eQuickServiceKeyboard = 36
        ePrintNetworkReceipts = 37
        eWebOrderMedias = 38
        ePlusWithKeyboardAlloc = 39
        eInterVals = 40
        ePagers = 41
        eRefusalReasons = 42
        eCustomerPaymentTypeEnquiry = 43
        ePaid_InOut_Enquiry = 44
        eDeposit_WithDraw_Enquiry = 45
        eTCDepositWithDrawEnquiry = 46
        eDiscountRateEnquiry = 47
        eGroupEnquiry = 48
        eMealGroupEnquiry = 49
        eStaffClerkEnquiry = 50
        eMemberClubsEnquiry = 51
        eMemberStatusEnquiry = 52
        eMemberGroupEnquiry = 53
        eSurchargeEnquiry = 54

    End Enum

    ''' <summary>
    ''' Read only by RoundedListview1_OnOkPressed. When True, pressing OK leaves the form open until
    ''' at least one row is toggled, so set it before the form is shown.
    ''' </summary>
    Public Property ItemMustBeSelected() As Boolean
        Get
            Return m_bItemMustBeSelected
        End Get
        Set(ByVal value As Boolean)
            m_bItemMustBeSelected = value
        End Set
    End Property


    Public Property SelectLocation() As Long
        Get
            Return m_lSelectLocation
        End Get
        Set(ByVal value As Long)
            m_lSelectLocation = value
        End Set
    End Property


    ''' <summary>
    ''' Stays Nothing for the fixed-row types (for example ePrinterScreenSelect, eFunctionCounts,
    ''' eGT, eHours). In that case the whole database block of the constructor is skipped and
    ''' RecordCount returns 0.
    ''' </summary>
    Private m_RecordSet As cRecordset
    Private m_Type As eEnquiryType
    ''' <summary>
    ''' Column passed to RoundedListview1.Sort after loading. Only values above 0 trigger a sort.
    ''' The -1 default and the 0 used by ePrintNetwork both keep the order in which rows were added.
    ''' </summary>
    Private m_iSortCol As Integer = -1
    ''' <summary>
    ''' Column 1 value of the last plain row picked, written by GetSelection. It is 0 when nothing
    ''' is selected or the cell cannot be converted.
    ''' </summary>
    Private m_SelectedOffset As Long
    Private m_objThisEcr As cECRRec
    ''' <summary>
    ''' Filter passed both to Find in the constructor and to GetRecordCount. RecordCount therefore
    ''' counts against the same where clause the list was loaded with.
    ''' </summary>
    Private m_szWhereClause As String = String.Empty
    Private m_bItemMustBeSelected As Boolean
    Private m_bMultiSelect As Boolean = False
    Private m_bShowKeyboard As Boolean
    Private m_lSelectLocation As Long = 0
    ''' <summary>
    ''' Caller-supplied rows. They are added after the fixed or header rows and before any database
    ''' rows. They may be Nothing or empty.
    ''' </summary>
    Private m_arrAditionalItems As ArrayList

    ''' <summary>
    ''' lOffsetToSelect is matched against row ItemData after loading, and -1 skips the
    ''' preselection. lExItemData means different things per type. For the terminal "this one top"
    ''' type it is a location number when greater than 0, or -1 to use this terminal's own location.
    ''' For ePlusWithKeyboardAlloc it is the number passed to BelongsToBasket when greater than 0.
    ''' The other types ignore it.
    ''' </summary>
    Public Sub New(ByVal eType As eEnquiryType, ByVal objThisEcr As cECRRec, ByVal lOffsetToSelect As Long, ByVal lExItemData As Long, ByVal bMultiSelect As Boolean, ByVal bShowKeyboard As Boolean, ByVal arrAditionalItems As ArrayList)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetControlFonts()
        m_bMultiSelect = bMultiSelect
        m_bShowKeyboard = bShowKeyboard
        m_arrAditionalItems = arrAditionalItems
        ' With the on-screen keyboard shown, typed keys go to the list, which then filters its
        ' rows as a search. Without it, the list is stretched to fill the space the keyboard would
        ' use.
        If m_bShowKeyboard Then
            OnScreenKeyboard1.Visible = True
            OnScreenKeyboard1.FocusControl = RoundedListview1
            RoundedListview1.UseFilteredSearch = True
        Else
            OnScreenKeyboard1.Visible = False
            ' Puts the list bottom 50 pixels above the form's bottom edge. For example, a
            ' 600-pixel form with the list at Top 80 gives the list a height of 470.
            RoundedListview1.Height = Me.Height - RoundedListview1.Top() - 50
        End If


        Me.StartPosition = FormStartPosition.CenterScreen
        ' Add any initialization after the InitializeComponent() call.


        Dim szOrderBy As String = String.Empty
        m_objThisEcr = objThisEcr
        m_Type = eType
        m_iSortCol = -1
        ' Every list has at least column 1 (number or code) and column 2 (description).
        ' GetSelection reads column 1, and the sorts use column 1 or 2.
        RoundedListview1.AddCol(1, 1, "XXXXXXX", StringAlignment.Near, "")
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "")
        RoundedListview1.ItemPadding = 10
        ' The button-sound flag of the current terminal drives the list's BeepDisabled. The value
        ' is only set when a current terminal record exists.
        If Not gblOptions.cThisECR Is Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eButtonSounds)
        End If




        ' Multi-select mode adds a third toggle column and a leading "<<ALL>>" row marked
        ' SelectAllItem with ItemData 0. Double-click is disabled so that a tap only toggles a row
        ' and never closes the form.
        If m_bMultiSelect = True Then
            RoundedListview1.MultiToggleMode = True
            RoundedListview1.AddCol(3, 1, "XXXX", StringAlignment.Near, String.Empty)
            RoundedListview1.SetToggleCol(3, cUsrTxt.Txt("OK"), String.Empty)
            Dim ToggleItemAll As CustomControl.RoundedListview.RoundedListViewItem
            RoundedListview1.DisableDoubleClick = True
            ToggleItemAll = New CustomControl.RoundedListview.RoundedListViewItem
            ToggleItemAll.SetItem(1, 1, 0)
            ToggleItemAll.SetItem(2, 1, cUsrTxt.Txt("<<ALL>>"))
            ToggleItemAll.ItemData = 0
            ToggleItemAll.SelectAllItem = True
            RoundedListview1.AddItem(ToggleItemAll)
        Else
            RoundedListview1.MultiToggleMode = False
        End If
        m_szWhereClause = String.Empty

        ' First pass: picks the record set (or adds fixed rows), the column headers, the sort
        ' column, the where clause, and szOrderBy. Despite its name, szOrderBy is the field whose
        ' empty value makes the loading loop skip a record.
        Select Case m_Type
            ' Terminal types order by EcrNo in the query and leave m_iSortCol at -1, so the list
            ' keeps terminal-number order. They also leave szOrderBy empty, so records with a
            ' blank description are still listed.
            Case eEnquiryType.eEcrs
                m_RecordSet = New cIRCFile
                m_RecordSet.OrderBy = "EcrNo"
                m_szWhereClause = "EcrOnline=1"

            Case eEnquiryType.eEcrsAndALL
                m_RecordSet = New cIRCFile
                m_RecordSet.OrderBy = "EcrNo"
                m_szWhereClause = "EcrOnline=1"

            Case eEnquiryType.eEcrsAndALLThisOneTop
                m_RecordSet = New cIRCFile
                m_RecordSet.OrderBy = "EcrNo"
                m_szWhereClause = "EcrOnline=1"
                ' With lExItemData = 3 the clause becomes "EcrOnline=1 AND Location=3". With -1 it
                ' uses this terminal's EcrLocation instead. Values of 0 or below other than -1
                ' leave the location unfiltered.
                If (lExItemData > 0) Then
                    m_szWhereClause = m_szWhereClause & " AND Location=" & lExItemData
                End If
                If (lExItemData = -1) Then
                    m_szWhereClause = m_szWhereClause & " AND Location=" & objThisEcr.EcrLocation
                End If

            Case eEnquiryType.eEcrsAndALLThisOneTopExcludeHandheld
                m_RecordSet = New cIRCFile
                m_RecordSet.OrderBy = "EcrNo"
                ' Handheld terminals are excluded in the query itself. This terminal is then
                ' handled separately in the second pass.
                m_szWhereClause = "EcrOnline=1 AND IsHandheld=0"


            Case eEnquiryType.eEcrsAndAllExceptSelf
                m_RecordSet = New cIRCFile
                m_RecordSet.OrderBy = "EcrNo"
                ' With this terminal as EcrNo 5 the clause reads "EcrNo <> 5 And  EcrOnline=1", so
                ' the current terminal is never loaded.
                m_szWhereClause = "EcrNo <> " & m_objThisEcr.EcrNo & " And  EcrOnline=1"

            Case eEnquiryType.ePlus
                m_RecordSet = New cPlu
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                ' Sorting on column 2 puts PLUs in description order after loading. Setting
                ' szOrderBy to "Description" drops PLUs whose description is blank.
                m_iSortCol = 2
                szOrderBy = "Description"


            Case eEnquiryType.eSalesGroups
                m_RecordSet = New cSalesGroups
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eMajorGroups
                m_RecordSet = New cMajorGroups
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eMedias
                m_RecordSet = New cMedia
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            ' Same query as eMedias. The web-order check is made per record in the loading loop,
            ' so media without the web-order flag are read but not listed.
            Case eEnquiryType.eWebOrderMedias
                m_RecordSet = New cMedia
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.ePlusWithKeyboardAlloc
                m_RecordSet = New cPlu
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eModifiers
                m_RecordSet = New cModifiers
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                ' Unlike most types, modifiers are sorted by column 1, the number column, after
                ' loading.
                m_iSortCol = 1
                szOrderBy = "Description"


            Case eEnquiryType.eAdjustments
                m_RecordSet = New cAdjustments
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eClerks
                m_RecordSet = New cClerk
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Clerk")
                RoundedListview1.ShowHeaders = True
                ' Clerks are ordered by the query's OrderBy. m_iSortCol stays -1, so the list
                ' keeps that database order.
                m_RecordSet.OrderBy = "Description"
                szOrderBy = "Description"

            Case eEnquiryType.eMainKeyboard
                m_RecordSet = New cKeyboardHead
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"
                ' Both keyboard types read the same table and are told apart only by the
                ' KeyBoardType filter: eKB1 here, eKB4 for the quick-service type.
                m_szWhereClause = "KeyBoardType=" & cKeyboardHead.eKeyBoardType.eKB1

            Case eEnquiryType.eQuickServiceKeyboard
                m_RecordSet = New cKeyboardHead
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"
                m_szWhereClause = "KeyBoardType=" & cKeyboardHead.eKeyBoardType.eKB4

            Case eEnquiryType.ePrintNetworkReceipts
                m_RecordSet = New cPrinters
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"
                m_szWhereClause = "PrinterType=" & cPrinters.ePrinters.eReceiptPrinter

            ' No szOrderBy is set here, so function-bar records are listed even when their
            ' description is empty.
            Case eEnquiryType.eFunctionBar
                m_RecordSet = New cFunctionBarDet
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
            Case eEnquiryType.eLocations
                m_RecordSet = New cLocations
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eCID
                m_RecordSet = New cCIDTypes
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"


            ' The title is set here and set again to the same text in the final Select. m_iSortCol
            ' stays -1, so pagers keep the record set's order.
            Case eEnquiryType.ePagers
                Me.Title = cUsrTxt.Txt("Select Pager")
                m_RecordSet = New cPagers
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Pager")
                RoundedListview1.ShowHeaders = True
                szOrderBy = "Description"

            Case eEnquiryType.eRefusalReasons
                Me.Title = cUsrTxt.Txt("Select Reason")
                m_RecordSet = New cReasonCodes
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Reason")
                RoundedListview1.ShowHeaders = True
                szOrderBy = "Description"
                ' Only credit refusal reason codes are loaded from the reason-code table.
                m_szWhereClause = "ReasonType=" & cReasonCodes.eReasonCodes.eCreditRefusalReasons

            Case eEnquiryType.eInterVals
                m_RecordSet = New cIntervalAreas
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"


            Case eEnquiryType.eBatchReports
                m_RecordSet = New cBatchReportsHead
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eAdjustmentGroups
                m_RecordSet = New cAdjustMentGroups
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.ePrintGroups
                m_RecordSet = New cPrintGroup
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.ePrintNetwork
                m_RecordSet = New cPrinters
                ' Sort column 0 disables the list sort, so printers appear in PrinterNo order from
                ' the query. Blank-description printers are still dropped through szOrderBy.
                m_RecordSet.OrderBy = "PrinterNo"
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 0
                szOrderBy = "Description"

            Case eEnquiryType.ePriceLevels
                m_RecordSet = New cPricelevels
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eClerkSecurity
                m_RecordSet = New cClerkSecurity
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eTablePlanHeader
                m_RecordSet = New cTablePlanHead
                RoundedListview1.SetHeaderText(1, "Level")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            Case eEnquiryType.eEFTDeviceSelection
                m_RecordSet = New cEFTDevices
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 1
                ' Only devices whose DontShowInDeviceSelection field is 0 are read. Test-mode
                ' devices are dropped later in the loop, and no szOrderBy is set, so blank
                ' descriptions are kept.
                m_szWhereClause = "DontShowInDeviceSelection=0"


            Case eEnquiryType.eTaxRates
                m_RecordSet = New cTaxRates
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"


            Case eEnquiryType.eTaxRules
                m_RecordSet = New cTaxGroupsHeader
                RoundedListview1.SetHeaderText(1, "No")
                RoundedListview1.SetHeaderText(2, "Description")
                RoundedListview1.ShowHeaders = True
                m_iSortCol = 2
                szOrderBy = "Description"

            ' Fixed three-row list with column 1 values 0, 1 and 2. These values are what
            ' GetSelection returns as SelectedOffset. m_RecordSet is Nothing, so no database, sort
            ' or preselect step runs.
            Case eEnquiryType.ePrinterScreenSelect
                Dim Item01 As RoundedListViewItem
                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, 0)
                Item01.SetItem(2, 1, cUsrTxt.Txt("Printer And Screen"))
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, 1)
                Item01.SetItem(2, 1, cUsrTxt.Txt("Screen Only"))
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, 2)
                Item01.SetItem(2, 1, cUsrTxt.Txt("Printer Only"))
                RoundedListview1.AddItem(Item01)
                m_RecordSet = Nothing

            ' One row per function counter. Column 1 and ItemData both hold the cReportTotals
            ' counter value, so SelectedOffset and ItemData-based preselection agree. The
            ' descriptions here are not passed through cUsrTxt.Txt.
            Case eEnquiryType.eFunctionCounts
                Title = cUsrTxt.Txt("Select Function Counter")
                Dim Item01 As RoundedListViewItem


                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eCorrections)
                Item01.SetItem(2, 1, "Corrections")
                Item01.ItemData = cReportTotals.eFunctionCounts.eCorrections
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eVoidTrans)
                Item01.SetItem(2, 1, "Void Transaction")
                Item01.ItemData = cReportTotals.eFunctionCounts.eVoidTrans
                RoundedListview1.AddItem(Item01)


                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eRefundBackToStock)
                Item01.SetItem(2, 1, "Refund Back To Stock")
                Item01.ItemData = cReportTotals.eFunctionCounts.eRefundBackToStock
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eRefunds)
                Item01.SetItem(2, 1, "Refund")
                Item01.ItemData = cReportTotals.eFunctionCounts.eRefunds
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eNoSales)
                Item01.SetItem(2, 1, "No Sale")
                Item01.ItemData = cReportTotals.eFunctionCounts.eNoSales
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eNoTraining)
                Item01.SetItem(2, 1, "Training")
                Item01.ItemData = cReportTotals.eFunctionCounts.eNoTraining
                RoundedListview1.AddItem(Item01)


                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eCorrectionAfterStore)
                Item01.SetItem(2, 1, "Correction After Store")
                Item01.ItemData = cReportTotals.eFunctionCounts.eCorrectionAfterStore
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eTransCounts)
                Item01.SetItem(2, 1, "Transactions")
                Item01.ItemData = cReportTotals.eFunctionCounts.eTransCounts
                RoundedListview1.AddItem(Item01)


                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eTips)
                Item01.SetItem(2, 1, "Tips")
                Item01.ItemData = cReportTotals.eFunctionCounts.eTips
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eRemoveServiceCharge)
                Item01.SetItem(2, 1, "Removed Serv Charge")
                Item01.ItemData = cReportTotals.eFunctionCounts.eRemoveServiceCharge
                RoundedListview1.AddItem(Item01)


                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eCovers)
                Item01.SetItem(2, 1, "Covers")
                Item01.ItemData = cReportTotals.eFunctionCounts.eCovers
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eServiceCharges)
                Item01.SetItem(2, 1, "Service Charge")
                Item01.ItemData = cReportTotals.eFunctionCounts.eServiceCharges
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eEftGratuity)
                Item01.SetItem(2, 1, "EFT Gratuity")
                Item01.ItemData = cReportTotals.eFunctionCounts.eEftGratuity
                RoundedListview1.AddItem(Item01)


                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eEftCashBack)
                Item01.SetItem(2, 1, "EFT Cash Back")
                Item01.ItemData = cReportTotals.eFunctionCounts.eEftCashBack
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eOnAccount)
                Item01.SetItem(2, 1, "On Account")
                Item01.ItemData = cReportTotals.eFunctionCounts.eOnAccount
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.ePaidOuts)
                Item01.SetItem(2, 1, "Paid Outs")
                Item01.ItemData = cReportTotals.eFunctionCounts.ePaidOuts
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cReportTotals.eFunctionCounts.eFloat)
                Item01.SetItem(2, 1, "Float")
                Item01.ItemData = cReportTotals.eFunctionCounts.eFloat
                RoundedListview1.AddItem(Item01)
                m_RecordSet = Nothing

            ' Two fixed rows with column 1 values 1 and 2 and no ItemData. m_RecordSet is never
            ' assigned here, so the database block is skipped.
            Case eEnquiryType.eGT
                Title = cUsrTxt.Txt("Select GT Total")
                Dim Item01 As RoundedListViewItem
                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, 1)
                Item01.SetItem(2, 1, cUsrTxt.Txt("GT1"))
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, 2)
                Item01.SetItem(2, 1, cUsrTxt.Txt("GT2"))
                RoundedListview1.AddItem(Item01)

            ' Fixed pass/fail list: column 1 is 1 for the passed check and 2 for the failed check.
            ' This title is not overwritten later, because the final Select has no case for this
            ' type.
            Case eEnquiryType.eAgeVerifyPassOrFail
                Title = cUsrTxt.Txt("Select Age Verify")
                Dim Item01 As RoundedListViewItem
                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, 1)
                Item01.SetItem(2, 1, cUsrTxt.Txt("Age Check OK"))
                RoundedListview1.AddItem(Item01)

                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, 2)
                Item01.SetItem(2, 1, cUsrTxt.Txt("Age Check Failed"))
                RoundedListview1.AddItem(Item01)

            Case eEnquiryType.eTimeZones
                Title = cUsrTxt.Txt("Select Time Zone")
                ' Rows come entirely from TimeBands.InitListView. The title set here stays because
                ' the final Select has no case for time zones.
                cReportTotals.TimeBands.InitListView(RoundedListview1)

            ' Builds 24 rows on an arbitrary fixed day. The first row has column 1 and ItemData 0
            ' with text "00:00 - 00:59", the next is 1 with "01:00 - 01:59", and the last is 23
            ' with "23:00 - 23:59".
            Case eEnquiryType.eHours
                Title = cUsrTxt.Txt("Select Hour")
                Dim dtHour As DateTime
                Dim dtHour1 As DateTime
                dtHour = New DateTime(2000, 1, 1, 0, 0, 0)
                Dim i As Integer = 0
                Do
                    ' The end label is the start plus 59 minutes, so each range closes one minute
                    ' before the next hour starts.
                    dtHour1 = dtHour.AddMinutes(59)
                    Dim Item01 As RoundedListViewItem
                    Item01 = New RoundedListViewItem
                    Item01.SetItem(1, 1, i)
                    Item01.SetItem(2, 1, dtHour.Hour.ToString.PadLeft(2, "0"c) & ":" & dtHour.Minute.ToString.PadLeft(2, "0"c) _
                    & " - " & dtHour1.Hour.ToString.PadLeft(2, "0"c) & ":" & dtHour1.Minute.ToString.PadLeft(2, "0"c))
                    Item01.ItemData = i
                    RoundedListview1.AddItem(Item01)
                    i += 1
                    dtHour = dtHour.AddHours(1)
                Loop While dtHour.Day = 1

            ' The first row uses eTrackType.eNone, labelled "All Types". Each row stores the track
            ' type in both column 1 and ItemData.
            Case eEnquiryType.eTrackTypes
                Title = cUsrTxt.Txt("Select Type")
                Dim Item01 As RoundedListViewItem
                Dim TrackType As cTransaction.eTrackType
                TrackType = cTransaction.eTrackType.eNone
                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, TrackType)
                Item01.SetItem(2, 1, cUsrTxt.Txt("All Types"))
                Item01.ItemData = TrackType
                RoundedListview1.AddItem(Item01)
                TrackType = cTransaction.eTrackType.eClerk
                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, TrackType)
                Item01.SetItem(2, 1, cUsrTxt.Txt("Clerk"))
                Item01.ItemData = TrackType
                RoundedListview1.AddItem(Item01)
                TrackType = cTransaction.eTrackType.eTable
                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cTransaction.eTrackType.eTable)
                Item01.SetItem(2, 1, cUsrTxt.Txt("Table"))
                Item01.ItemData = TrackType
                RoundedListview1.AddItem(Item01)
                TrackType = cTransaction.eTrackType.eTab
                Item01 = New RoundedListViewItem
                Item01.SetItem(1, 1, cTransaction.eTrackType.eTab)
                Item01.SetItem(2, 1, cUsrTxt.Txt("Tab"))
                Item01.ItemData = TrackType
                RoundedListview1.AddItem(Item01)

        End Select
        ' The form starts with no result. Only CloseForm, called from the OK, double-click and
        ' cancel handlers, sets OK or Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.None
        ' Caller rows go in before the database rows. They are still subject to the later sort,
        ' and they can be matched by the ItemData preselection.
        If Not m_arrAditionalItems Is Nothing Then
            If m_arrAditionalItems.Count > 0 Then
                For Each obj As RoundedListViewItem In m_arrAditionalItems
                    RoundedListview1.AddItem(obj)
                Next
            End If
        End If

        If Not m_RecordSet Is Nothing Then

            ' Loads the records matching m_szWhereClause. The flag passed alongside the clause is
            ' False in every call here.
            m_RecordSet.Find(m_szWhereClause, False)

            Select Case m_Type
                Case eEnquiryType.eEcrsAndALL
                    ' Adds the toggle column only if multi-select has not already done so, which
                    ' avoids a second column 3 and a second ALL row. The "<<ALL TERMINALS>>" row
                    ' appears only when more than one terminal matches. With one terminal the row
                    ' would add nothing.
                    If RoundedListview1.MultiToggleMode = False Then
                        RoundedListview1.MultiToggleMode = True
                        RoundedListview1.AddCol(3, 1, 80, StringAlignment.Near, "")
                        RoundedListview1.SetToggleCol(3, cUsrTxt.Txt("OK"), "")
                        RoundedListview1.DisableDoubleClick = True
                        If m_RecordSet.GetRecordCount(m_szWhereClause) > 1 Then
                            Dim Item01 As RoundedListViewItem
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, 0)
                            Item01.SetItem(2, 1, cUsrTxt.Txt("<<ALL TERMINALS>>"))
                            Item01.SelectAllItem = True
                            Item01.ItemData = 0
                            RoundedListview1.AddItem(Item01)
                        End If
                    End If

                Case eEnquiryType.eEcrsAndALLThisOneTop
                    ' Multi-toggle is forced on whatever the constructor flag was. The original
                    ' mode is remembered so that the ALL row is not added twice when multi-select
                    ' already added "<<ALL>>". Column 3 is added here even when multi-select
                    ' already added it.
                    Dim bOldMultiToggleMode As Boolean
                    bOldMultiToggleMode = RoundedListview1.MultiToggleMode
                    RoundedListview1.MultiToggleMode = True
                    RoundedListview1.AddCol(3, 1, 80, StringAlignment.Near, "")
                    RoundedListview1.SetToggleCol(3, cUsrTxt.Txt("OK"), "")
                    RoundedListview1.DisableDoubleClick = True
                    If (m_RecordSet.GetRecordCount(m_szWhereClause) > 1) Then
                        If bOldMultiToggleMode = False Then
                            Dim Item01 As RoundedListViewItem
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, 0)
                            Item01.SetItem(2, 1, cUsrTxt.Txt("<<ALL TERMINALS>>"))
                            Item01.ItemData = 0
                            Item01.SelectAllItem = True
                            RoundedListview1.AddItem(Item01)
                        End If
                    End If
                    ' This terminal is placed right after the ALL row, pre-toggled, unless a
                    ' specific location was requested that differs from its own. For example,
                    ' lExItemData = 3 while this terminal's location is 2 leaves it out. With -1
                    ' it is always shown, because the query already filtered on its own location.
                    Dim bAllowThisEcr As Boolean
                    bAllowThisEcr = True

                    If lExItemData > 0 Then
                        If Not m_objThisEcr.EcrLocation = lExItemData Then
                            bAllowThisEcr = False
                        End If
                    End If
                    If bAllowThisEcr Then
                        Dim Item01 As RoundedListViewItem
                        Item01 = New RoundedListViewItem
                        Item01.SetItem(1, 1, m_objThisEcr.EcrNo)
                        Item01.SetItem(2, 1, m_objThisEcr.Description)
                        Item01.ItemData = m_objThisEcr.EcrNo
                        Item01.SelectAllItem = False
                        Item01.ToggleState = True
                        RoundedListview1.AddItem(Item01)
                    End If

                ' The current terminal is pre-toggled at the top only when its platform is
                ' eRegister. The loop below skips it in every case, so a non-register terminal
                ' does not appear at all.
                Case eEnquiryType.eEcrsAndALLThisOneTopExcludeHandheld
                    RoundedListview1.MultiToggleMode = True
                    RoundedListview1.AddCol(3, 1, 80, StringAlignment.Near, "")
                    RoundedListview1.SetToggleCol(3, cUsrTxt.Txt("OK"), "")
                    RoundedListview1.DisableDoubleClick = True
                    If (m_RecordSet.GetRecordCount(m_szWhereClause) > 1) Then
                        Dim Item01 As RoundedListViewItem
                        Item01 = New RoundedListViewItem
                        Item01.SetItem(1, 1, 0)
                        Item01.SetItem(2, 1, cUsrTxt.Txt("<<ALL TERMINALS>>"))
                        Item01.ItemData = 0
                        Item01.SelectAllItem = True
                        RoundedListview1.AddItem(Item01)
                    End If
                    If m_objThisEcr.Platform = cECRRec.eNumPlatform.eRegister Then
                        Dim Item01 As RoundedListViewItem
                        Item01 = New RoundedListViewItem
                        Item01.SetItem(1, 1, m_objThisEcr.EcrNo)
                        Item01.SetItem(2, 1, m_objThisEcr.Description)
                        Item01.ItemData = m_objThisEcr.EcrNo
                        Item01.SelectAllItem = False
                        Item01.ToggleState = True
                        RoundedListview1.AddItem(Item01)
                    End If

                ' Multi-toggle is forced on for this type. The current terminal is already
                ' excluded by the where clause, so the ALL row is added only when more than one
                ' other terminal is online.
                Case eEnquiryType.eEcrsAndAllExceptSelf
                    RoundedListview1.MultiToggleMode = True
                    RoundedListview1.AddCol(3, 1, 80, StringAlignment.Near, "")
                    RoundedListview1.SetToggleCol(3, cUsrTxt.Txt("OK"), "")
                    RoundedListview1.DisableDoubleClick = True
                    If (m_RecordSet.GetRecordCount(m_szWhereClause) > 1) Then
                        Dim Item01 As RoundedListViewItem
                        Item01 = New RoundedListViewItem
                        Item01.SetItem(1, 1, 0)
                        Item01.SetItem(2, 1, cUsrTxt.Txt("<<ALL TERMINALS>>"))
                        Item01.ItemData = 0
                        Item01.SelectAllItem = True
                        RoundedListview1.AddItem(Item01)
                    End If


            End Select
            ' Walks every record from Find. Each record either yields one row or is skipped, and
            ' MoveNext runs in both cases, so a skipped record cannot stall the loop.
            Do While m_RecordSet.EOF = False
                Dim bAddRec As Boolean = True
                ' When a type set szOrderBy, a record whose value in that field is an empty string
                ' is skipped entirely. For most types this means items with a blank description
                ' never appear.
                If szOrderBy.Length > 0 Then
                    If CStr(m_RecordSet.Fields(szOrderBy)).Length = 0 Then
                        bAddRec = False
                    End If
                End If
                If bAddRec Then
                    Dim Item01 As RoundedListViewItem
                    ' Item01 stays Nothing for any type without a case below, or when a case's own
                    ' filter rejects the record, and nothing is then added.
                    Item01 = Nothing

                    Select Case (m_Type)
                        Case eEnquiryType.eEcrs
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.IntValue("EcrNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("EcrNo")


                        ' The record is loaded into a cMediaRec only to read its WebOrderMedia
                        ' flag. Media without it are skipped.
                        Case eEnquiryType.eWebOrderMedias
                            Dim objMedia As New cMediaRec
                            objMedia.InitFromDatabase(m_RecordSet)
                            If objMedia.WebOrderMedia = True Then
                                Item01 = New RoundedListViewItem
                                Item01.SetItem(1, 1, m_RecordSet.Fields("MediaNo"))
                                Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                                Item01.ItemData = m_RecordSet.Fields("MediaNo")
                            End If

                        Case eEnquiryType.ePlusWithKeyboardAlloc
                            Dim objPlu As New cPluRec
                            Dim objAllocFile As New cAdjustMentGroupsDetail
                            Dim bShow As Boolean = False
                            objPlu.InitFromDatabase(m_RecordSet)
                            ' With a basket number above 0, only PLUs that BelongsToBasket accepts
                            ' are listed. With 0 or below, every PLU that passed the description
                            ' check is listed.
                            If lExItemData > 0 Then
                                bShow = objAllocFile.BelongsToBasket(CInt(lExItemData), objPlu, 0, String.Empty, False, gblOptions.szAppPath)
                            Else
                                bShow = True
                            End If
                            If bShow = True Then
                                Item01 = New RoundedListViewItem
                                Item01.SetItem(1, 1, m_RecordSet.LongValue("PluNo"))
                                Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                                Item01.ItemData = m_RecordSet.LongValue("PluNo")
                            End If


                        Case eEnquiryType.eEcrsAndALL
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.IntValue("EcrNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("EcrNo")

                        ' The current terminal was already added at the top, pre-toggled, in the
                        ' second pass. It is skipped here so that it does not appear twice.
                        Case eEnquiryType.eEcrsAndALLThisOneTop
                            If Not m_RecordSet.IntValue("EcrNo") = m_objThisEcr.EcrNo Then
                                Item01 = New RoundedListViewItem
                                Item01.SetItem(1, 1, m_RecordSet.IntValue("EcrNo"))
                                Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                                Item01.ItemData = m_RecordSet.Fields("EcrNo")
                            End If

                        Case eEnquiryType.eEcrsAndALLThisOneTopExcludeHandheld
                            ' Skipped for the same reason as above. If the current terminal is not
                            ' a register it was not added at the top either, so it is absent from
                            ' this list.
                            If Not m_RecordSet.IntValue("EcrNo") = m_objThisEcr.EcrNo Then
                                Item01 = New RoundedListViewItem
                                Item01.SetItem(1, 1, m_RecordSet.IntValue("EcrNo"))
                                Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                                Item01.ItemData = m_RecordSet.Fields("EcrNo")
                            End If


                        Case eEnquiryType.eEcrsAndAllExceptSelf
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.IntValue("EcrNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("EcrNo")


                        Case eEnquiryType.ePlus
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("PluNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("PluNo")

                        Case eEnquiryType.eSalesGroups
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("SalesGroupNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("SalesGroupNo")

                        Case eEnquiryType.eMajorGroups
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("MajorGroupNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("MajorGroupNo")

                        Case eEnquiryType.eMedias
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("MediaNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("MediaNo")

                        Case eEnquiryType.eModifiers
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.IntValue("ModifierNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.IntValue("ModifierNo")

                        Case eEnquiryType.eAdjustments
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("AdjustMentNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("AdjustMentNo")

                        Case eEnquiryType.eClerks
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("ClerkID"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("ClerkID")

                        Case eEnquiryType.eMainKeyboard
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("KeyboardNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("KeyboardNo")

                        Case eEnquiryType.eQuickServiceKeyboard
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("KeyboardNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("KeyboardNo")

                        Case eEnquiryType.ePrintNetworkReceipts
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.LongValue("PrinterNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.LongValue("PrinterNo")

                        ' Function-bar rows carry only columns 1 and 2. ItemData is not set, so
                        ' ItemData-based preselection and MultiSelectOffsetString have no value to
                        ' use for these rows.
                        Case eEnquiryType.eFunctionBar
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("KeyboardNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))

                        Case eEnquiryType.eKeyPad
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("KeyboardNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("KeyboardNo")
                        Case eEnquiryType.eLocations
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("LocationNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("LocationNo")

                        Case eEnquiryType.eCID
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("CIDNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("CIDNo")

                        Case eEnquiryType.eInterVals
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.LongValue("AreaNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.LongValue("AreaNo")

                        ' ItemData holds the whole pager record rather than a number, so a caller
                        ' reading SelectedItem gets the record directly. Column 1 shows
                        ' PagerOffset, and that is what SelectedOffset returns.
                        Case eEnquiryType.ePagers
                            Dim objPager As New cPagers.cPagersRec
                            objPager.InitFromDatabase(m_RecordSet)
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, objPager.PagerOffset)
                            Item01.SetItem(2, 1, objPager.Description)
                            Item01.ItemData = objPager


                        ' As with pagers, ItemData is the full reason-code record. Column 1 is its
                        ' code number.
                        Case eEnquiryType.eRefusalReasons
                            Dim objReason As New cReasonCodesRec
                            objReason.InitFromDatabase(m_RecordSet)
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, objReason.m_lCodeNo)
                            Item01.SetItem(2, 1, objReason.Description)
                            Item01.ItemData = objReason

                        Case eEnquiryType.eBatchReports
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("ReportNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("ReportNo")


                        Case eEnquiryType.eAdjustmentGroups
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("AdjustmentNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("AdjustmentNo")

                        Case eEnquiryType.ePrintGroups
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("PrintGroupNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("PrintGroupNo")

                        Case eEnquiryType.ePrintNetwork
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("PrinterNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("PrinterNo")

                        Case eEnquiryType.ePriceLevels
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("PriceLevelNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("PriceLevelNo")

                        Case eEnquiryType.eClerkSecurity
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("SecurityLevel"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("SecurityLevel")

                        Case eEnquiryType.eTablePlanHeader
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("LevelNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("LevelNo")

                        ' Devices in test mode are skipped. ItemData2 carries the device's
                        ' IPAddress so the caller can use it without reading the record again.
                        Case eEnquiryType.eEFTDeviceSelection
                            Dim objEFT As New cEFTDeviceRec
                            objEFT.InitFromDatabase(m_RecordSet)
                            If Not objEFT.EftMode = cEFTDevices.eEftMode.eTest Then
                                Item01 = New RoundedListViewItem
                                Item01.SetItem(1, 1, m_RecordSet.IntValue("EFTNo"))
                                Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                                Item01.ItemData = m_RecordSet.IntValue("EFTNo")
                                Item01.ItemData2 = m_RecordSet.StringValue("IPAddress")
                            End If

                        Case eEnquiryType.eTaxRates
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("TaxNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("TaxNo")

                        Case eEnquiryType.eTaxRules
                            Item01 = New RoundedListViewItem
                            Item01.SetItem(1, 1, m_RecordSet.Fields("TaxGroupNo"))
                            Item01.SetItem(2, 1, m_RecordSet.StringValue("Description"))
                            Item01.ItemData = m_RecordSet.Fields("TaxGroupNo")

                    End Select
                    If Item01 IsNot Nothing Then
                        RoundedListview1.AddItem(Item01)
                    End If
                End If
                m_RecordSet.MoveNext()
            Loop
            ' The record set is closed after loading. RecordCount later calls GetRecordCount on
            ' this same object with m_szWhereClause.
            m_RecordSet.Close()
            ' The sort runs after all rows are in, including the ALL, current-terminal and caller
            ' rows.
            If m_iSortCol > 0 Then
                RoundedListview1.Sort( _
                m_iSortCol, RoundedListViewItem.eSortOrder.eAscending)
            End If
            ' Preselection matches ItemData, not column 1. For example, passing 7 for ePlus
            ' selects the PLU whose PluNo is 7. Fixed-row types never reach this line, because it
            ' sits inside the database block.
            If lOffsetToSelect > -1 Then
                RoundedListview1.SelectItemFromItemData(lOffsetToSelect)
            End If
        End If
        ' Sets the title for most types. Types with no case here (for example eFunctionCounts,
        ' eGT, eTimeZones, eAgeVerifyPassOrFail) keep the title set in the first Select, and
        ' ePrinterScreenSelect gets none.
        Select Case m_Type
            Case eEnquiryType.ePagers
                Title = cUsrTxt.Txt("Select Pager")
            Case eEnquiryType.eEcrs
                Me.Title = cUsrTxt.Txt("Select Terminal")
            Case eEnquiryType.eEcrsAndALL
                Me.Title = cUsrTxt.Txt("Select Terminal")
            Case eEnquiryType.eEcrsAndAllExceptSelf
                Me.Title = cUsrTxt.Txt("Select Terminal")
            Case eEnquiryType.eEcrsAndALLThisOneTop
                Me.Title = cUsrTxt.Txt("Select Terminal")
            Case eEnquiryType.eEcrsAndALLThisOneTopExcludeHandheld
                Me.Title = cUsrTxt.Txt("Select Terminal")
            Case eEnquiryType.ePlus
                Me.Title = cUsrTxt.Txt("Select Plu")
            Case eEnquiryType.eSalesGroups
                Me.Title = cUsrTxt.Txt("Select Sales Group")
            Case eEnquiryType.eMajorGroups
                Me.Title = cUsrTxt.Txt("Select Major Group")
            Case eEnquiryType.eMedias
                Me.Title = cUsrTxt.Txt("Select Media")
            Case eEnquiryType.eWebOrderMedias
                Me.Title = cUsrTxt.Txt("Select Media")
            Case eEnquiryType.ePlusWithKeyboardAlloc
                Me.Title = cUsrTxt.Txt("Select PLU")
            Case eEnquiryType.eModifiers
                Me.Title = cUsrTxt.Txt("Select Modifier")
            Case eEnquiryType.eAdjustments
                Me.Title = cUsrTxt.Txt("Select Adjustment")
            Case eEnquiryType.eClerks
                Me.Title = cUsrTxt.Txt("Select Clerk")
            Case eEnquiryType.eMainKeyboard
                Me.Title = cUsrTxt.Txt("Select Keyboard")
            Case eEnquiryType.eQuickServiceKeyboard
                Me.Title = cUsrTxt.Txt("Select QuickService Keyboard")
            Case eEnquiryType.eFunctionBar
                Me.Title = cUsrTxt.Txt("Select Function")
            Case eEnquiryType.eKeyPad
                Me.Title = cUsrTxt.Txt("Select Keyboard")
            Case eEnquiryType.eLocations
                Me.Title = cUsrTxt.Txt("Select Location")
            Case eEnquiryType.eCID
                Me.Title = cUsrTxt.Txt("Select CID Type")
            Case eEnquiryType.eBatchReports
                Me.Title = cUsrTxt.Txt("Select Report")
            Case eEnquiryType.eRefusalReasons
                Me.Title = cUsrTxt.Txt("Select Reason")
            Case eEnquiryType.eInterVals
                Me.Title = cUsrTxt.Txt("Select Interval Area")
            Case eEnquiryType.eAdjustmentGroups
                Me.Title = cUsrTxt.Txt("Select Adjustment Group")
            Case eEnquiryType.ePrintGroups
                Me.Title = cUsrTxt.Txt("Select Printer Group")
            Case eEnquiryType.ePrintNetwork
                Me.Title = cUsrTxt.Txt("Select Printer")
            Case eEnquiryType.ePrintNetworkReceipts
                Me.Title = cUsrTxt.Txt("Select Receipt Printer")
            Case eEnquiryType.ePriceLevels
                Me.Title = cUsrTxt.Txt("Select Price Level")
            Case eEnquiryType.eClerkSecurity
                Me.Title = cUsrTxt.Txt("Select Security Level")
            Case eEnquiryType.eTablePlanHeader
                Me.Title = cUsrTxt.Txt("Select Level")
            Case eEnquiryType.eEFTDeviceSelection
                Me.Title = cUsrTxt.Txt("Select EFT Device")
            Case eEnquiryType.eTaxRates
                Me.Title = cUsrTxt.Txt("Select Tax Rate")
            Case eEnquiryType.eTaxRules
                Me.Title = cUsrTxt.Txt("Select Tax Rule")
            Case eEnquiryType.eHours
                Me.Title = cUsrTxt.Txt("Select Hour")
            Case eEnquiryType.eTrackTypes
                Me.Title = cUsrTxt.Txt("Select Transaction Type")
        End Select
    End Sub

    ''' <summary>
    ''' Valid after the form closes with OK. It holds the column 1 value of the chosen row, or 0
    ''' when nothing was chosen.
    ''' </summary>
    Public ReadOnly Property SelectedOffset() As Long
        Get
            Return m_SelectedOffset
        End Get
    End Property

    ''' <summary>
    ''' Rows toggled in multi-toggle mode, as returned by the list control. The form does not copy
    ''' or filter them.
    ''' </summary>
    Public ReadOnly Property GetToggledItems() As ArrayList
        Get
            Return RoundedListview1.GetSelectedToggledItems
        End Get
    End Property

    Public Function GetToggledItemsSorted(ByVal iCol As Integer, ByVal eSortOrder As RoundedListViewItem.eSortOrder) As ArrayList
        Return RoundedListview1.GetSelectedToggledItemsSorted(iCol, eSortOrder)
    End Function

    ''' <summary>
    ''' Joins the ItemData of each toggled row with commas. For example, rows with ItemData 2, 5 and
    ''' 7 give "2,5,7", and no toggled rows give an empty string.
    ''' </summary>
    Public ReadOnly Property MultiSelectOffsetString() As String
        Get
            Dim objItem As RoundedListViewItem
            Dim szOffset As String = String.Empty
            For Each objItem In GetToggledItems
                If szOffset.Length > 0 Then
                    szOffset = szOffset + ","
                End If
                szOffset = szOffset & cUtilities.ObjectToString(objItem.ItemData)
            Next
            Return szOffset
        End Get
    End Property

    ''' <summary>
    ''' Counts matching records again through m_szWhereClause. It can differ from ItemsCount,
    ''' because the loop skips records with blank descriptions, test devices, non-web media and
    ''' similar cases, and fixed rows are never counted.
    ''' </summary>
    Public ReadOnly Property RecordCount() As Long
        Get
            If m_RecordSet Is Nothing Then Return 0
            Return (m_RecordSet.GetRecordCount(m_szWhereClause))
        End Get
    End Property

    Public Sub SelectAll()
        RoundedListview1.SelectAll()
    End Sub

    Public ReadOnly Property ItemsCount() As Integer
        Get
            Return (RoundedListview1.ItemsCount)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first row in the list's current order, after any sort. Any exception from
    ''' Items(0), such as on an empty list, is swallowed and Nothing is returned.
    ''' </summary>
    Public ReadOnly Property GetFirstItem() As RoundedListViewItem
        Get
            Dim objRet As RoundedListViewItem = Nothing
            Try
                objRet = RoundedListview1.Items(0)

            Catch ex As Exception

            End Try
            Return objRet
        End Get
    End Property

    ''' <summary>
    ''' Copies column 1 of the selected row into m_SelectedOffset. With no selection the value
    ''' becomes 0.
    ''' </summary>
    Private Sub GetSelection()
        Dim objItem As RoundedListViewItem

        objItem = RoundedListview1.SelectedItem
        If objItem Is Nothing Then
            m_SelectedOffset = 0
        Else
            ' A SelectAllItem row (ALL or ALL TERMINALS) leaves m_SelectedOffset at whatever it
            ' held before. A column 1 value that cannot convert to Long sets it to 0.
            If Not objItem.SelectAllItem Then
                Try
                    m_SelectedOffset = objItem.Item(1, 1)
                Catch ex As Exception
                    m_SelectedOffset = 0
                End Try
            End If
        End If

    End Sub

    Public ReadOnly Property SelectedItem() As RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem
        End Get
    End Property

    Private Sub RoundedListview1_ItemClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.ItemClicked
        GetSelection()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Double-click closes with OK only in single-select mode. In toggle mode the selection is
    ''' finished with the OK button instead.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If Not RoundedListview1.MultiToggleMode Then
            GetSelection()
            CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' The selection is captured before any checks. The form closes with OK only if the
    ''' ItemMustBeSelected rule is met and a row is currently selected. Otherwise the form stays
    ''' open with no result set.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        GetSelection()
        Dim bCanClose As Boolean = True

        If Me.m_bItemMustBeSelected Then
            If Me.RoundedListview1.GetSelectedToggledItems.Count < 1 Then
                bCanClose = False
            End If
        End If
        If bCanClose Then
            If Not Me.RoundedListview1.SelectedItem Is Nothing Then
                CloseForm(Windows.Forms.DialogResult.OK)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Column sizing runs on Load, once the constructor has filled every row, so the widths fit the
    ''' actual text of the first two columns.
    ''' </summary>
    Private Sub frmEnquiry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        RoundedListview1.SizeToCols(2)
    End Sub
End Class
