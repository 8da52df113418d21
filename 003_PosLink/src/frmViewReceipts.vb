' Shows saved receipts from the Receipts\Current folder one at a time in a ReportView, and lets
' the user step through them and reprint them. The clerk constructor prepares the view, then
' LoadData builds the file list and sets the current position, and the Load event shows that entry
' through DisplayToken. Page keys move the shared position with wrap-around and redisplay.
' Printing reprints the shown document and writes it back to its file. The title-only constructor
' instead shows a single document passed to LoadDoc.
Imports EposDatabase

Public Class frmViewReceipts
    Inherits PosLink.frmPopupBase

    Private m_ButtonColour As System.Drawing.Color
    Private m_lClerk As Long
    Private m_fs As System.IO.FileStream
    Private m_dtBusDate As DateTime
    Private m_arrFiles() As String
    Private m_lCurrentArrayPos As Integer
    ''' <summary>
    ''' The document now on screen; it stays Nothing if deserialization fails, and then Print does
    ''' nothing.
    ''' </summary>
    Private m_objCurrentDoc As cPrintDocument
    Private m_iSingleCharWidth As Single
    ''' <summary>
    ''' Path of the shown file, kept so the print handler can serialize the updated document back to
    ''' the same place.
    ''' </summary>
    Private m_szFileName As String = String.Empty

    ''' <summary>
    ''' Constructor for browsing receipts; lClerk is stored but LoadData takes its own clerk
    ''' argument.
    ''' </summary>
    Public Sub New(ByVal lClerk As Long, ByVal dtBusDate As DateTime)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Title = cUsrTxt.Txt("View Receipts")

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        ReportView1.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
        ReportView1.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
        m_ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour

        m_lClerk = lClerk
        m_dtBusDate = dtBusDate

        ReportView1.Font = CustomControl.cFonts.GetFont("Courier New", 8, FontStyle.Regular)
        Dim szTestChar As String = String.Empty
        szTestChar = szTestChar.PadLeft(52, "X"c)
        Dim fWidth As Single = ReportView1.GetCharWidth(szTestChar, -1, FontStyle.Regular)
        ' This per-character width is passed to every Preview call in LoadDoc and DisplayToken.
        m_iSingleCharWidth = fWidth / 47

        ' The Print button is offered only when a receipt printer number above zero is set for
        ' this terminal.
        If mainModule.gblOptions.cThisECR.ReceiptPrinter > 0 Then
            WantPrintButton = True
        Else
            WantPrintButton = False
        End If
    End Sub

    ''' <summary>
    ''' Constructor for showing one document through LoadDoc; it sets no clerk or business date and
    ''' never offers printing.
    ''' </summary>
    Public Sub New(ByVal szTitle As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Title = szTitle

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        m_ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour

        ReportView1.Font = CustomControl.cFonts.GetFont("Courier New", 8, FontStyle.Regular)
        Dim szTestChar As String = String.Empty
        szTestChar = szTestChar.PadLeft(52, "X"c)
        Dim fWidth As Single = ReportView1.GetCharWidth(szTestChar, -1, FontStyle.Regular)
        m_iSingleCharWidth = fWidth / 47

        WantPrintButton = False
    End Sub

    Public ReadOnly Property ReportViewControl() As CustomControl.ReportView
        Get
            Return ReportView1
        End Get
    End Property

    Public Function LoadDoc(ByVal objPrintDoc As cPrintDocument) As Boolean
        If objPrintDoc IsNot Nothing Then
            ' Renders the given document at once with size 7, where DisplayToken uses 8.
            objPrintDoc.Preview(ReportView1, 7, m_iSingleCharWidth)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Must run before the form loads, or m_arrFiles stays Nothing and DisplayToken shows nothing.
    ''' </summary>
    Public Function LoadData(ByVal lClerk As Long) As Boolean
        Dim szFilePath As String = mainModule.gblOptions.szAppPath & "Receipts\"

        ReportView1.ColInfo(1, New CustomControl.ReportViewCol(-1, ReportView1.Width, StringAlignment.Near, 8, cGlobalOptions.GetOption.m_ReportFontName))

        ' Both folder levels are created first, so the search runs even on a fresh install.
        cUtilities.CreateFolder(szFilePath)
        szFilePath &= "Current\"
        cUtilities.CreateFolder(szFilePath)

        Dim szSearchPattern As String

        ' For clerk 12 the pattern is "*-0012.Bin"; zero or a negative clerk matches every .Bin
        ' file.
        If lClerk > 0 Then
            szSearchPattern = "*-" & lClerk.ToString.PadLeft(4, "0"c) & ".Bin"
        Else
            szSearchPattern = "*.Bin"
        End If

        m_arrFiles = cUtilities.GetFilesEx(szFilePath, szSearchPattern)

        If m_arrFiles IsNot Nothing Then
            ' Browsing starts at the last entry of the returned list.
            m_lCurrentArrayPos = m_arrFiles.Length - 1
            If m_arrFiles.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears the scroll position, then loads the file at the current index and previews it.
    ''' </summary>
    Private Sub DisplayToken()
        ReportView1.ScrollToTop()
        If m_arrFiles IsNot Nothing Then
            m_szFileName = m_arrFiles(m_lCurrentArrayPos)
            m_objCurrentDoc = cPrintDocument.DeSerialize(m_szFileName)

            If m_objCurrentDoc IsNot Nothing Then
                m_objCurrentDoc.Preview(ReportView1, 8, m_iSingleCharWidth)
            End If
        End If
    End Sub

    Private Sub frmviewTrans_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call DisplayToken()
    End Sub

    Private Sub frmPluNotes_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub frmPluNotes_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnPrintButtonPressed
        If m_objCurrentDoc IsNot Nothing Then
            ' Forces a single copy on this terminal's receipt printer and bumps PrintCount before
            ' printing.
            m_objCurrentDoc.PrinterNo = mainModule.gblOptions.cThisECR.ReceiptPrinter
            m_objCurrentDoc.OnlyPrintCopyNo = 1
            m_objCurrentDoc.PrintCount += 1
            m_objCurrentDoc.Print(mainModule.gblOptions.szAppPath, mainModule.gblOptions.cThisECR)

            ' Saving back to the same file makes the raised print count persist for later views.
            cPrintDocument.Serialize(m_szFileName, m_objCurrentDoc, String.Empty)

        End If
    End Sub


    Private Sub ReportView1_OnPageDownPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportView1.OnPageDownPressed
        If m_arrFiles IsNot Nothing Then
            ' Steps back through the list and wraps, so with three files index 0 becomes 2.
            m_lCurrentArrayPos -= 1
            If m_lCurrentArrayPos < 0 Then
                m_lCurrentArrayPos = m_arrFiles.Length - 1
            End If
            Call DisplayToken()
        End If
    End Sub

    Private Sub ReportView1_OnPageUpPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportView1.OnPageUpPressed
        If m_arrFiles IsNot Nothing Then
            ' Steps forward and wraps, so with three files index 2 becomes 0.
            m_lCurrentArrayPos += 1
            If m_lCurrentArrayPos > m_arrFiles.Length - 1 Then
                m_lCurrentArrayPos = 0
            End If
            Call DisplayToken()
        End If
    End Sub

    Private Sub ReportView1_OnScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportView1.OnScroll
        ' Scrolling counts as activity for the base form, whose AutoCloseTimeOut the constructors
        ' set.
        ResetActivity()
    End Sub
End Class
