' Shows a consent text on screen and records whether the consent box was ticked. LoadConsentDialog
' starts a worker thread and then shows the form modally. The worker thread downloads the consent
' text file, validates it, and puts it in the application folder. It then waits briefly for the
' form's Load event and marshals ShowSupportNotes onto the UI thread. That method reads the file
' line by line, applies any formatting directive lines, and adds every other line to the report
' view. The m_bLoaded flag and m_szSupportFile are shared between the two threads.
Imports CustomControl
Imports EposDatabase

Public Class frmConsentForm
    Private Delegate Sub DelegateShowSupportNotes()

    ''' <summary>
    ''' Used only in the constructor, to look up the configured receipt printer.
    ''' </summary>
    Private m_rstPrinters As New cPrinters()
    Dim m_objClerkRec As cClerkRec
    Dim m_iPrinterMaxChars As Integer = 0
    ''' <summary>
    ''' Set by the Load handler and polled by the worker thread, so the notes are not drawn before
    ''' the form has loaded.
    ''' </summary>
    Dim m_bLoaded As Boolean = False
    Dim m_szSupportFile As String = String.Empty

    Sub New(szTitle As String, ByVal objClerkRec As cClerkRec)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.m_objClerkRec = objClerkRec
        Me.Title = cUsrTxt.Txt(szTitle)

        ' The print button is offered only when a receipt printer is configured and its record is
        ' found in the cache.
        WantPrintButton = False
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            Dim rstPrinter = m_rstPrinters.FindCache(gblOptions.cThisECR.ReceiptPrinter)
            If rstPrinter IsNot Nothing Then
                WantPrintButton = True
                Dim cPrinting As cPrintDocument = New cPrintDocument()
                Dim cPrinter = cPrinting.FindConfig(rstPrinter.m_eModelNo, rstPrinter)
                If cPrinter IsNot Nothing Then
                    m_iPrinterMaxChars = cPrinter.MaxWidth
                End If
            End If
        End If

    End Sub

    Private Sub ReportView1_OnScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportView1.OnScroll
        ResetActivity()
    End Sub

    Public ReadOnly Property ConsentGiven As Boolean
        Get
            Return chkConsent.Checked
        End Get
    End Property

    ''' <summary>
    ''' This overrides the constructor's title and turns off the print and exit buttons, so the
    ''' dialog is left only through OK or Cancel.
    ''' </summary>
    Public Sub LoadConsentDialog(szTitle As String, objMainForm As Form)
        Me.Title = szTitle
        Me.WantExitButton = False
        Me.WantPrintButton = False

        ' The download runs off the UI thread so that ShowDialog can display the form at once,
        ' while the text appears once it arrives.
        Dim objThread = New Threading.Thread(AddressOf ShowConsentDialogProc)
        objThread.Start()

        Me.ShowDialog(objMainForm)
    End Sub

    Private Sub ShowConsentDialogProc()
        ' Set here on the worker thread and read later by ShowSupportNotes, so this assignment
        ' must come before that call.
        m_szSupportFile = "BioConsent.txt"

        Dim objFileImportRequest As cEPOSFileImportRequests = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim rstFile As cEPOSFileImportRequests.GetFileResult = objFileImportRequest.GetFileFromStockNetData(m_szSupportFile)

        ' A missing, failed or empty download skips the update, but any copy already in the folder
        ' is still shown below.
        If (rstFile Is Nothing = False AndAlso rstFile.IsError = False AndAlso rstFile.Data Is Nothing = False) Then
            Dim ioStream As IO.FileStream = Nothing
            ' The data is written to a temporary name first, so that a partial write never
            ' replaces the real file.
            Dim szOutFile As String = gblOptions.szAppPath + IO.Path.GetFileNameWithoutExtension(m_szSupportFile) + ".{d}"
            cUtilities.DeleteFile(szOutFile)
            ioStream = cUtilities.CreateFileStream(szOutFile)

            If ioStream IsNot Nothing Then
                Dim bError As Boolean = False
                Try
                    ioStream.Write(rstFile.Data, 0, rstFile.Data.Length)
                Catch ee As Exception
                    bError = True
                End Try

                cUtilities.CloseFileStream(ioStream)

                If bError = False Then
                    ' The previous copy is removed before the checksum check, so a mismatch or a
                    ' failed move leaves no file and nothing is shown.
                    cUtilities.DeleteFile(gblOptions.szAppPath + m_szSupportFile)
                    If cUtilities.FileChecksum(szOutFile) <> rstFile.CheckSum Then
                        bError = True
                    Else
                        If cUtilities.MoveFileEx(szOutFile, gblOptions.szAppPath + m_szSupportFile) = False Then
                            bError = True
                        End If
                    End If
                End If

                ' Runs whatever the outcome, so the temporary file never remains after a
                ' successful move or after a failure.
                cUtilities.DeleteFile(szOutFile)
            End If
        End If

        objFileImportRequest.Dispose()
        objFileImportRequest = Nothing

        ' Waits at most five times 200 ms, one second in total, and then continues even if the
        ' form has not loaded.
        For i As Integer = 1 To 5
            If m_bLoaded = True Then
                Exit For
            End If
            Threading.Thread.Sleep(200)
        Next

        If cUtilities.FileExists(gblOptions.szAppPath + m_szSupportFile) = True Then
            ShowSupportNotes()
        End If
    End Sub

    Private Sub ShowSupportNotes()
        ' Called from the worker thread, so it re-invokes itself on the UI thread before it
        ' touches any controls.
        If Me.InvokeRequired() = True Then

            Dim DelegateInstance As New DelegateShowSupportNotes(AddressOf ShowSupportNotes)
            Try
                ' Exceptions from the cross-thread call are ignored, so a failure there simply
                ' leaves the view empty.
                Me.Invoke(DelegateInstance)
            Catch ex As Exception
            End Try

        Else
            ReportView1.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
            ReportView1.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour

            Dim lstData As ArrayList = cUtilities.FileToArray(gblOptions.szAppPath + m_szSupportFile)

            Dim szFontName As String = cGlobalOptions.GetOption.m_ReportFontName
            Dim szStrings(0) As String
            Dim eAligns(0) As StringAlignment

            Dim szLineItemCode As String = String.Empty
            Dim szFontSize As Single = 12
            Dim eFontStyle As FontStyle = FontStyle.Regular
            Dim eStringAlignment As StringAlignment = StringAlignment.Near
            Dim line() As String

            Dim iRed As Integer
            Dim iGreen As Integer
            Dim iBlue As Integer

            Dim eColor As Color = Color.Black

            ' The column font name is taken before the file is parsed, using the configured report
            ' font.
            ReportView1.ColInfo(1, New ReportViewCol(-1, ReportView1.ViewWidth, StringAlignment.Center, 12, szFontName))
            If lstData IsNot Nothing AndAlso lstData.Count > 0 Then
                For Each szLine As String In lstData
                    ' Each line is split on commas, and a line without a comma is always treated
                    ' as plain text.
                    line = szLine.Split(",")
                    If line.Length > 1 Then
                        ' Directive lines change the formatting state for every text line after
                        ' them and are not displayed themselves.
                        Select Case cUtilities.StringtoString(line(0)).ToLower
                            Case "{fontname}"
                                line = szLine.Split(",")
                                ' A directive with the wrong number of fields is ignored, so the
                                ' earlier setting stays in force.
                                If line.Length = 2 Then
                                    szFontName = cUtilities.StringtoString(line(1))
                                End If
                            Case "{fontsize}"
                                line = szLine.Split(",")
                                If line.Length = 2 Then
                                    szFontSize = cUtilities.StringToSingle(line(1))
                                End If

                            Case "{fontstyle}"
                                line = szLine.Split(",")
                                If line.Length = 2 Then
                                    Try
                                        ' The number is used directly as the enum value, so
                                        ' "{fontstyle},1" selects FontStyle.Bold.
                                        eFontStyle = cUtilities.StringToInt(line(1))
                                    Catch ex As Exception
                                        eFontStyle = FontStyle.Regular
                                    End Try
                                End If
                            Case "{justify}"
                                line = szLine.Split(",")
                                If line.Length = 2 Then
                                    Try
                                        eStringAlignment = cUtilities.StringToInt(line(1))
                                    Catch ex As Exception
                                        eStringAlignment = StringAlignment.Near
                                    End Try
                                End If

                            Case "{fontcolour}"
                                line = szLine.Split(",")
                                ' Needs exactly three components. Color.FromArgb throws for any
                                ' value outside 0 to 255, and in that case the previous colour is
                                ' kept.
                                If line.Length = 4 Then
                                    iRed = cUtilities.StringToInt(line(1))
                                    iGreen = cUtilities.StringToInt(line(2))
                                    iBlue = cUtilities.StringToInt(line(3))

                                    Try
                                        eColor = Color.FromArgb(iRed, iGreen, iBlue)
                                    Catch ex As Exception
                                    End Try
                                End If
                            ' A line with a comma that is not a known directive is added in full,
                            ' commas included.
                            Case Else
                                ReDim szStrings(0)
                                ReDim eAligns(0)
                                eAligns(0) = eStringAlignment
                                szStrings(0) = szLine
                                ' CInt rounds the size, so 12.4 becomes 12 and 12.6 becomes 13.
                                ReportView1.AddLine(szStrings, eAligns, szLineItemCode, CInt(szFontSize), eFontStyle, eColor, ReportViewLine.enumPrinterLineTypes.TEXT, False)
                        End Select
                    Else
                        ' Same output as the directive fallback above, with the current alignment,
                        ' size, style and colour.
                        ReDim szStrings(0)
                        ReDim eAligns(0)
                        eAligns(0) = eStringAlignment
                        szStrings(0) = szLine
                        ReportView1.AddLine(szStrings, eAligns, szLineItemCode, CInt(szFontSize), eFontStyle, eColor, ReportViewLine.enumPrinterLineTypes.TEXT, False)
                    End If
                Next
            End If

            ReportView1.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Releases the worker thread's wait loop.
    ''' </summary>
    Private Sub frmPluNotes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_bLoaded = True
    End Sub

    Private Sub frmPluNotes_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub


    Private Sub frmPluNotes_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub frmPluNotes_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnPrintButtonPressed
        ' Prints the lines currently held by the report view, so it prints whatever has been
        ' loaded so far.
        cPrinting.PrintPLUNotes(m_objClerkRec, True, ReportView1, gblOptions.cThisECR, cPrinterTextHead.eNumTextType.eNone, cPrinterTextHead.eNumTextType.eNone)
    End Sub
End Class
