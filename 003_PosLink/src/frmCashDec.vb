' Cash declaration screen: it lists either each media or each custom declaration line, pre-filled
' from saved declaration totals or, where a media allows it, from that media's sales, and the
' operator enters a value or quantity per row. Each row holds its record in ItemData and its
' entered number in ItemData2, and the load, click, total and save handlers all read these. On
' save, custom lines are merged into per-media amounts and checked against the enforcement rules.
' The amounts are then written as report totals for this terminal, either sent straight to the web
' service or written to a sales file, and finally printed.
Imports EposDatabase
Imports EposComms
Imports CustomControl
Imports SoapApis

Public Class frmCashDec

#Region "Members"

    ''' <summary>
    ''' Chooses between custom declaration lines and plain media rows. The constructor can turn it
    ''' off, and every later handler branches on it to decide whether ItemData holds a
    ''' cCustomCashDecRec or a cMediaRec.
    ''' </summary>
    Private m_bUseCustom As Boolean = False
    ''' <summary>
    ''' Starts as requested by the caller. The save handler clears it when the direct send cannot be
    ''' made, so the same handler falls back to writing the sales file locally.
    ''' </summary>
    Private m_bSendStockNetFileDirect As Boolean = False
    ''' <summary>
    ''' When set, saving is refused if the sum of all per-media amounts is zero.
    ''' </summary>
    Private m_bCompulsoryValues As Boolean = False

    ''' <summary>
    ''' Stays 0 when no clerk is passed. It is handed to the printing call on save.
    ''' </summary>
    Private m_lCurrentClerk As Long = 0
    Private m_bEngineer As Boolean = False
    ''' <summary>
    ''' Passed to both sales-file writers so the declaration is filed under this session.
    ''' </summary>
    Private m_iCurrentSession As Integer
    Private m_bPrintExtraReceiptWithSignature As Boolean

#End Region

#Region "Code"

    ''' <summary>
    ''' Copies the caller's options and clerk details, then decides the final mode. Custom mode is
    ''' kept only if CustomCashDec has at least one line with MediaNo above 0. It also sets up the
    ''' three list columns and the translated captions.
    ''' </summary>
    Public Sub New(ByVal bCustomCashDec As Boolean, _
                        ByVal bSendStockNetFileDirect As Boolean, _
                        ByVal bCompulsoryValues As Boolean, _
                        ByRef objCurrentClerk As cClerkRec, _
                        ByVal iCurrentSession As Integer, _
                        ByVal bPrintExtraReceiptWithSignature As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        SetControlFonts()

        m_bUseCustom = bCustomCashDec
        m_bPrintExtraReceiptWithSignature = bPrintExtraReceiptWithSignature
        m_bSendStockNetFileDirect = bSendStockNetFileDirect
        m_bCompulsoryValues = bCompulsoryValues

        m_iCurrentSession = iCurrentSession

        ' A missing clerk leaves the clerk ID at 0 and the engineer flag False.
        If objCurrentClerk IsNot Nothing Then
            m_lCurrentClerk = objCurrentClerk.ClerkID
            m_bEngineer = objCurrentClerk.EngineerClerk
        End If

        ' Only an empty result turns custom mode off. If the open itself fails, the mode stays as
        ' passed.
        If m_bUseCustom Then
            Dim db As New cCustomCashDec
            If db.Open("Select * From CustomCashDec Where MediaNo > 0 Order By CustomCashNo", True) Then
                If db.EOF = True Then
                    ' No Custom Declaration Defined !!
                    m_bUseCustom = False
                End If
            End If
            db.Close()
        End If

        ' Column 1 is a narrow blank spacer, column 2 the description and column 3 the
        ' right-aligned value or quantity that the click handler rewrites.
        lstMedias.AddCol(1, 1, 5, StringAlignment.Near, "")
        lstMedias.AddCol(2, 1, 250, StringAlignment.Near, "")
        lstMedias.AddCol(3, 1, 80, StringAlignment.Far, "")

        If gblOptions.cThisECR IsNot Nothing Then
            lstMedias.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableOKButtonBeep)
        End If

        Label2.Text = cUsrTxt.Txt("Total") & ":"
        Me.Title = cUsrTxt.Txt("Cash Declaration")
        lstMedias.OKButtonText = cUsrTxt.Txt("Save")

    End Sub

    ''' <summary>
    ''' Builds two lookups before filling the list. hshTotals maps a report offset to the saved
    ''' declaration value, and hshTotalRecs maps a media number to its summed media sales. Each row
    ''' is then pre-filled from a saved declaration or, failing that, from auto-populated sales.
    ''' </summary>
    Private Sub frmCashDec_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lstMedias.ClearItems()
        lstMedias.ItemPadding = 15
        Dim hshTotals As New Hashtable
        Dim hshTotalRecs As New Hashtable
        Dim lMedia As Long
        Dim db As New cReportTotals
        Dim mda As New cMedia

        If m_bUseCustom = True Then
            ' The query follows the mode, so in custom mode the offsets are custom line numbers
            ' and otherwise they are media numbers.
            db.FindSales(cReportTotals.eNumReports.eCustomCashDec, -1, 0, 0)
        Else
            db.FindSales(cReportTotals.eNumReports.eCashDec, -1, 0, 0)
        End If

        While db.EOF = False
            lMedia = db.Fields("ReportOffset")
            ' Only the first record found for an offset is kept; later records with the same
            ' offset are ignored.
            If Not hshTotals.Contains(lMedia) Then
                hshTotals.Add(lMedia, db.DoubleValue("RepValueL1"))
            End If
            db.MoveNext()
        End While
        db.Close()

        ' Unlike the declaration totals, media sales are summed across every record for the same
        ' media. For example, records of 12.50 and 7.25 for media 3 give 19.75.
        db.FindSales(cReportTotals.eNumReports.eMediaSales, -1, 0, 0)
        While db.EOF = False
            lMedia = db.Fields("ReportOffset")
            Dim cr As cTotalRec
            If Not hshTotalRecs.Contains(lMedia) Then
                cr = New cTotalRec()
                cr.m_lMediano = lMedia
                hshTotalRecs.Add(lMedia, cr)
            Else
                cr = hshTotalRecs.Item(lMedia)
            End If

            cr.m_dValue += db.DoubleValue("RepValueL1")

            db.MoveNext()
        End While
        db.Close()


        'Add all the custom cash declaration totals
        If m_bUseCustom = True Then
            Dim ccd As New cCustomCashDec
            ' Same query as in the constructor, so the rows follow CustomCashNo order and skip
            ' lines with no media.
            If ccd.Open("Select * From CustomCashDec Where MediaNo > 0 Order By CustomCashNo", True) Then

                While ccd.EOF = False

                    Dim ccdr As New cCustomCashDecRec
                    ccdr.InitFromDatabase(ccd)


                    Dim bShowRec As Boolean

                    bShowRec = True
                    ' A quantity line with a factor of 0 or less could never add to the total, so
                    ' it is not listed.
                    If ccdr.m_bEnterByValue = False And ccdr.m_dFactor <= 0 Then bShowRec = False

                    If bShowRec Then

                        Dim lNoOfCash As Long
                        Dim dCashValue As Double

                        ' One saved number fills both variables. The enter-by-value flag below
                        ' decides whether it is shown as a value or as a whole quantity.
                        If hshTotals.Contains(ccdr.m_lCustomCashNo) Then
                            lNoOfCash = CType(hshTotals.Item(ccdr.m_lCustomCashNo), Long)
                            dCashValue = CType(hshTotals.Item(ccdr.m_lCustomCashNo), Double)
                        Else

                            lNoOfCash = 0
                            dCashValue = 0

                            ' Auto-population from sales only applies to value lines linked to a
                            ' media whose AutoPopulateCashDeclaration flag is on. Quantity lines
                            ' start at 0.
                            If ccdr.m_lMediaNo > 0 AndAlso ccdr.m_bEnterByValue = True Then
                                Dim mr As cMediaRec = mda.FindCache(ccdr.m_lMediaNo)
                                If mr IsNot Nothing Then
                                    If mr.AutoPopulateCashDeclaration AndAlso hshTotalRecs.Contains(mr.m_lMediaNo) = True Then
                                        Dim cr As cTotalRec = hshTotalRecs.Item(mr.m_lMediaNo)
                                        If cr IsNot Nothing Then
                                            ' Rounded to two places so the pre-filled value
                                            ' matches the "#0.00" display. For example, sales of
                                            ' 19.754 show and total as 19.75.
                                            dCashValue = System.Math.Round(cr.m_dValue, 2)
                                        End If
                                    End If
                                End If
                            End If

                        End If

                        Dim lv As New RoundedListview.RoundedListViewItem

                        lv.SetItem(1, 1, "")
                        lv.SetItem(2, 1, ccdr.m_szDescription)
                        ' Value lines show two decimals, while quantity lines show the raw count.
                        ' ItemData2 keeps the unformatted number for totalling and saving.
                        If ccdr.m_bEnterByValue = True Then
                            lv.SetItem(3, 1, Format(dCashValue, "#0.00"))
                            lv.ItemData2 = dCashValue
                        Else
                            lv.SetItem(3, 1, lNoOfCash)
                            lv.ItemData2 = lNoOfCash
                        End If
                        lv.ItemData = ccdr
                        lstMedias.AddItem(lv)

                    End If

                    ccd.MoveNext()
                End While

            End If

            ccd.Close()
            ccd = Nothing
        Else
            ' Plain mode lists every media in MediaNo order unless the media is flagged to be left
            ' out of the declaration.
            If mda.Open("Select * From Medias Order By MediaNo", True) Then

                While mda.EOF = False
                    Dim mdr As New cMediaRec
                    mdr.InitFromDatabase(mda)

                    If mdr.m_bDontShowInCashDec = False Then

                        Dim lCashValue As Double

                        ' A saved declaration takes priority. Sales are used only when nothing was
                        ' saved and the media auto-populates.
                        If hshTotals.Contains(mdr.m_lMediaNo) Then
                            lCashValue = hshTotals.Item(mdr.m_lMediaNo)
                        Else
                            lCashValue = 0
                            If mdr.AutoPopulateCashDeclaration AndAlso hshTotalRecs.Contains(mdr.m_lMediaNo) = True Then
                                Dim cr As cTotalRec = hshTotalRecs.Item(mdr.m_lMediaNo)
                                If cr IsNot Nothing Then
                                    lCashValue = System.Math.Round(cr.m_dValue, 2)
                                End If
                            End If
                        End If

                        Dim lv As New RoundedListview.RoundedListViewItem

                        lv.SetItem(1, 1, "")
                        lv.SetItem(2, 1, mdr.Description)
                        lv.SetItem(3, 1, Format(lCashValue, "#0.00"))
                        lv.ItemData = mdr
                        lv.ItemData2 = lCashValue
                        lstMedias.AddItem(lv)

                    End If
                    mda.MoveNext()
                End While
            End If
            mda.Close()
            mda = Nothing
        End If

        ' Runs once the list is filled so the total label matches the pre-filled rows.
        DisplayTotal()
    End Sub

    ''' <summary>
    ''' Opens a numeric entry dialog for the clicked row and stores the result in ItemData2 and
    ''' column 3. Custom quantity lines ask for a whole number; every other row asks for two
    ''' decimals.
    ''' </summary>
    Private Sub lstMedias_ItemClicked(ByVal sender As Object, ByVal e As RoundedListview.RoundedListviewEventArgs) Handles lstMedias.ItemClicked
        If e.Item IsNot Nothing Then
            Dim szTitle As String = String.Empty
            Dim iDecimalPlaces As Integer = 0

            If m_bUseCustom Then
                If CType(e.Item.ItemData, cCustomCashDecRec).m_bEnterByValue = True Then
                    szTitle = cUsrTxt.Txt("Enter Value For") + ": " & CType(e.Item.ItemData, cCustomCashDecRec).m_szDescription
                    iDecimalPlaces = 2
                Else
                    szTitle = cUsrTxt.Txt("Enter Quantity For") + ": " & CType(e.Item.ItemData, cCustomCashDecRec).m_szDescription
                End If
            Else
                szTitle = cUsrTxt.Txt("Enter Value For") + ": " & CType(e.Item.ItemData, cMediaRec).Description
                iDecimalPlaces = 2
            End If

            Dim frm As New frmEntry(szTitle, cMagCardConfig.eNumCardTypes.eNoCard, 10, False, False, String.Empty)
            frm.DecimalPlaces = iDecimalPlaces

            frm.StartPosition = FormStartPosition.CenterParent
            frm.ShowDialog()
            If frm.DialogResult = DialogResult.OK Then
                Try
                    ' Zero decimal places means a quantity line, so the entry is stored as a Long.
                    ' Otherwise it is stored as a Double and shown as "#0.00".
                    If iDecimalPlaces = 0 Then
                        ' If the entry cannot be converted, the exception is swallowed before
                        ' ItemData2 is set, so the row keeps its earlier number.
                        e.Item.ItemData2 = CLng(frm.ReturnString)
                        e.Item.SetItem(3, 1, CLng(frm.ReturnString))
                    Else
                        e.Item.ItemData2 = CDbl(frm.ReturnString)
                        e.Item.SetItem(3, 1, Format(CDbl(frm.ReturnString), "#0.00"))
                    End If

                Catch ex As Exception

                End Try
            End If
            frm.Dispose()
            lstMedias.SafeInvalidate()
        End If
        ' Recalculated even when no item was clicked or the dialog was cancelled.
        DisplayTotal()
    End Sub

    ''' <summary>
    ''' Sums ItemData2 across all rows into the total label. In custom mode a quantity line counts
    ''' as quantity times factor; for example, 4 coins with factor 0.5 add 2.00, while a value line
    ''' adds its value as entered.
    ''' </summary>
    Private Sub DisplayTotal()
        Dim dTotal As Double = 0

        Dim lvi As RoundedListview.RoundedListViewItem = Nothing
        For Each lvi In lstMedias.GetItems
            Dim value As Double = CDbl(lvi.ItemData2)
            If m_bUseCustom Then
                Dim ccdr As cCustomCashDecRec = lvi.ItemData

                If ccdr.m_bEnterByValue Then
                    'Value
                    dTotal += value
                Else
                    'Quantity * Factor
                    dTotal += (value * ccdr.m_dFactor)
                End If

            Else
                'Every Cash is a total , with amount
                dTotal += value
            End If

        Next
        lblTotal.Text = Format(dTotal, "#0.00")

    End Sub

    ''' <summary>
    ''' Cancel closes without saving anything, so previously saved declaration totals stay as they
    ''' were.
    ''' </summary>
    Private Sub lstMedias_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstMedias.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Saves the declaration in order: build per-media amounts, validate them, rewrite the report
    ''' totals, send or write the sales file, then print and close. A validation failure exits
    ''' before anything is zeroed or written.
    ''' </summary>
    Private Sub lstMedias_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstMedias.OnOkPressed
        Dim rep As New cReportTotals
        Dim lvi As RoundedListview.RoundedListViewItem = Nothing
        Dim mdr As cMediaRec
        Dim ccdr As cCustomCashDecRec
        Dim mda As cMedia
        Dim dValue As Double
        Dim dTotalValue As Double = 0
        Dim dVal As Double
        Dim cchtd As cReportTotals.cReportTotalsDatabaseRec
        Dim lstValueFromDatabase As New ArrayList
        Dim lstMediasEntered As New ArrayList

        'Check all have been entered
        If m_bUseCustom = True Then
            ' Keyed by media number. Several custom lines for the same media merge into one
            ' amount; for example, 3 notes with factor 10 plus a value line of 5.50 on the same
            ' media give 35.50.
            Dim hshUniqueMedias As New Hashtable()
            Dim dTempValueTotal As Double
            For Each lvi In lstMedias.GetItems
                'Do I merge items with the same media ?
                Dim dValuesEntered As Double = CType(lvi.ItemData2, Double)
                ccdr = lvi.ItemData
                ' The stored amount is removed and re-added with the new sum, because Add would
                ' fail on an existing key.
                If hshUniqueMedias.Contains(ccdr.m_lMediaNo) = True Then
                    dTempValueTotal = hshUniqueMedias.Item(ccdr.m_lMediaNo)
                    hshUniqueMedias.Remove(ccdr.m_lMediaNo)
                Else
                    dTempValueTotal = 0
                End If
                If ccdr.m_bEnterByValue = False Then
                    'value times factor if media selected
                    dTempValueTotal += (dValuesEntered * ccdr.m_dFactor)
                Else
                    'get value of media directly
                    dTempValueTotal += (dValuesEntered)
                End If
                hshUniqueMedias.Add(ccdr.m_lMediaNo, dTempValueTotal)
            Next

            mda = New cMedia
            ' Walking the Medias table turns each merged amount into a synthetic row carrying a
            ' cMediaRec. Only media with a non-zero amount go into the save list, so later checks
            ' see media records in both modes.
            If mda.Open("Select * From Medias Order By MediaNo", True) = True Then
                While mda.EOF = False
                    mdr = New cMediaRec
                    mdr.InitFromDatabase(mda)
                    If hshUniqueMedias.ContainsKey(mdr.m_lMediaNo) = True Then
                        dTempValueTotal = hshUniqueMedias.Item(mdr.m_lMediaNo)
                        'only add for save if they have a value
                        If dTempValueTotal <> 0 Then
                            lvi = New RoundedListview.RoundedListViewItem
                            lvi.ItemData = mdr
                            lvi.ItemData2 = dTempValueTotal
                            lstMediasEntered.Add(lvi)
                        End If
                    End If
                    mda.MoveNext()
                End While
            End If
            mda.Close()
        Else
            'Just put all items in save list
            For Each lvi In lstMedias.GetItems
                ' In plain mode the list rows already carry cMediaRec data and are saved as they
                ' are, including zero rows.
                lstMediasEntered.Add(lvi)
            Next
        End If

        For Each lvi In lstMediasEntered
            mdr = lvi.ItemData
            dVal = CType(lvi.ItemData2, Double)
            ' A media that enforces declaration must have a non-zero amount. In custom mode a
            ' media missing from the save list because its amount was zero is not checked here.
            If mdr.m_bEnforceCashDec = True AndAlso dVal = 0 Then
                Dim frmErr As New frmMsgBox("Error", "You Must Enter A Value For " & mdr.Description)

                frmErr.initOK()

                frmErr.ShowDialog()

                frmErr.Dispose()
                Exit Sub

            End If
            dTotalValue += dVal
        Next

        ' Applies only after every per-media check has passed, and uses the sum of the per-media
        ' amounts.
        If m_bCompulsoryValues = True AndAlso dTotalValue = 0 Then

            Dim frmErr As New frmMsgBox("Error", "You Must Enter Some Values")

            frmErr.initOK()

            frmErr.ShowDialog()

            frmErr.Dispose()
            Exit Sub

        End If

        Dim lRecCount As Integer

        If m_bUseCustom = True Then

            ' All custom declaration totals for this terminal are zeroed first, so lines entered
            ' as 0 now do not keep old values.
            rep.ZeroSales(gblOptions.cThisECR.EcrNo, cReportTotals.eNumReports.eCustomCashDec, -1, -1, -1)
            For Each lvi In lstMedias.GetItems
                Dim dValuesEntered As Double = CType(lvi.ItemData2, Double)
                ccdr = lvi.ItemData
                If ccdr.m_bEnterByValue Then
                    dValue = dValuesEntered
                Else
                    'value times factor if media selected
                    dValue = dValuesEntered * ccdr.m_dFactor
                End If
                ' The test is on the entered number, not the factored amount. A line's quantity or
                ' value is stored in RepValueL1 to L4 and its factored amount in RepWeightL1 to
                ' L4, so the load handler can read the entered number back.
                If dValuesEntered <> 0 Then
                    If rep.Find(gblOptions.cThisECR.EcrNo, cReportTotals.eNumReports.eCustomCashDec, ccdr.m_lCustomCashNo, 0, 0) = True Then
                        rep.Edit()
                    Else
                        rep.AddNew()
                        rep.SetFields("TerminalNo", gblOptions.cThisECR.EcrNo)
                        rep.SetFields("ReportType", cReportTotals.eNumReports.eCustomCashDec)
                        rep.SetFields("ReportOffset", ccdr.m_lCustomCashNo)
                        rep.SetFields("SubReportOffset", 0)
                        rep.SetFields("SubReportOffset2", 0)
                    End If

                    For lRecCount = 1 To 4
                        rep.SetFields("RepQuantityL" & lRecCount, 1)
                        rep.SetFields("RepStockQuantityL" & lRecCount, 1)
                        rep.SetFields("RepValueL" & lRecCount, dValuesEntered)
                        rep.SetFields("RepWeightL" & lRecCount, dValue)
                    Next

                    cchtd = New cReportTotals.cReportTotalsDatabaseRec
                    cchtd.initFromDataBase(rep)
                    ' The record passed on for the sales file carries the factored amount rather
                    ' than the raw quantity.
                    cchtd.Value = dValue

                    lstValueFromDatabase.Add(cchtd)

                    rep.Update()
                    rep.Close()
                Else
                    'Add to the report rec list as this will zero it out
                    cchtd = New cReportTotals.cReportTotalsDatabaseRec
                    cchtd.ReportType = cReportTotals.eNumReports.eCustomCashDec
                    cchtd.ReportOffset = ccdr.m_lCustomCashNo
                    cchtd.TerminalNo = gblOptions.cThisECR.EcrNo

                    lstValueFromDatabase.Add(cchtd)
                End If

            Next

        End If

        ' Per-media declaration totals are always rewritten, also in custom mode, where they hold
        ' the merged amounts built above.
        rep.ZeroSales(gblOptions.cThisECR.EcrNo, cReportTotals.eNumReports.eCashDec, -1, -1, -1)

        For Each lvi In lstMediasEntered
            Dim dValuesEntered As Double = CType(lvi.ItemData2, Double)
            mdr = lvi.ItemData
            ' Non-zero amounts are updated in place or added as a new record keyed by terminal,
            ' report type and media number; zero amounts only produce a bare record for the sales
            ' file.
            If dValuesEntered <> 0 Then
                If rep.Find(gblOptions.cThisECR.EcrNo, cReportTotals.eNumReports.eCashDec, mdr.m_lMediaNo, 0, 0) = True Then
                    rep.Edit()
                Else
                    rep.AddNew()
                    rep.SetFields("TerminalNo", gblOptions.cThisECR.EcrNo)
                    rep.SetFields("ReportType", cReportTotals.eNumReports.eCashDec)
                    rep.SetFields("ReportOffset", mdr.m_lMediaNo)
                    rep.SetFields("SubReportOffset", 0)
                    rep.SetFields("SubReportOffset2", 0)
                End If

                For lRecCount = 1 To 4
                    rep.SetFields("RepQuantityL" & lRecCount, 1)
                    rep.SetFields("RepStockQuantityL" & lRecCount, 1)
                    rep.SetFields("RepValueL" & lRecCount, dValuesEntered)
                Next

                cchtd = New cReportTotals.cReportTotalsDatabaseRec
                cchtd.initFromDataBase(rep)
                lstValueFromDatabase.Add(cchtd)

                rep.Update()
                rep.Close()
            Else
                'Add to the report rec list as this will zero it out
                cchtd = New cReportTotals.cReportTotalsDatabaseRec
                cchtd.ReportType = cReportTotals.eNumReports.eCashDec
                cchtd.ReportOffset = mdr.m_lMediaNo
                cchtd.TerminalNo = gblOptions.cThisECR.EcrNo

                lstValueFromDatabase.Add(cchtd)
            End If
        Next


        ' In direct mode the sales file is written, read into memory, sent to the web service and
        ' deleted. Any step that fails clears the direct flag so the local write below runs
        ' instead.
        If m_bSendStockNetFileDirect Then
            'Direct Mode With Stocknet
            Dim szPc As String = String.Empty
            ' The PC serial number stays empty when no licence information is loaded.
            If gblOptions.objLicenceInfo IsNot Nothing Then
                szPc = gblOptions.objLicenceInfo.PcSerialNo
            End If
            Dim szFile As String = rep.WriteSalesDataForImidateSend(gblOptions.szAppPath, _
                                                                    lstValueFromDatabase, _
                                                                    gblOptions.cThisECR.BusinessDate, _
                                                                    gblOptions.cThisECR.EcrNo, _
                                                                    m_iCurrentSession)

            If szFile.Length > 0 Then
                Dim fs As System.IO.FileStream = cUtilities.OpenFileStream(szFile)
                If fs IsNot Nothing Then
                    Dim byData() As Byte = Nothing
                    ' The buffer is sized from the stream length, so the whole file is sent in one
                    ' call along with its length.
                    ReDim byData(CInt(fs.Length - 1))
                    fs.Read(byData, 0, CInt(fs.Length))
                    cUtilities.CloseFileStream(fs)
                    Dim rSp As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                    Dim objRc As SoapApis.EposDataImport.EOD_RESPONSE = rSp.ReceivePosLinkFile(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, _
                                                                                                gblOptions.cThisECR.BusinessDate.Day, _
                                                                                                gblOptions.cThisECR.BusinessDate.Month, _
                                                                                                gblOptions.cThisECR.BusinessDate.Year, _
                                                                                                System.IO.Path.GetFileName(szFile), byData, byData.Length, False, 0, _
                                                                                                szPc, gblOptions.cThisECR.EcrNo, 0)
                    ' Any error status from the service counts as a failed send and triggers the
                    ' local write.
                    If objRc.m_eErrorCode <> SoapApis.EposDataImport.eNumErrorStatus.eNoError Then
                        m_bSendStockNetFileDirect = False
                    End If
                    rSp.Dispose()
                Else
                    m_bSendStockNetFileDirect = False
                End If
                cUtilities.DeleteFile(szFile)
            Else
                m_bSendStockNetFileDirect = False
            End If
        End If

        ' Runs when direct mode was off from the start or was cleared by a failed send, so the
        ' declaration is always filed once either way.
        If m_bSendStockNetFileDirect = False Then
            'Original Version
            rep.WriteSalesData(gblOptions.szAppPath, _
                                    lstValueFromDatabase, _
                                    gblOptions.cThisECR.BusinessDate, _
                                    gblOptions.cThisECR.EcrNo, _
                                    m_iCurrentSession)
        End If

        ' Printing uses the on-screen list, so custom mode prints the individual lines, not the
        ' merged per-media amounts.
        cPrinting.PrintCashDec(gblOptions.szAppPath, m_lCurrentClerk, gblOptions.cThisECR, m_bUseCustom, lstMedias)
        CloseForm(DialogResult.OK)
    End Sub

#End Region

    ''' <summary>
    ''' Running total of one media's sales records, used by the load handler to pre-fill
    ''' auto-populating media.
    ''' </summary>
    Private Class cTotalRec
        Public m_lMediano As Long
        Public m_dValue As Double
    End Class

End Class
