' Shows a point-of-sale pop-up that builds a scrolling report in ReportView1 in one of four modes:
' a PLU's notes and picture, delivery instructions from a web order, nutrition and allergen data
' from a web service, or a support text file. The support mode downloads the file on a worker
' thread while ShowDialog runs, and the form's Load handler sets m_bLoaded so the worker knows
' when it may marshal the report build onto the UI thread. The constructor decides whether
' printing is offered and how wide a receipt line is. The print button sends whatever ReportView1
' holds to the receipt printer, using the header and footer text types chosen by the mode that
' filled it.
Option Strict Off
Option Explicit On

Imports EposWebComms
Imports EposDatabase
Imports SoapApis.WebOrdersReference
Imports SoapApis
Imports System.Drawing
Public Class frmPluNotes

    ''' <summary>
    ''' Lets ShowSupportNotes call itself again through Invoke when a worker thread reaches it.
    ''' </summary>
    Private Delegate Sub DelegateShowSupportNotes()

#Region " "
    ''' <summary>
    ''' Passed unchanged to the print routine to choose whether headers are printed with the notes.
    ''' </summary>
    Private m_bPrintHeaders As Boolean
    ''' <summary>
    ''' Printer table used once in the constructor to look up the till's receipt printer by its
    ''' number.
    ''' </summary>
    Private m_rstPrinters As New cPrinters
    ''' <summary>
    ''' Clerk who opened the form; it is only handed to the print routine.
    ''' </summary>
    Private m_objClerkRec As cClerkRec
    ''' <summary>
    ''' Character width of the receipt printer from its config; stays 0 if there is no printer or no
    ''' config, and the report builders then use 42 characters instead.
    ''' </summary>
    Private m_iPrinterMaxChars As Integer = 0
    ''' <summary>
    ''' Set by the Load event and polled by the support worker thread, which needs the window handle
    ''' to exist before it calls Invoke.
    ''' </summary>
    Private m_bLoaded As Boolean = False
    ''' <summary>
    ''' When True, the constructor never turns the print button on.
    ''' </summary>
    Private m_bbDisablePrintOption As Boolean = False
    ''' <summary>
    ''' Header text type for printing; 0 unless LoadNutritionProc sets it to the nutrition header.
    ''' </summary>
    Private m_eHeaderTextType As cPrinterTextHead.eNumTextType = 0
    Private m_eFooterTextType As cPrinterTextHead.eNumTextType = 0
    ''' <summary>
    ''' Name of the support file, relative to the app path, picked on the worker thread and read
    ''' later on the UI thread by ShowSupportNotes.
    ''' </summary>
    Private m_szSupportFile As String = String.Empty

    ''' <summary>
    ''' Web-service nutrition result kept by LoadNutrition for LoadNutritionProc to read; it must be
    ''' set before LoadNutritionProc runs.
    ''' </summary>
    Private m_objServiceRes As SoapApis.EposDataImport.cGetNutritionResult
    ''' <summary>
    ''' Option flags that choose which nutrition sections appear and whether printing is allowed.
    ''' </summary>
    Private m_objFlags As FunctionFlags.cNutritionInfo

#End Region

#Region " "


    ''' <summary>
    ''' Sets the print button, the receipt width and the dialog timeout before any Load method runs,
    ''' so every mode shares these settings.
    ''' </summary>
    Sub New(ByVal bPrintHeaders As Boolean, ByVal objClerkRec As cClerkRec, ByVal bDisablePrintOption As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Stored only so the print handler can pass it on.
        m_bPrintHeaders = bPrintHeaders
        ' Add any initialization after the InitializeComponent() call.
        m_objClerkRec = objClerkRec
        m_bbDisablePrintOption = bDisablePrintOption

        ' This default title is replaced by each Load method that sets its own title.
        Title = cUsrTxt.Txt("Plu Notes")
        Me.WantPrintButton = False
        ' The print button shows only if printing is not disabled, the till has a receipt printer
        ' number above 0, and that printer is in the printer cache.
        If Not m_bbDisablePrintOption AndAlso gblOptions.cThisECR.ReceiptPrinter > 0 Then
            Dim objPrinterRec As cPrintersRec = m_rstPrinters.FindCache(gblOptions.cThisECR.ReceiptPrinter)
            If Not objPrinterRec Is Nothing Then
                WantPrintButton = True
                Dim objPrintDoc As New cPrintDocument
                ' The printer's model number picks a print config; without one, m_iPrinterMaxChars
                ' stays 0 and the 42-character default applies later.
                Dim objPrinterConfig As cPrinterConfig = objPrintDoc.FindConfig(objPrinterRec.m_eModelNo, objPrinterRec)
                If Not objPrinterConfig Is Nothing Then
                    m_iPrinterMaxChars = objPrinterConfig.MaxWidth
                End If
            End If
        End If
        ' The form closes itself after the configured dialog timeout; scrolling the report resets
        ' the activity count.
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
    End Sub
#End Region

#Region " "

    ''' <summary>
    ''' Splits the order's delivery instructions on line feeds, word-wraps each piece to the width
    ''' of one receipt line, and adds one report row per wrapped piece.
    ''' </summary>
    Public Sub LoadDeliveryInstructions(ByVal objHeaderRec As cWebOrderRec)
        Title = cUsrTxt.Txt("Delivery Instructions")
        WantExitButton = True

        Dim szFontName As String = cGlobalOptions.GetOption.m_ReportFontName

        ReportView1.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
        ReportView1.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour

        ' A single centred column 200 pixels narrower than the view holds every instruction row.
        ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, ReportView1.ViewWidth - 200, StringAlignment.Center, 12, szFontName))

        ' With no order, or an empty or Nothing instruction string, the report is left with no
        ' rows.
        If Not objHeaderRec Is Nothing AndAlso Not objHeaderRec.m_szDeliveryInstructions Is Nothing AndAlso objHeaderRec.m_szDeliveryInstructions.Length > 0 Then
            Dim arrLines() As String = objHeaderRec.m_szDeliveryInstructions.Split(vbLf)
            If Not arrLines Is Nothing AndAlso arrLines.Length > 0 Then
                Dim objG As Graphics
                Try
                    ' CreateGraphics can throw, for example if the window handle cannot be made;
                    ' the rows are then skipped, because measuring needs a Graphics.
                    objG = Me.CreateGraphics
                Catch ex As Exception
                    objG = Nothing
                End Try
                If Not objG Is Nothing Then
                    Dim objFontSize As SizeF
                    If Not objG Is Nothing Then
                        Dim sTestString As String = ""
                        ' Builds a run of X characters as long as a receipt line, for example 42
                        ' of them when no printer width is known, so the measured width matches
                        ' one printed line at size 10.
                        sTestString = sTestString.PadLeft(If(m_iPrinterMaxChars > 0, m_iPrinterMaxChars, 42), "X")
                        objFontSize = objG.MeasureString(sTestString, CustomControl.cFonts.GetFont(szFontName, 10, FontStyle.Regular), ReportView1.ViewWidth)
                    Else
                        objFontSize = New SizeF(ReportView1.ViewWidth - 240, 1)
                    End If

                    For Each sLine As String In arrLines
                        If Not sLine Is Nothing Then
                            ' Wraps at the measured line width less 50 pixels, breaking on spaces,
                            ' commas or full stops, so a long instruction becomes several rows
                            ' that still fit on the receipt.
                            Dim objMLine As CustomControl.modColorFunctions.MeasureStringExtend_Struct = CustomControl.modColorFunctions.MeasureStringExtendEx(objG, sLine, CustomControl.cFonts.GetFont(szFontName, 10, FontStyle.Regular), objFontSize.Width - 50, " ", ",", ".")
                            If Not objMLine.arrLines Is Nothing Then
                                For Each sNewLine As String In objMLine.arrLines
                                    ' AddLine takes one string per column, so each wrapped piece
                                    ' goes into a one-element array.
                                    Dim arrLines2(0) As String
                                    arrLines2(0) = sNewLine
                                    ReportView1.AddLine(arrLines2, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
                                Next
                            End If
                        End If
                    Next
                    ' The Graphics was made only for measuring and is released once all rows are
                    ' added.
                    objG.Dispose()
                    objG = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts a worker that fetches and shows the support text, then blocks on ShowDialog; the
    ''' worker fills the report while the dialog is already open.
    ''' </summary>
    Public Sub LoadSupportDialog(ByVal objMainForm As Form)
        Title = cUsrTxt.Txt("Support")
        WantExitButton = False
        WantPrintButton = False

        ' The download runs off the UI thread so the dialog can open and paint while it waits for
        ' the web service.
        Dim objThread As New System.Threading.Thread(AddressOf ShowSupportDialogProc)
        objThread.Start()

        ShowDialog(objMainForm)
    End Sub

    ''' <summary>
    ''' Picks the support file, tries to refresh Support.txt from the web service, then waits for
    ''' the form to load and builds the report from the file.
    ''' </summary>
    Private Sub ShowSupportDialogProc()
        Dim sImportFile As String = "Support.txt"
        Dim sImportLocal As String = "Local_Support.txt"

        ' A Local_Support.txt in the app folder takes priority and skips the download.
        If cUtilities.FileExists(gblOptions.szAppPath & sImportLocal) Then
            m_szSupportFile = sImportLocal
            GoTo ShowFile
        Else
            ' If the download below fails, this name still points at any Support.txt already on
            ' disk, and that older copy is shown.
            m_szSupportFile = sImportFile
        End If

        ' The request is made with the company, location and web-service logins from the global
        ' options, plus the till, app path, version and proxy settings.
        Dim objEposFiles As New cEPOSFileImportRequests( _
        cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
        cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, _
        gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, _
        gblOptions.objProxyDetails)

        Dim objImportRes As cEPOSFileImportRequests.GetFileResult = objEposFiles.GetSupportFile()

        If Not objImportRes Is Nothing Then
            If Not objImportRes.IsError Then
                If Not objImportRes.Data Is Nothing Then
                    ' Okay now delete file create it and write data
                    Dim strm As System.IO.FileStream = Nothing
                    ' Downloads go first to a temporary file next to the target, named from the
                    ' base name "Support" plus the ".{d}" extension, so a bad write never touches
                    ' the current Support.txt.
                    Dim sThisFile As String = gblOptions.szAppPath & System.IO.Path.GetFileNameWithoutExtension(sImportFile) & ".{d}"
                    ' Removes any temporary file left by an earlier attempt before creating a new
                    ' one.
                    cUtilities.DeleteFile(sThisFile)
                    strm = cUtilities.CreateFileStream(sThisFile)
                    If Not strm Is Nothing Then
                        Dim bError As Boolean = False
                        Try
                            strm.Write(objImportRes.Data, 0, objImportRes.Data.Length)
                        Catch ex As Exception
                            bError = True
                        End Try
                        ' The stream is closed before the checksum runs, so the checksum covers
                        ' the whole written file.
                        cUtilities.CloseFileStream(strm)
                        If Not bError Then
                            ' Now check checksum it matches, 
                            ' If checksum provided, do not bother if none sent
                            Dim sFileCheckSum As String = cUtilities.FileChecksum(sThisFile)
                            ' A checksum from the service is checked only when it is present and
                            ' not empty; with no checksum the file is moved into place without
                            ' checking.
                            If Not objImportRes.CheckSum Is Nothing Then
                                If objImportRes.CheckSum.Length > 0 Then
                                    ' On a mismatch the file is not moved, so the existing
                                    ' Support.txt stays.
                                    If sFileCheckSum <> objImportRes.CheckSum Then
                                        bError = True
                                    Else
                                        ' the checksum matched, attempt to copy file
                                        If Not cUtilities.MoveFileEx(sThisFile, gblOptions.szAppPath & sImportFile) Then
                                            bError = True
                                        End If
                                    End If
                                Else
                                    ' An empty checksum string counts as no checksum, and the file
                                    ' is moved with no check.
                                    If Not cUtilities.MoveFileEx(sThisFile, gblOptions.szAppPath & sImportFile) Then
                                        bError = True
                                    End If
                                End If
                            Else
                                If Not cUtilities.MoveFileEx(sThisFile, gblOptions.szAppPath & sImportFile) Then
                                    bError = True
                                End If
                            End If
                        End If
                        ' Deletes the temporary file in every case after the write, so a failed
                        ' write, a checksum mismatch or a failed move leaves no temporary file
                        ' behind.
                        cUtilities.DeleteFile(sThisFile)
                    End If
                End If
            End If
        End If
        ' Releases the web request before the wait and display steps.
        objEposFiles.Dispose()
        objEposFiles = Nothing
        ' Wait up to 5 × 200 ms = 1 second for Load to set m_bLoaded, so the window handle exists
        ' before ShowSupportNotes calls Invoke. Without a handle InvokeRequired returns False and
        ' the report would be built on this worker thread. The Local_Support.txt path also uses
        ' this wait.
ShowFile:
        For i As Integer = 1 To 5
            If m_bLoaded Then
                Exit For
            End If
            System.Threading.Thread.Sleep(200)
        Next
        ' Runs after the wait even if m_bLoaded never became True within the second.
        ShowSupportNotes()
    End Sub
    ''' <summary>
    ''' Keeps the service result and flags in fields and builds the nutrition report on the caller's
    ''' thread, with the view hidden and a wait prompt showing while it runs.
    ''' </summary>
    Public Sub LoadNutrition(ByVal objServiceRes As SoapApis.EposDataImport.cGetNutritionResult, ByVal objFlags As EposDatabase.FunctionFlags.cNutritionInfo, ByVal arrPluAllergens As ArrayList, ByVal arrPluDietSuit As ArrayList)
        ' Keeps the report hidden while rows are added; LoadNutritionProc makes it visible again
        ' at the end.
        ReportView1.Visible = False
        Prompt = "Please Wait..."
        m_objServiceRes = objServiceRes
        m_objFlags = objFlags
        LoadNutritionProc(arrPluAllergens, arrPluDietSuit)
    End Sub


    ''' <summary>
    ''' Appends nutrition sections in a fixed order: allergen or dietary rows, the PLU nutrition
    ''' table, product nutrients, per-product nutrition, ingredients, then the PLU allergen and
    ''' dietary lists. It reads m_objServiceRes and m_objFlags, so LoadNutrition or an equivalent
    ''' must set them first.
    ''' </summary>
    Public Sub LoadNutritionProc(ByVal arrPluAllergens As ArrayList, ByVal arrPluDietSuit As ArrayList)

        Title = cUsrTxt.Txt("Nutrition Information")
        WantExitButton = True
        Dim szFontName As String = cGlobalOptions.GetOption.m_ReportFontName

        ReportView1.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
        ReportView1.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour

        ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, ReportView1.ViewWidth - 200, StringAlignment.Center, 12, szFontName))
        ' The heading uses the PLU description from the service result, which throws if
        ' m_objServiceRes has not been set.
        ReportView1.AddHeading(cUsrTxt.Txt("Nutrition For") & " " & m_objServiceRes.m_szPluDesc, cGlobalOptions.GetOption.m_ReportFontName)

        Dim arrLines() As String
        Dim objImageLoader As New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)

        ' Switches to a fixed-pitch font so the measured run of X characters matches the width of
        ' any receipt line of the same length.
        szFontName = "Courier New"
        Dim objAlign(1) As StringAlignment
        objAlign(0) = StringAlignment.Near : objAlign(1) = StringAlignment.Far
        ' These text types make the print handler add the nutrition header and footer instead of
        ' the default type 0.
        m_eHeaderTextType = cPrinterTextHead.eNumTextType.PLUNutritionHead
        m_eFooterTextType = cPrinterTextHead.eNumTextType.PLUNutritionFoot

        ' When the header and footer print flag is on, the print button is removed from this view.
        If m_objFlags.GetFlag(FunctionFlags.cNutritionInfo.Flags.PrintHeaderFooter) Then
            WantPrintButton = False
        End If
        WantExitButton = False

        Dim objG As Graphics
        Try
            objG = Me.CreateGraphics
        Catch ex As Exception
            objG = Nothing
        End Try
        ' Without a known printer width, a 42-character receipt line is assumed for measuring.
        If m_iPrinterMaxChars = 0 Then m_iPrinterMaxChars = 42
        Dim objFontSize As SizeF
        Dim objFontSize_Amount As SizeF
        Dim bImageTimedOutOnce As Boolean = False
        If Not objG Is Nothing Then
            Dim sTestString As String = ""
            ' Example: with a width of 42, a string of 42 X characters in Courier New size 10 sets
            ' objFontSize.Width, the row width used by the wrapping and wide columns below.
            sTestString = sTestString.PadLeft(m_iPrinterMaxChars, "X")
            objFontSize = objG.MeasureString(sTestString, CustomControl.cFonts.GetFont(szFontName, 10, FontStyle.Regular), ReportView1.ViewWidth)
            objFontSize_Amount = objG.MeasureString("9999.999999", CustomControl.cFonts.GetFont(szFontName, 10, FontStyle.Regular), ReportView1.ViewWidth)
        Else
            ' Fallback widths used when no Graphics could be created.
            objFontSize = New SizeF(ReportView1.ViewWidth - 240, 1)
            objFontSize_Amount = New SizeF(100, 1)
        End If

        Dim lGroupLine As Long

        ' Leaves a blank spacer between the heading and the first section.
        ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
        Dim objCenter(0) As StringAlignment : objCenter(0) = StringAlignment.Center

        ' The allergen and dietary section appears only when its flag is on and the global
        ' allergen display method is the radio option; the checkbox method uses the PLU lists at
        ' the end instead.
        If (m_objFlags.GetFlag(FunctionFlags.cNutritionInfo.Flags.ShowAllergenAndDietry)) Then
            If cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = cOptionsRec.eAllergenAndDietarySuitabilityMethod.cbRadio Then
                ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Center, 8, szFontName))

                ReDim arrLines(0)
                ' Only the UK nutrition system has a section heading; for any other system the
                ' text is empty and the heading row is skipped.
                Select Case m_objServiceRes.m_eSystem
                    Case SoapApis.EposDataImport.enumNutSystem.cbUK
                        arrLines(0) = "'Allergen/Intolerance information'"
                    Case Else
                        arrLines(0) = ""

                End Select
                If arrLines(0).Length > 0 Then lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
                Select Case m_objServiceRes.m_eSystem
                    Case SoapApis.EposDataImport.enumNutSystem.cbUK
                        ' Show Allergens as text in group
                        If Not m_objServiceRes.m_arrRecs Is Nothing Then
                            ' UK allergens are plain text: each description is wrapped to the row
                            ' width less 50 pixels and added as one or more single-column rows.
                            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Near, 10, szFontName))
                            For Each objThisRec As SoapApis.EposDataImport.cNutritionInfoRec In m_objServiceRes.m_arrRecs
                                Dim objMLine As CustomControl.modColorFunctions.MeasureStringExtend_Struct = CustomControl.modColorFunctions.MeasureStringExtendEx(objG, objThisRec.m_sDescription, CustomControl.cFonts.GetFont(szFontName, 10, FontStyle.Regular), objFontSize.Width - 50, " ", ",", ".")
                                If Not objMLine.arrLines Is Nothing Then
                                    For Each sLine As String In objMLine.arrLines
                                        ReDim arrLines(0)
                                        arrLines(0) = sLine
                                        lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                                    Next
                                End If
                            Next
                        End If
                    Case Else
                        ' Use icons as text below line headed 'Dietary Requirement (US)
                        If Not m_objServiceRes.m_arrRecs Is Nothing Then
                            ' Other systems get a "Dietary Requirements" heading, then two
                            ' columns: a 100-pixel icon column and the rest of the row width for
                            ' the description.
                            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Center, 10, szFontName))
                            ReDim arrLines(0)
                            ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
                            arrLines(0) = "Dietary Requirements"
                            lGroupLine = ReportView1.AddLine(arrLines, objCenter, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
                            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Near, 10, szFontName))
                            ReportView1.ColInfo(2, New CustomControl.ReportViewCol(-1, objFontSize.Width - 100, StringAlignment.Near, 10, szFontName))

                            For Each objThisRec As SoapApis.EposDataImport.cNutritionInfoRec In m_objServiceRes.m_arrRecs
                                ReDim arrLines(1)
                                Dim objImage As cWebRequest.cGetImageResult
                                ' After the first icon request times out, no more icons are
                                ' fetched here or in the product section below, so later rows show
                                ' text only instead of waiting on every request.
                                If Not bImageTimedOutOnce Then
                                    objImage = objImageLoader.GetImage(objThisRec.m_sIconURL)
                                    If objImage.m_bTimeOut Then
                                        bImageTimedOutOnce = True
                                    End If
                                Else
                                    objImage = Nothing
                                End If

                                ' The first cell stays empty because SetImage puts the icon into
                                ' column 1 of the row just added.
                                arrLines(0) = String.Empty
                                arrLines(1) = objThisRec.m_sDescription
                                lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                                If Not objImage Is Nothing Then
                                    ReportView1.SetImage(lGroupLine, 1, objImage.m_objImage)
                                End If
                            Next
                        End If
                End Select
                ' A spacer closes the allergen section.
                ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
            End If
        End If

        ' The PLU nutrition table has four columns, nutrient, total, per 100g and RI%; its rows
        ' appear only with the IncludeNutritionals flag, but the closing spacer is added whenever
        ' the records exist.
        If m_objServiceRes.m_arrPLUNutritionRec IsNot Nothing Then
            If m_objFlags.GetFlag(FunctionFlags.cNutritionInfo.Flags.IncludeNutritionals) Then
                ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, 150, StringAlignment.Near, 10, szFontName))
                ReportView1.ColInfo(2, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Near, 10, szFontName))
                ReportView1.ColInfo(3, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Near, 10, szFontName))
                ReportView1.ColInfo(4, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Near, 10, szFontName))

                ReDim arrLines(3)
                Dim arrAlign(3) As StringAlignment
                arrAlign(0) = StringAlignment.Near
                arrAlign(1) = StringAlignment.Far
                arrAlign(2) = StringAlignment.Far
                arrAlign(3) = StringAlignment.Far

                ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
                arrLines(0) = "Nutrition"
                arrLines(1) = "Total"
                arrLines(2) = "Per 100g"
                arrLines(3) = "RI%"


                ' Heading row in bold red, with the description left-aligned and the three number
                ' columns right-aligned.
                lGroupLine = ReportView1.AddLine(arrLines, arrAlign, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)

                ' Sets the columns again with the same alignments for the data rows that follow.
                ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, 150, arrAlign(0), 10, szFontName))
                ReportView1.ColInfo(2, New CustomControl.ReportViewCol(-1, 100, arrAlign(1), 10, szFontName))
                ReportView1.ColInfo(3, New CustomControl.ReportViewCol(-1, 100, arrAlign(2), 10, szFontName))
                ReportView1.ColInfo(4, New CustomControl.ReportViewCol(-1, 100, arrAlign(3), 10, szFontName))

                For Each objThisRec As SoapApis.EposDataImport.cPLUNutritionRec In m_objServiceRes.m_arrPLUNutritionRec
                    ReDim arrLines(3)
                    arrLines(0) = objThisRec.m_szDescription
                    ' A nutrient item number of -1 marks a row that shows only its description,
                    ' with all three value columns blank.
                    If objThisRec.m_iNutItem = -1 Then
                        arrLines(1) = ""
                        arrLines(2) = ""
                        arrLines(3) = ""
                    Else
                        ' Quantities use at least one whole digit and two decimals, for example
                        ' 0.5 shows as "0.50".
                        arrLines(1) = Format(objThisRec.m_dQty, "#0.00")
                        arrLines(2) = Format(objThisRec.m_dPer100g, "#0.00")
                        ' A reference-intake percentage from the service is preferred; otherwise
                        ' RI% is worked out from the adult daily intake, and if both are 0 or less
                        ' the cell stays blank.
                        If objThisRec.m_dReferenceIntakePerc > 0 Then
                            arrLines(3) = Format(objThisRec.m_dReferenceIntakePerc, "#0.00")
                        ElseIf objThisRec.m_dAdultRDI > 0 Then
                            ' Example: a quantity of 10 with an adult daily intake of 50 gives 100
                            ' × 10 / 50 = "20.00".
                            arrLines(3) = Format(100 * objThisRec.m_dQty / objThisRec.m_dAdultRDI, "#0.00")
                        End If
                    End If
                    ReportView1.AddLine(arrLines, arrAlign, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                Next
            End If
            ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
        End If

        ' Product-level nutrients are shown as a heading and two-column name and quantity rows,
        ' but only with the IncludeNutritionals flag.
        If Not m_objServiceRes.m_arrNutRecs Is Nothing AndAlso m_objFlags.GetFlag(FunctionFlags.cNutritionInfo.Flags.IncludeNutritionals) Then
            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Center, 8, szFontName))
            ReDim arrLines(0)

            arrLines(0) = "Nutrition"
            lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)

            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, 300, StringAlignment.Near, 10, szFontName))
            ' Quantities are right-aligned in a 100-pixel column next to a 300-pixel name column.
            ReportView1.ColInfo(2, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Far, 10, szFontName))
            For Each objThisRec As SoapApis.EposDataImport.cProdNutRec In m_objServiceRes.m_arrNutRecs
                If Not objThisRec Is Nothing Then
                    ReDim arrLines(1)
                    arrLines(0) = objThisRec.m_szDescription
                    arrLines(1) = Format(objThisRec.m_dQty, "#0.00")
                    lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                End If
            Next
            ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
        End If
        ' Per-product nutrition appears only when there is at least one product and the
        ' GetProductNutrition flag is on; each product gets its own red heading, its nutrients,
        ' then its allergens with icons.
        If Not m_objServiceRes.m_arrProductNutritionRec Is Nothing AndAlso m_objServiceRes.m_arrProductNutritionRec.Length > 0 Then
            If m_objFlags.GetFlag(FunctionFlags.cNutritionInfo.Flags.GetProductNutrition) Then
                ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Center, 8, szFontName))
                ReDim arrLines(0)

                arrLines(0) = "Product Nutrition"
                lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)

                For Each objThisRec As SoapApis.EposDataImport.cProductNutritionRec In m_objServiceRes.m_arrProductNutritionRec
                    ' Column 1 is set back to full width for each product heading, because the
                    ' rows before it left narrower columns in place.
                    ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Center, 8, szFontName))
                    ReDim arrLines(0)

                    arrLines(0) = objThisRec.m_szDescription
                    lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
                    If Not objThisRec.m_arrNutRecs Is Nothing AndAlso objThisRec.m_arrNutRecs.Length > 0 Then
                        ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, 300, StringAlignment.Near, 10, szFontName))
                        ReportView1.ColInfo(2, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Near, 10, szFontName))
                        For Each objNutritonal As SoapApis.EposDataImport.cProdNutRec In objThisRec.m_arrNutRecs
                            If Not objNutritonal Is Nothing Then
                                ReDim arrLines(1)
                                arrLines(0) = objNutritonal.m_szDescription
                                ' With Option Strict Off the Double quantity turns into text with
                                ' no fixed format, unlike the "#0.00" used in the other sections.
                                arrLines(1) = objNutritonal.m_dQty
                                lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                            End If
                        Next
                        ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
                    End If
                    ' Product allergens use the same icon-plus-description layout and the same
                    ' icon timeout rule as the dietary section above.
                    If Not objThisRec.m_arrRecs Is Nothing Then
                        If objThisRec.m_arrRecs.Length > 0 Then
                            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Near, 10, szFontName))
                            ReportView1.ColInfo(2, New CustomControl.ReportViewCol(-1, objFontSize.Width - 100, StringAlignment.Near, 10, szFontName))

                            For Each objAllergen As SoapApis.EposDataImport.cNutritionInfoRec In objThisRec.m_arrRecs
                                ReDim arrLines(1)
                                Dim objImage As cWebRequest.cGetImageResult = Nothing
                                If Not bImageTimedOutOnce Then
                                    objImage = objImageLoader.GetImage(objAllergen.m_sIconURL)
                                    If objImage.m_bTimeOut Then
                                        bImageTimedOutOnce = True
                                    End If
                                End If

                                arrLines(0) = String.Empty
                                arrLines(1) = objAllergen.m_sDescription
                                lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                                If Not objImage Is Nothing Then
                                    ReportView1.SetImage(lGroupLine, 1, objImage.m_objImage)
                                End If
                            Next
                        End If
                    End If

                    ' A spacer follows every product, even one with no nutrients or allergens.
                    ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
                Next
            End If
        End If

        ' The ingredients section needs both the breakdown records and the IncludeIngredients
        ' flag; its layout depends on the nutrition system.
        If Not m_objServiceRes.m_arrBreakDownRecs Is Nothing AndAlso m_objFlags.GetFlag(FunctionFlags.cNutritionInfo.Flags.IncludeIngredients) Then
            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Center, 8, szFontName))
            ReDim arrLines(0)

            arrLines(0) = "Ingredients"
            lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
            ' UK layout: one full-width column with each ingredient's description, and any
            ' alternative description wrapped and indented three spaces under it.
            Select Case m_objServiceRes.m_eSystem
                Case SoapApis.EposDataImport.enumNutSystem.cbUK
                    ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Near, 8, szFontName))
                    For Each objThisRec As SoapApis.EposDataImport.cBreakDownRec In m_objServiceRes.m_arrBreakDownRecs
                        If Not objThisRec Is Nothing Then
                            ReDim arrLines(0)
                            arrLines(0) = objThisRec.m_szDescription
                            lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                            If Not objThisRec.m_szAltDescription Is Nothing Then
                                If objThisRec.m_szAltDescription.Length > 0 Then
                                    Dim objMLine As CustomControl.modColorFunctions.MeasureStringExtend_Struct = CustomControl.modColorFunctions.MeasureStringExtendEx(objG, objThisRec.m_szAltDescription, CustomControl.cFonts.GetFont(szFontName, 10, FontStyle.Regular), objFontSize.Width - 50, " ", ",", ".")
                                    If Not objMLine.arrLines Is Nothing Then
                                        For Each sLine As String In objMLine.arrLines
                                            ReDim arrLines(0)
                                            arrLines(0) = "   " & sLine
                                            lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Next

                ' Other systems: three columns for description, quantity and formatted size with
                ' unit; a non-empty alternative description gets its own row with the other two
                ' cells blank.
                Case Else
                    ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, 200, StringAlignment.Near, 10, szFontName))
                    ReportView1.ColInfo(2, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Near, 10, szFontName))
                    ReportView1.ColInfo(3, New CustomControl.ReportViewCol(-1, 100, StringAlignment.Near, 10, szFontName))

                    For Each objThisRec As SoapApis.EposDataImport.cBreakDownRec In m_objServiceRes.m_arrBreakDownRecs
                        If Not objThisRec Is Nothing Then
                            ReDim arrLines(2)
                            arrLines(0) = objThisRec.m_szDescription
                            arrLines(1) = objThisRec.m_dQuantity
                            ' Example: a size of 2.5 with unit "kg" gives "2.5 kg", while a size
                            ' of 1 gives just "kg".
                            arrLines(2) = FormattedSKU(objThisRec.m_dSize, objThisRec.m_sUnit)
                            lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                            If Not objThisRec.m_szAltDescription Is Nothing Then
                                If objThisRec.m_szAltDescription.Length > 0 Then
                                    ReDim arrLines(2)
                                    arrLines(0) = objThisRec.m_szAltDescription
                                    arrLines(1) = String.Empty
                                    arrLines(2) = String.Empty
                                    lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                                End If
                            End If
                        End If
                    Next
            End Select
            ReportView1.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.ptSpacer)
        End If
        ' The Graphics is only needed for measuring, and the two PLU list sections below do not
        ' measure.
        If Not objG Is Nothing Then
            objG.Dispose()
            objG = Nothing
        End If

        ' The PLU allergen list appears only with its flag on and the checkbox display method;
        ' arrPluAllergens must then be non-null, because its items are listed directly.
        If (m_objFlags.GetFlag(FunctionFlags.cNutritionInfo.Flags.PluAllergens)) Then
            If cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = cOptionsRec.eAllergenAndDietarySuitabilityMethod.cbCheckboxes Then
                ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Center, 8, szFontName))
                ReDim arrLines(0)

                arrLines(0) = "PLU Allergens"
                lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
                ' Each allergen name goes into the first of three cells; the other two stay empty.
                For Each objNewRec As String In arrPluAllergens
                    ReDim arrLines(2)

                    arrLines(0) = objNewRec
                    arrLines(1) = String.Empty
                    arrLines(2) = String.Empty
                    lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                Next
            End If
        End If
        ' Same rule as the allergen list: the PluDietarySuitability flag plus the checkbox method,
        ' with arrPluDietSuit as the source.
        If (m_objFlags.GetFlag(FunctionFlags.cNutritionInfo.Flags.PluDietarySuitability)) Then
            If cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = cOptionsRec.eAllergenAndDietarySuitabilityMethod.cbCheckboxes Then
                ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, objFontSize.Width, StringAlignment.Center, 8, szFontName))
                ReDim arrLines(0)

                arrLines(0) = "PLU Dietary Suitability"
                lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Bold, Color.Red, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
                For Each objNewRec As String In arrPluDietSuit
                    ReDim arrLines(2)

                    arrLines(0) = objNewRec
                    arrLines(1) = String.Empty
                    arrLines(2) = String.Empty
                    lGroupLine = ReportView1.AddLine(arrLines, szFontName, 10, FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptAllergen, False)
                Next
            End If
        End If
        ' Shows and redraws the report through the view's Safe methods, which the view exposes for
        ' setting visibility and redrawing.
        ReportView1.SafeSetVisible(True)
        ReportView1.SafeInvalidate()

    End Sub

    ''' <summary>
    ''' Builds the size text for an ingredient: a size of 0 or 1 leaves only the unit, any other
    ''' size comes first with a space and an optional separator, and trailing spaces are trimmed.
    ''' </summary>
    Private Function FormattedSKU(ByRef dSize As Double, ByRef sUnit As String, Optional ByRef sSeperator As String = "") As String
        Dim sSKUText As String = ""

        ' Example: a size of 0 with an empty unit gives "" after the trim, and a size of 3 with
        ' unit "ml" and separator "x" gives "3 x ml".
        If dSize = 0 Then
            sSKUText = "" 'No Item Size Specified.
        ElseIf dSize = 1 Then
            sSKUText = ""
        Else
            sSKUText = dSize.ToString
            sSKUText = sSKUText & " "
            If sSeperator.Length <> 0 Then
                sSKUText = sSKUText & sSeperator
                sSKUText = sSKUText & " "
            End If
        End If
        sSKUText = sSKUText & sUnit
        sSKUText = sSKUText.TrimEnd()
        Return sSKUText
    End Function

    ''' <summary>
    ''' Loads a PLU's notes and optional picture from its info record into the report and returns
    ''' True only if the record exists and has notes or a picture.
    ''' </summary>
    Public Function LoadData(ByVal objPluRec As cPluRec, ByVal bShowCancel As Boolean) As Boolean
        Dim objRec As New cPluInfo
        ' Searches the PLU info table by the PLU number; if nothing is found, nothing is added and
        ' False is returned.
        Dim bRes As Boolean = objRec.Find("PLUNO = " & objPluRec.m_lPluNo, True)
        Dim szFontName As String = cGlobalOptions.GetOption.m_ReportFontName

        ReportView1.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
        ReportView1.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour

        If bRes Then
            ' bShowCancel decides whether the exit button shows.
            If bShowCancel Then
                WantExitButton = True
            Else
                WantExitButton = False
            End If

            ' The picture file name stored on the record is looked up in the PluNotes subfolder of
            ' the image folder.
            Dim sImageFile As String = gblOptions.szImageFolders & "PluNotes\" & objRec.StringValue("PluImage")
            Dim objPluImage As Bitmap = Nothing
            If System.IO.File.Exists(sImageFile) Then
                Dim objStream As System.IO.FileStream = cUtilities.OpenFileStream(sImageFile)
                If Not objStream Is Nothing Then
                    Try
                        ' The decoded image is copied into a new Bitmap so it no longer depends on
                        ' the file stream, which is closed just below; GDI+ needs the stream to
                        ' stay open for the life of an image loaded from it.
                        Using objTmpImage As System.Drawing.Image = System.Drawing.Image.FromStream(objStream)
                            objPluImage = New Bitmap(objTmpImage)
                        End Using
                    Catch ex As Exception
                        objPluImage = Nothing
                    End Try
                    cUtilities.CloseFileStream(objStream)
                End If
            End If

            Dim sNotes As String = CStr(objRec.Fields("PluNotes"))
            ' Notes are split on carriage returns, and any line feeds left in each piece are
            ' removed in the loop below, so CRLF text gives clean lines.
            Dim arrLines() As String = sNotes.Split(vbCr)
            Dim sLine As String = ""
            Dim arrLines2(0) As String
            ReportView1.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
            ReportView1.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
            ' A narrow column is set only for the heading, then replaced by a full-width centred
            ' column for the picture and the note lines.
            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, 200, StringAlignment.Near, 8, szFontName))
            ReportView1.AddHeading(cUsrTxt.Txt("Notes For") & " " & objPluRec.Description, cGlobalOptions.GetOption.m_ReportFontName)
            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, ReportView1.ViewWidth, StringAlignment.Center, 10, szFontName))

            ' Try and draw image to scale
            Dim lOW As Integer = 0
            Dim lOH As Integer = 0
            ' The picture is scaled to fit a box 80 pixels narrower than the view and 200 pixels
            ' high, keeping its proportions.
            Dim lNW As Integer = ReportView1.ViewWidth - 80
            Dim lNH As Integer = 200
            If Not objPluImage Is Nothing Then
                Try
                    lOW = objPluImage.Width
                Catch ex As Exception
                    lOW = 0
                End Try
                Try
                    lOH = objPluImage.Height
                Catch ex As Exception
                    lOH = 0
                End Try

                ' Example: in a box 400 by 200, an 800×600 picture has rWidth 0.5 and rHeight
                ' about 0.333; the smaller one is used, giving 267×200.
                If lOW > 0 And lOH > 0 Then
                    ' resize
                    Dim nNewWidth As Integer
                    Dim nNewHeight As Integer
                    Dim rWidth As Double = lNW / lOW
                    Dim rHeight As Double = lNH / lOH
                    'Figure out whether to use rWidth or fRheight
                    If rWidth < rHeight Then
                        'Use rWidth 
                        nNewWidth = CInt(lOW * rWidth)
                        nNewHeight = CInt(lOH * rWidth)
                    Else
                        'Use fRheight 
                        nNewWidth = CInt(lOW * rHeight)
                        nNewHeight = CInt(lOH * rHeight)
                    End If

                    ' The scaled picture goes into column 1 above the note lines.
                    ReportView1.AddImage(objPluImage, 1, New Rectangle(0, 0, nNewWidth, nNewHeight))
                End If ' End If of Width and Height >0
            End If

            For Each sLine In arrLines
                sLine = sLine.Replace(vbLf, "")
                sLine = sLine.Replace(vbCr, "")
                arrLines2(0) = sLine
                ' Note lines always use Microsoft Sans Serif at size 10, not the report font
                ' option.
                ReportView1.AddLine(arrLines2, "Microsoft Sans Serif", 10, System.Drawing.FontStyle.Regular, , CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
            Next
            ' A record with no notes text and no readable picture counts as nothing to show.
            If sNotes.Length = 0 And objPluImage Is Nothing Then bRes = False
        End If
        ' The info record is closed whether or not it was found.
        objRec.Close()

        Return bRes
    End Function

    ''' <summary>
    ''' Builds the support report from m_szSupportFile, reading lines such as "{fontsize},14" as
    ''' settings that apply to the lines after them. Any other line is added as one row in the
    ''' current font, size, style, colour and alignment. When called from the worker thread it sends
    ''' itself to the UI thread first.
    ''' </summary>
    Private Sub ShowSupportNotes()
        If Me.InvokeRequired Then
            Dim objAsync As DelegateShowSupportNotes = AddressOf ShowSupportNotes
            Try
                ' Any exception from the cross-thread call is ignored, so the report may simply
                ' stay empty.
                Me.Invoke(objAsync)
            Catch ex As Exception

            End Try
        Else
            ' Reads the chosen file, in the app folder, into a list of lines.
            Dim arrStartFile As ArrayList = cUtilities.FileToArray(gblOptions.szAppPath & m_szSupportFile)
            Dim szFontName As String = cGlobalOptions.GetOption.m_ReportFontName

            ReportView1.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
            ReportView1.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
            ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, ReportView1.ViewWidth, StringAlignment.Center, 12, szFontName))

            Dim arrLines() As String
            Dim arrAlign() As StringAlignment
            ' Defaults until a setting line changes them: report font, size 12, regular,
            ' left-aligned, black.
            Dim lgTextSize As Single = 12
            Dim lgFontStyle As FontStyle = FontStyle.Regular
            Dim lgAlign As StringAlignment = StringAlignment.Near
            Dim lgRed As Integer
            Dim lgGreen As Integer
            Dim lgBlue As Integer
            Dim lgcolour As Color = Color.Black
            Dim sTxt As String = String.Empty

            If (Not arrStartFile Is Nothing) AndAlso (arrStartFile.Count > 0) Then

                For Each sLine As String In arrStartFile
                    arrLines = sLine.Split(",")
                    ' A line with no comma can never be a setting, so it is added as a row as it
                    ' stands.
                    If arrLines.Length > 1 Then
                        ' Setting names are matched without regard to case, for example
                        ' "{FontSize}" works the same as "{fontsize}".
                        Select Case (cUtilities.StringtoString(arrLines(0))).ToLower
                            Case "{fontname}"
                                arrLines = sLine.Split(",")
                                ' A setting line counts only with exactly one comma-separated
                                ' value, for example "{fontname},Arial"; lines with the wrong
                                ' number of parts change nothing and are still skipped.
                                If arrLines.Length = 2 Then
                                    szFontName = cUtilities.StringtoString(arrLines(1))
                                End If
                                Continue For
                            Case "{fontsize}"
                                arrLines = sLine.Split(",")
                                If arrLines.Length = 2 Then lgTextSize = cUtilities.StringToSingle(arrLines(1))
                                Continue For
                            Case "{fontstyle}"
                                arrLines = sLine.Split(",")
                                If arrLines.Length = 2 Then
                                    Try
                                        ' The number is taken as FontStyle flags, for example 1
                                        ' for bold or 3 for bold and italic.
                                        lgFontStyle = cUtilities.StringToInt(arrLines(1))
                                    Catch ex As Exception
                                        lgFontStyle = FontStyle.Regular
                                    End Try
                                End If
                                Continue For
                            Case "{justify}"
                                arrLines = sLine.Split(",")
                                If arrLines.Length = 2 Then
                                    Try
                                        ' The number is taken as a StringAlignment: 0 near, 1
                                        ' centre, 2 far.
                                        lgAlign = cUtilities.StringToInt(arrLines(1))
                                    Catch ex As Exception
                                        lgAlign = StringAlignment.Near
                                    End Try
                                End If

                                Continue For
                            Case "{fontcolour}"
                                arrLines = sLine.Split(",")
                                ' A colour needs exactly three values, for example
                                ' "{fontcolour},255,0,0" for red; FromArgb throws on values
                                ' outside 0 to 255, and the colour then stays as it was.
                                If arrLines.Length = 4 Then
                                    lgRed = cUtilities.StringToInt(arrLines(1))
                                    lgGreen = cUtilities.StringToInt(arrLines(2))
                                    lgBlue = cUtilities.StringToInt(arrLines(3))
                                    Try
                                        lgcolour = Color.FromArgb(lgRed, lgGreen, lgBlue)
                                    Catch ex As Exception

                                    End Try
                                End If
                                Continue For
                        End Select
                        ' A line that has commas but is not a setting is added whole, commas
                        ' included.
                        ReDim arrLines(0)
                        ReDim arrAlign(0)
                        arrAlign(0) = lgAlign
                        arrLines(0) = sLine

                        ReportView1.AddLine(arrLines, arrAlign, szFontName, lgTextSize, lgFontStyle, lgcolour, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
                    Else
                        ReDim arrLines(0)
                        ReDim arrAlign(0)
                        arrAlign(0) = lgAlign
                        arrLines(0) = sLine

                        ReportView1.AddLine(arrLines, arrAlign, szFontName, lgTextSize, lgFontStyle, lgcolour, CustomControl.ReportViewLine.enumPrinterLineTypes.ptText, False)
                    End If
                Next
            End If
            ' Refresh repaints the report at once, after all rows are added.
            ReportView1.Refresh()
        End If
    End Sub

#End Region

#Region " "
    ''' <summary>
    ''' Each scroll of the report calls ResetActivity on the base form.
    ''' </summary>
    Private Sub ReportView1_OnScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportView1.OnScroll
        ResetActivity()
    End Sub

    ''' <summary>
    ''' Marks the window as created, which lets the support worker thread go on to Invoke.
    ''' </summary>
    Private Sub frmPluNotes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_bLoaded = True
    End Sub

    ''' <summary>
    ''' Cancel closes the dialog with a Cancel result.
    ''' </summary>
    Private Sub frmPluNotes_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' OK closes the dialog with an OK result.
    ''' </summary>
    Private Sub frmPluNotes_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Prints the rows now in ReportView1 on the till's receipt printer, with the header and footer
    ''' types set by the last nutrition load or left at 0.
    ''' </summary>
    Private Sub frmPluNotes_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnPrintButtonPressed
        cPrinting.PrintPLUNotes(m_objClerkRec, m_bPrintHeaders, ReportView1, gblOptions.cThisECR, m_eHeaderTextType, m_eFooterTextType)
    End Sub

#End Region

End Class
