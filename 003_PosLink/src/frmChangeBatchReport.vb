''' <summary>
''' Edits one detail line of a batch report: the report type, up to three offset selections, display
''' flags and a custom operator and totalizer. The argument-taking constructor fills the combos,
''' copies the record passed in onto the controls, and replays the report-type selection handler so
''' the offset combos exist before the stored offsets are selected. Choosing a report type calls
''' InitComboType, which asks the chosen report for the kind of each of its three offsets and fills
''' the matching combo from the database or a fixed list. When OK is pressed, the control values are
''' written back into the same record, which the caller reads through DetRecord.
''' </summary>
Public Class frmChangeBatchReport
    Inherits frmProgramBase

    ''' <summary>
    ''' Used here only to fill the custom operator combo in the constructor.
    ''' </summary>
    Private m_rstBatchReportDet As New EposDatabase.cBatchReportsDet
    ''' <summary>
    ''' Detail record being edited: it is read into the controls in the constructor and written back
    ''' in the OK handler.
    ''' </summary>
    Private m_objRec As EposDatabase.cBatchReportsDetRec
    ''' <summary>
    ''' True when the record is new; the constructor uses it to hide the Delete button.
    ''' </summary>
    Private m_bNewRecord As Boolean = False
    ''' <summary>
    ''' Batch report number passed to the constructor; it is also shown in txtAdjID.
    ''' </summary>
    Private m_lBatchReportNo As Long


    ''' <summary>
    ''' Parameterless constructor: it builds the controls but loads no record, so m_objRec stays
    ''' Nothing and no combo is filled.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_bDoesNotBroadcast = True

    End Sub
#Region "combo loading events"
    ''' <summary>
    ''' Fills an offset combo with "All" (-1), "Prompt" (-2), then one entry per media row in
    ''' MediaNo order, each storing its MediaNo as ItemData. Most of the Init methods below follow
    ''' this pattern and only change the table, key field and labels. They append to the combo
    ''' without clearing it, so the caller must empty it first, as
    ''' comReportType01_SelectionChangeCommitted does.
    ''' </summary>
    Private Sub InitMediaCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        ' Enabling the combo here is what marks an offset as in use: the selection handler
        ' disables all three first, and the OK handler saves -1 for any combo still disabled.
        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Medias")
        ' -1 is the "All" value. It is also the fallback the selection handler restores when a
        ' combo had no selection.
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Media")
        ' -2 marks "Prompt"; real keys from the table follow after it.
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colMedias As New EposDatabase.cMedia
        colMedias.OrderBy = "MediaNo"

        ' If Find returns False, the combo keeps only the two fixed entries and the loop is
        ' skipped.
        If colMedias.Find("", True) Then
            While colMedias.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colMedias.Fields("Description"))
                objItem.ItemData = colMedias.Fields("MediaNo")
                objCombo.Items.Add(objItem)

                colMedias.MoveNext()
            End While
        End If
        ' Closed whether or not any rows were found.
        colMedias.Close()

    End Sub

    ''' <summary>
    ''' Same pattern as InitMediaCombo, listing adjustments by AdjustMentNo.
    ''' </summary>
    Private Sub InitAdjustmentCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Adjustments")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Adjustment")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cAdjustments
        colRec.OrderBy = "AdjustMentNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("AdjustMentNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Same pattern, listing PLUs by PluNo, with the PluNo as ItemData.
    ''' </summary>
    Private Sub InitPluCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Plus")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Plu")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cPlu
        colRec.OrderBy = "PluNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("PluNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Same pattern for DRS values, except that the Offset column is used both for ordering and as
    ''' the stored ItemData.
    ''' </summary>
    Private Sub InitDRSCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All DRS")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For DRS")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cDRSValues
        colRec.OrderBy = "Offset"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("Offset")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Same pattern for interval areas, keyed on AreaNo.
    ''' </summary>
    Private Sub InitInterValCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Intervals")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Interval")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cIntervalAreas
        colRec.OrderBy = "AreaNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("AreaNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Fixed list with no database lookup: after the two fixed entries come GT1 and GT2, with
    ''' ItemData 1 and 2.
    ''' </summary>
    Private Sub InitGTCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem
        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Totals")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Total")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "GT1")
        objItem.ItemData = 1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "GT2")
        objItem.ItemData = 2
        objCombo.Items.Add(objItem)

    End Sub

    ''' <summary>
    ''' Same pattern for CID types, keyed on CIDNo.
    ''' </summary>
    Private Sub InitCIDCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All CID")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For CID")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cCIDTypes
        colRec.OrderBy = "CIDNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("CIDNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Builds one entry per hour of a day from a fixed date, so no database is read; the ItemData
    ''' is the hour index from 0 to 23.
    ''' </summary>
    Private Sub InitHourCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim dtHourStartTime As New Date(2000, 1, 1, 0, 0, 0)
        Dim objItem As CustomControl.ComboBoxExItem
        Dim dtHourEndTime As Date
        Dim nCountHours As Integer = 0

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Hours")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Hour")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        ' Each pass labels a one-hour window as "start - start plus 59 minutes": the third pass
        ' shows "02:00 - 02:59" with ItemData 2.
        Do
            dtHourEndTime = dtHourStartTime.AddMinutes(59)
            objItem = New CustomControl.ComboBoxExItem
            ' PadLeft keeps every part two digits wide, so hour 9 shows as "09:00 - 09:59".
            objItem.SetItem(1, dtHourStartTime.Hour.ToString.PadLeft(2, "0"c) & ":" & dtHourStartTime.Minute.ToString.PadLeft(2, "0"c) & " - " & dtHourEndTime.Hour.ToString.PadLeft(2, "0"c) & ":" & dtHourEndTime.Minute.ToString.PadLeft(2, "0"c))
            objItem.ItemData = nCountHours
            objCombo.Items.Add(objItem)

            nCountHours += 1
            ' Adding the 24th hour moves the date from the 1st to the 2nd, so the loop condition
            ' on Day ends it after exactly 24 entries.
            dtHourStartTime = dtHourStartTime.AddHours(1)
        Loop While dtHourStartTime.Day = 1

    End Sub

    ''' <summary>
    ''' Same pattern for clerks, ordered by ClerkID, with the ClerkID as ItemData.
    ''' </summary>
    Private Sub InitClerkCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Clerks")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Clerk")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cClerk
        colRec.OrderBy = "ClerkID"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("ClerkID")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub


    ''' <summary>
    ''' Same pattern for major groups, keyed on MajorGroupNo.
    ''' </summary>
    Private Sub InitMajorCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Major Groups")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Major Group")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cMajorGroups
        colRec.OrderBy = "MajorGroupNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("MajorGroupNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Same pattern for sales groups, keyed on SalesGroupNo.
    ''' </summary>
    Private Sub InitSalesGroupCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Sales Groups")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Sales Group")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cSalesGroups
        colRec.OrderBy = "SalesGroupNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("SalesGroupNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Same pattern for primary groups, keyed on PrimaryGroupNo.
    ''' </summary>
    Private Sub InitPrimaryGroupCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Primary Groups")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Primary Group")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cPrimaryGroups
        colRec.OrderBy = "PrimaryGroupNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("PrimaryGroupNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub


    ''' <summary>
    ''' Same pattern for tax rates, keyed on TaxNo.
    ''' </summary>
    Private Sub InitTaxCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Rates")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Rate")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cTaxRates
        colRec.OrderBy = "TaxNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("TaxNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Same pattern for tax group headers, keyed on TaxGroupNo.
    ''' </summary>
    Private Sub InitTaxGroupCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Groups")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Group")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cTaxGroupsHeader
        colRec.OrderBy = "TaxGroupNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("TaxGroupNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub

    ''' <summary>
    ''' Same pattern for seating areas, keyed on AreaNo.
    ''' </summary>
    Private Sub InitSeatAreaCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Areas")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Areas")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cSeatingAreas
        colRec.OrderBy = "AreaNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("AreaNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()


    End Sub

    ''' <summary>
    ''' Same pattern for reason codes, but only codes of the given reason type are listed;
    ''' InitComboType chooses that type from the offset kind.
    ''' </summary>
    Private Sub InitReasonsCombo(ByVal eReasonType As EposDatabase.cReasonCodes.eReasonCodes, ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Reasons")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Reasons")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cReasonCodes
        colRec.OrderBy = "ReasonNo"
        ' Find is called with the reason type, -1 and True here, not with the empty string used by
        ' the other lookups.
        If colRec.Find(eReasonType, -1, True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("ReasonNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()
        ' The local is cleared after Close, which the other Init methods do not do.
        colRec = Nothing

    End Sub

    ''' <summary>
    ''' Same pattern for price levels, keyed on PriceLevelNo.
    ''' </summary>
    Private Sub InitPLULevelCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Levels")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Level")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cPricelevels
        colRec.OrderBy = "PriceLevelNo"

        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.Fields("Description"))
                objItem.ItemData = colRec.Fields("PriceLevelNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()


    End Sub

    ''' <summary>
    ''' Same pattern for modifiers, but it reads through StringValue and IntValue instead of Fields.
    ''' </summary>
    Private Sub InitModifierCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem

        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Modifiers")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Modifier")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        Dim colRec As New EposDatabase.cModifiers
        colRec.OrderBy = "ModifierNo"
        If colRec.Find("", True) Then
            While colRec.EOF = False
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, colRec.StringValue("Description"))
                objItem.ItemData = colRec.IntValue("ModifierNo")
                objCombo.Items.Add(objItem)

                colRec.MoveNext()
            End While
        End If
        colRec.Close()

    End Sub


    ''' <summary>
    ''' Adds the two fixed entries, then lets TimeBands.InitCombo append the remaining time-band
    ''' entries to the same combo.
    ''' </summary>
    Private Sub InitTimeZoneCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem
        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Zones")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Zone")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        EposDatabase.cReportTotals.TimeBands.InitCombo(objCombo)

    End Sub
    ''' <summary>
    ''' Fixed list for the age verification offset: after the two fixed entries come passed (1) and
    ''' failed (2).
    ''' </summary>
    Private Sub InitAgeCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem
        objCombo.Enabled = True

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "All Verification")
        objItem.ItemData = -1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Prompt For Verification")
        objItem.ItemData = -2
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Age Passed")
        objItem.ItemData = 1
        objCombo.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Age Failed")
        objItem.ItemData = 2
        objCombo.Items.Add(objItem)

    End Sub
#End Region

    ''' <summary>
    ''' Fills the three offset combos for the given report. Index 1 maps to ComReportOffset01, 2 to
    ''' ComReportSubOffset01 and 3 to ComReportSubOffset02. Each index's OffsetType chooses which
    ''' Init method runs. If the kind has no Case, the combo is not touched, so it stays as the
    ''' caller left it: empty and disabled after the selection handler. Nothing happens when obj is
    ''' Nothing.
    ''' </summary>
    Private Sub InitComboType(ByRef obj As EposDatabase.cReportTotals.cReports)
        Dim eType As EposDatabase.cReportTotals.eNumMainOffsetTypes
        Dim nOffsetIndex As Integer
        Dim objCombo As CustomControl.ComboBoxEx

        If Not obj Is Nothing Then
            For nOffsetIndex = 1 To 3

                ' The offset kind is read before the combo is chosen. For example, a report whose
                ' OffsetType(2) is the Clerk kind gets InitClerkCombo run on ComReportSubOffset01.
                eType = obj.OffsetType(nOffsetIndex)
                ' Cleared on every pass so that a combo from an earlier index is never reused.
                objCombo = Nothing
                Select Case nOffsetIndex
                    Case 1 : objCombo = Me.ComReportOffset01
                    Case 2 : objCombo = Me.ComReportSubOffset01
                    Case 3 : objCombo = Me.ComReportSubOffset02
                End Select
                If Not objCombo Is Nothing Then
                    Select Case eType
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Age
                            Call InitAgeCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Adjustments
                            Call InitAdjustmentCombo(objCombo)
                        ' Several offset kinds share InitReasonsCombo and differ only in the
                        ' reason-code type they pass, which decides which reason rows are listed.
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_ManagerOverride
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_Mgrovr, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_ForcedEmployeeLogout
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_Logoff, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_CID
                            Call InitCIDCombo(objCombo)
                        ' The plain Clerk kind and the manager-only clerk kind both get the same
                        ' clerk list.
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Clerk, EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_ManagerOnly_SelectClerk
                            Call InitClerkCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_Coupons
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_Coupons, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_FunctionKeys
                            ' Function-key counts come from cReportTotals itself and not from a
                            ' local Init method.
                            Call EposDatabase.cReportTotals.InitFunctionCountsCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_GT
                            Call InitGTCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Hour
                            Call InitHourCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Interval
                            Call InitInterValCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_MajorGroup
                            Call InitMajorCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Media
                            Call InitMediaCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Modifier
                            Call InitModifierCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_NoSales
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_NoSales, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_PostVoids
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_PostVoid, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_PLU

                            Call InitPluCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_DRS

                            Call InitDRSCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_PLULevel
                            Call InitPLULevelCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_Refund
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_Refunds, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_Exception
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_Exception, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_SeatingArea
                            Call InitSeatAreaCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_SalesGroup
                            Call InitSalesGroupCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Tax
                            Call InitTaxCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_TaxGroup
                            Call InitTaxGroupCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_TimeBands
                            Call InitTimeZoneCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_PrimaryGroups
                            Call InitPrimaryGroupCombo(objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_Rain
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_Rain, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_Reason_Transfer
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_TransferWithinBatch, objCombo)
                        Case EposDatabase.cReportTotals.eNumMainOffsetTypes.e_NumOffset_ResGuestType
                            Call InitReasonsCombo(EposDatabase.cReasonCodes.eReasonCodes.e_ReasonCodeType_GuestType, objCombo)
                    End Select
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs when a report type is committed, and is also called by hand from the constructor. It
    ''' keeps the current value of each offset combo, empties and disables all three, rebuilds them
    ''' for the new report, then selects the kept values again. A combo that had nothing selected
    ''' gets -1, which selects the "All" entry that the form's own Init methods add first.
    ''' </summary>
    Private Sub comReportType01_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles comReportType01.SelectionChangeCommitted
        Dim obj As EposDatabase.cReportTotals.cReports
        Dim szCurrentName As String
        Dim cboCurrent As CustomControl.ComboBoxEx
        Dim cboCurrentMain As CustomControl.ComboBoxEx
        Dim cboCurrentSub As CustomControl.ComboBoxEx
        Dim cboCurrentSub2 As CustomControl.ComboBoxEx
        Dim txtCurrentDescription As CustomControl.InputBox
        Dim lCurrentMainSel As Long
        Dim lCurrentSubSel As Long
        Dim lCurrentSub2Sel As Long
        cboCurrent = CType(sender, CustomControl.ComboBoxEx)

        ' The report-type combo stores a cReports object as the ItemData of each entry. If the
        ' selected entry carries none, the offset combos stay empty and disabled.
        obj = CType(cboCurrent.SelectedItemData, EposDatabase.cReportTotals.cReports)
        szCurrentName = EposDatabase.cUtilities.ObjectToString(cboCurrent.Name)

        cboCurrentMain = CType(sender, CustomControl.ComboBoxEx)
        cboCurrent = comReportType01

        cboCurrentMain = ComReportOffset01
        cboCurrentSub = ComReportSubOffset01
        cboCurrentSub2 = ComReportSubOffset02

        txtCurrentDescription = txtDescription

        ' A combo with no selection yields Nothing here, so -1 is kept in its place and no CLng on
        ' Nothing is attempted.
        If cboCurrentMain.SelectedItemData IsNot Nothing Then
            lCurrentMainSel = CLng(cboCurrentMain.SelectedItemData)
        Else
            lCurrentMainSel = -1
        End If

        If cboCurrentSub.SelectedItemData IsNot Nothing Then
            lCurrentSubSel = CLng(cboCurrentSub.SelectedItemData)
        Else
            lCurrentSubSel = -1
        End If

        If cboCurrentSub2.SelectedItemData IsNot Nothing Then
            lCurrentSub2Sel = CLng(cboCurrentSub2.SelectedItemData)
        Else
            lCurrentSub2Sel = -1
        End If

        ' Clearing is needed because the Init methods only append. Without it, a second report
        ' type would stack its entries under those of the first.
        cboCurrentMain.Items.Clear()
        cboCurrentSub.Items.Clear()
        cboCurrentSub2.Items.Clear()
        ' All three combos start disabled, and only those InitComboType fills are enabled again.
        ' This decides which offsets the OK handler saves as -1.
        cboCurrentMain.Enabled = False
        cboCurrentSub.Enabled = False
        cboCurrentSub2.Enabled = False

        If obj IsNot Nothing Then
            InitComboType(obj)
            ' Kept values are applied after the rebuild, so a value also present in the new list
            ' stays selected across a change of report type.
            cboCurrentMain.SelectedItemData = lCurrentMainSel
            cboCurrentSub.SelectedItemData = lCurrentSubSel
            cboCurrentSub2.SelectedItemData = lCurrentSub2Sel
        End If

    End Sub


    ''' <summary>
    ''' Constructor used to edit a record. The combos are filled before any value is selected, then
    ''' the record's values are copied onto the controls. The record fields come from the objRec
    ''' argument, which must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal bNewRecord As Boolean, ByVal lBatchReportNo As Long, ByRef objRec As EposDatabase.cBatchReportsDetRec)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_bDoesNotBroadcast = True

        m_objRec = objRec

        m_bNewRecord = bNewRecord

        m_rstBatchReportDet.initCustomOperatorCombo(comCustomOperator)


        Dim repTotals As New EposDatabase.cReportTotals
        ' The report-type list gets a "<<NONE>>" entry; OK saves eNone when the selected entry
        ' carries no report object.
        repTotals.InitCombo(comReportType01, True, "<<NONE>>")
        repTotals.InitCustomReportTypesCombo(comCustomTotalizer, "Not Set")

        m_lBatchReportNo = lBatchReportNo

        ' A new record has nothing to delete, so the Delete button is shown only for an existing
        ' record.
        If m_bNewRecord Then
            DELETEButtonVisible = False
        Else
            DELETEButtonVisible = True
        End If

        ' The batch report number is shown in the ID box, not a number from the detail record.
        txtAdjID.Text = CStr(lBatchReportNo)
        txtDescription.Text = m_objRec.m_szReportDesc

        Dim repTotals2 As New EposDatabase.cReportTotals
        Dim rep As EposDatabase.cReportTotals.cReports

        ' Clears any selection left by InitCombo, so that no report type is selected if GetReport
        ' finds nothing for the stored type.
        comReportType01.SelectedIndex = -1


        ' The stored report-type number is turned back into its cReports object, whose ReportNo is
        ' then used to select the entry.
        rep = repTotals2.GetReport(m_objRec.m_eReportType)
        If rep IsNot Nothing Then
            comReportType01.SelectedItemData2 = rep.ReportNo
            ' The handler is called directly so the three offset combos are built for this report
            ' before the stored offsets below are selected. At this point the combos are still
            ' empty, so the values it selects again are all -1.
            comReportType01_SelectionChangeCommitted(comReportType01, Nothing)
        End If


        ' These overwrite the -1 values chosen by the handler with the offsets saved in the
        ' record.
        ComReportOffset01.SelectedItemData = m_objRec.m_lReportOffset
        ComReportSubOffset01.SelectedItemData = m_objRec.m_lReportSubOffset
        ComReportSubOffset02.SelectedItemData = m_objRec.m_lReportSubOffset2

        chkShowTotal.Checked = m_objRec.m_bShowTotal
        chkShowPercentage.Checked = m_objRec.m_bShowPercent
        chkHideSection.Checked = m_objRec.m_bHideSection

        ' The operator combo is selected by SelectedItemData, but the totalizer combo by
        ' SelectedItemData2; the OK handler reads them back the same way.
        comCustomOperator.SelectedItemData = m_objRec.m_eCustomOperator
        comCustomTotalizer.SelectedItemData2 = m_objRec.m_lCustomTotalizer

        chkMultiSelectOffset1.Checked = m_objRec.m_bMultiSelectOffset1
        chkMultiSelectOffset2.Checked = m_objRec.m_bMultiSelectOffset2
        chkMultiSelectOffset3.Checked = m_objRec.m_bMultiSelectOffset3

        chkHideQty.Checked = m_objRec.m_bHideQty

    End Sub


    ''' <summary>
    ''' Copies the controls into m_objRec when OK is pressed; the caller then reads the result
    ''' through DetRecord.
    ''' </summary>
    Private Sub frmChangeAdjustmentWatch_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        Dim rep As EposDatabase.cReportTotals.cReports

        ' Same lookup as the selection handler: the selected entry's ItemData is the cReports
        ' object.
        rep = CType(comReportType01.SelectedItemData, EposDatabase.cReportTotals.cReports)
        If rep IsNot Nothing Then
            m_objRec.m_eReportType = rep.ReportNo
        Else
            ' No report object (for example the "<<NONE>>" entry) is saved as eNone.
            m_objRec.m_eReportType = EposDatabase.cReportTotals.eNumReports.eNone
        End If


        m_objRec.m_szReportDesc = txtDescription.Text
        ' A disabled offset combo means the chosen report does not use that offset, so -1 is saved
        ' instead of whatever it shows. An enabled combo saves its ItemData: "All" gives -1,
        ' "Prompt" gives -2, otherwise the row's key.
        If ComReportOffset01.Enabled Then
            m_objRec.m_lReportOffset = CLng(ComReportOffset01.SelectedItemData)
        Else
            m_objRec.m_lReportOffset = -1
        End If

        If ComReportSubOffset01.Enabled Then
            m_objRec.m_lReportSubOffset = CLng(ComReportSubOffset01.SelectedItemData)
        Else
            m_objRec.m_lReportSubOffset = -1
        End If

        If ComReportSubOffset02.Enabled Then
            m_objRec.m_lReportSubOffset2 = CLng(ComReportSubOffset02.SelectedItemData)
        Else
            m_objRec.m_lReportSubOffset2 = -1
        End If

        m_objRec.m_bShowTotal = chkShowTotal.Checked
        m_objRec.m_bShowPercent = chkShowPercentage.Checked
        m_objRec.m_bHideSection = chkHideSection.Checked

        ' The operator's ItemData is converted to Integer and then to the
        ' cBatchReportsDetRec.eCustomOperator enum.
        m_objRec.m_eCustomOperator = CType(CInt(comCustomOperator.SelectedItemData), EposDatabase.cBatchReportsDetRec.eCustomOperator)
        ' Read from SelectedItemData2, the same property the constructor used to select the stored
        ' totalizer.
        m_objRec.m_lCustomTotalizer = CLng(comCustomTotalizer.SelectedItemData2)

        m_objRec.m_bMultiSelectOffset1 = chkMultiSelectOffset1.Checked
        m_objRec.m_bMultiSelectOffset2 = chkMultiSelectOffset2.Checked
        m_objRec.m_bMultiSelectOffset3 = chkMultiSelectOffset3.Checked

        m_objRec.m_bHideQty = chkHideQty.Checked

    End Sub

    ''' <summary>
    ''' Returns the record the form edits; it holds the changes once OK has been pressed.
    ''' </summary>
    Public ReadOnly Property DetRecord() As EposDatabase.cBatchReportsDetRec
        Get
            Return m_objRec
        End Get
    End Property

End Class
