' Lets the till operator pick dated sales-history or journal-backup text files and resend their
' contents to the EPOS data import web service. The constructor chooses the source folder from the
' sales type and, unless opened for a resend, fills the list through InitList and MakeSalesItem.
' Pressing OK sends each toggled row through DoSend, while Start sends every file for a list of
' dates with no user selection. DoSend refuses a date while files for it still wait in the
' matching to-send folder, then reads the bytes and hands them to SendDataProc, which uploads them
' in blocks of at most 2,000,000 bytes. Failures are counted in ErrorCount and reported through
' Title and Prompt.
Imports EposDatabase
Imports EposComms
Imports EposWebComms
Imports CustomControl

Public Class frmSelectSalesHistory
    Inherits PosLink.frmPopupBase


    ''' <summary>
    ''' Default source folder. It is kept for eNone because the constructor's Select replaces it
    ''' only for eSales and eJournal.
    ''' </summary>
    Private m_szFolder As String = gblOptions.szAppPath & "SalesHistory"
    ''' <summary>
    ''' Number of failed sends. Start resets it to zero, but sends made from the OK button add to
    ''' whatever total is already there.
    ''' </summary>
    Private m_lErrorCount As Long = 0

    ''' <summary>
    ''' The sales type is stored first because both the folder choice and InitList depend on it.
    ''' When bFromResend is True the columns are not built and InitList is not called, so rows reach
    ''' DoSend only through Start. bFourthResend makes DoSend report success without reading or
    ''' uploading any file.
    ''' </summary>
    Public Sub New(ByVal bFourthResend As Boolean, ByVal bCompression As Boolean, ByVal eSalesType As eNumSalesType, ByVal bFromResend As Boolean)
        m_eSalesType = eSalesType
        Select Case m_eSalesType
            Case eNumSalesType.eSales
                m_szFolder = gblOptions.szAppPath & "SalesHistory"
            Case eNumSalesType.eJournal
                m_szFolder = gblOptions.szAppPath & "Journal\Backup"
        End Select
        InitializeComponent()
        SetControlFonts()
        m_bFourthResend = bFourthResend
        m_bCompression = bCompression
        m_bFromResend = bFromResend

        If m_bFromResend = False Then
            Title = cUsrTxt.Txt("Select Dates")
            RoundedListview1.ShowHeaders = True
            RoundedListview1.MultiToggleMode = True
            RoundedListview1.AddCol(1, 1, 1500, StringAlignment.Near, "Date")
            RoundedListview1.AddCol(2, 1, 300, StringAlignment.Near, "Till")
            RoundedListview1.AddCol(3, 1, 200, StringAlignment.Near, "Send")
            RoundedListview1.ItemPadding = 10
            ' Column 3 is the toggle column, and rows toggled to "Send" are the ones
            ' GetSelectedToggledItems hands to the OK handler.
            RoundedListview1.SetToggleCol(3, "Send", "")
            RoundedListview1.DisableDoubleClick = True
            ' The beep setting is changed only when a current ECR record exists; otherwise the
            ' control keeps its own default.
            If gblOptions.cThisECR IsNot Nothing Then
                RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eFlags1_LimitDayEndRoundingToFivePence)
            End If

            InitList()
        End If
    End Sub

    Public ReadOnly Property ErrorCount() As Long
        Get
            Return m_lErrorCount
        End Get
    End Property

    ''' <summary>
    ''' The Hashtable is shared across all dates, so for journals only the first file per date
    ''' becomes an item, and DoSend then gathers every journal file for that date itself. DoSend's
    ''' return value is ignored here, so the outcome shows only through ErrorCount.
    ''' </summary>
    Public Sub Start(ByVal arrDates As ArrayList)
        Dim dt As Date
        Dim szDate As String
        Dim objItem As RoundedListview.RoundedListViewItem
        m_lErrorCount = 0

        Dim arrFilesDone As Hashtable

        arrFilesDone = New Hashtable
        For Each dt In arrDates
            ' Year gives four digits and PadLeft pads month and day, so month 3 and day 7 become
            ' "03" and "07" and the prefix is always eight digits, matching the names
            ' MakeSalesItem parses.
            szDate = Year(dt) & dt.Month.ToString.PadLeft(2, "0"c) & dt.Day.ToString.PadLeft(2, "0"c)
            Dim arrFiles As ArrayList
            arrFiles = cUtilities.GetFiles(m_szFolder, szDate & "*.txt", clsCompareFileInfo.eSortOrder.eTickAsc)
            If arrFiles.Count > 0 Then
                For Each szFile As String In arrFiles
                    objItem = MakeSalesItem(szFile, m_eSalesType, arrFilesDone)

                    If objItem IsNot Nothing Then
                        DoSend(objItem)
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' MakeSalesItem has no case for eNone, so that type produces no list items.
    ''' </summary>
    Public Enum eNumSalesType As Integer
        eNone = 0
        eSales = 1
        eJournal = 2
    End Enum
    Private m_eSalesType As eNumSalesType
    ''' <summary>
    ''' Builds a list row from a file path, or returns Nothing when the name does not fit the
    ''' expected pattern. Column 1 holds the long date, column 2 the till number that DoSend later
    ''' reads back, ItemData the full path and ItemData2 the Date. Non-numeric date digits or an
    ''' impossible date raise an exception from the Integer conversion or the Date constructor
    ''' rather than returning Nothing.
    ''' </summary>
    Private Function MakeSalesItem(ByVal szFile As String, ByVal eSalesType As eNumSalesType, ByRef arrGotDates As Hashtable) As RoundedListview.RoundedListViewItem
        Dim objItem As RoundedListview.RoundedListViewItem = Nothing
        Dim iYear As Integer
        Dim iMonth As Integer
        Dim iDay As Integer
        Dim dt As Date
        Dim szFileName As String
        ' Stripping the extension twice also removes a second suffix, so a name like
        ' yyyyMMdd.1.txt reduces to yyyyMMdd.
        szFileName = System.IO.Path.GetFileNameWithoutExtension(szFile)
        szFileName = System.IO.Path.GetFileNameWithoutExtension(szFileName)

        Select Case eSalesType
            Case eNumSalesType.eSales
                ' A bare eight-character name is treated as this till's own file, so the till
                ' column takes the current ECR number.
                If szFileName.Length = 8 Then
                    iYear = Mid(szFileName, 1, 4)
                    iMonth = Mid(szFileName, 5, 2)
                    iDay = Mid(szFileName, 7, 2)
                    dt = New Date(iYear, iMonth, iDay)

                    objItem = New RoundedListview.RoundedListViewItem
                    objItem.SetItem(1, 1, dt.ToLongDateString)
                    objItem.SetItem(2, 1, gblOptions.cThisECR.EcrNo)
                    objItem.ItemData = szFile
                    objItem.ItemData2 = dt
                Else
                    ' Otherwise the name needs at least three dash-separated parts: the date, then
                    ' a number that goes into the till column, so yyyyMMdd-4-x gives till 4. Names
                    ' with fewer parts produce no item.
                    Dim arrParts() As String = szFileName.Split("-"c)
                    Dim iSeq As Integer

                    If arrParts.Length >= 3 Then
                        Dim szDate As String = arrParts(0)
                        iSeq = arrParts(1)

                        iYear = Mid(szDate, 1, 4)
                        iMonth = Mid(szDate, 5, 2)
                        iDay = Mid(szDate, 7, 2)
                        dt = New Date(iYear, iMonth, iDay)

                        objItem = New RoundedListview.RoundedListViewItem
                        objItem.SetItem(1, 1, dt.ToLongDateString)
                        objItem.SetItem(2, 1, iSeq)
                        objItem.ItemData = szFile
                        objItem.ItemData2 = dt
                    End If
                End If
            Case eNumSalesType.eJournal
                ' Only the first eight characters are read, so anything after the date is ignored.
                ' arrGotDates keeps one row per date: the first file met in the caller's order is
                ' stored, and later files for the same date are skipped because DoSend collects
                ' them all again.
                If szFileName.Length >= 8 Then
                    iYear = Mid(szFileName, 1, 4)
                    iMonth = Mid(szFileName, 5, 2)
                    iDay = Mid(szFileName, 7, 2)
                    dt = New Date(iYear, iMonth, iDay)
                    If arrGotDates.ContainsKey(dt) = False Then
                        objItem = New RoundedListview.RoundedListViewItem
                        objItem.SetItem(1, 1, dt.ToLongDateString)
                        objItem.SetItem(2, 1, gblOptions.cThisECR.EcrNo)
                        objItem.ItemData = szFile
                        objItem.ItemData2 = dt
                        arrGotDates.Add(dt, dt)
                    End If
                End If
        End Select

        Return objItem
    End Function

    ''' <summary>
    ''' A new Hashtable per call means dates are deduplicated only within this rebuild. If the
    ''' folder does not exist the list is left empty with no "No Data" text; that text is set only
    ''' when the folder exists but holds no .txt files.
    ''' </summary>
    Public Sub InitList()
        Dim objItem As RoundedListview.RoundedListViewItem

        RoundedListview1.ClearItems()
        Title = cUsrTxt.Txt("Select Date")

        Dim arrGotDates As Hashtable = New Hashtable
        Dim szExt As String = ".txt"
        If System.IO.Directory.Exists(m_szFolder) = True Then
            Dim arrFiles As ArrayList
            arrFiles = cUtilities.GetFiles(m_szFolder, "*" & szExt, clsCompareFileInfo.eSortOrder.eTickAsc)
            If arrFiles IsNot Nothing Then
                If arrFiles.Count > 0 Then
                    Dim szFile As String
                    For Each szFile In arrFiles
                        objItem = MakeSalesItem(szFile, m_eSalesType, arrGotDates)
                        If objItem IsNot Nothing Then
                            RoundedListview1.AddItem(objItem)
                        End If
                    Next
                Else
                    RoundedListview1.NoRecordsText = "No Data Available To Send"
                End If
            End If
        End If
        RoundedListview1.AutoSetColWidths()
        RoundedListview1.Refresh()
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Sends one list row and returns whether it counts as done. It first looks in SalesDataToSend
    ''' or JournalDataToSend for any file starting with the row's date, and if even one is waiting
    ''' nothing is sent and an error is counted. Title and Prompt are left holding the outcome for
    ''' the OK handler's message box. A Nothing item counts as an error with no message.
    ''' </summary>
    Private Function DoSend(ByVal objItem As RoundedListview.RoundedListViewItem) As Boolean
        Dim szFile As String = String.Empty
        Dim bOK As Boolean = False
        If objItem IsNot Nothing Then
            szFile = objItem.ItemData
            Dim fs As System.IO.FileStream = Nothing
            Dim arrBuff() As Byte = Nothing
            Dim dtDate As Date = objItem.ItemData2
            ' The till number is read back from column 2 as MakeSalesItem set it, so it is either
            ' this ECR's number or the second part of a dashed file name.
            Dim iTillNo As Integer = objItem.Item(2, 1)
            Dim szSearch As String = Year(dtDate) & dtDate.Month.ToString.PadLeft(2, "0"c) & dtDate.Day.ToString.PadLeft(2, "0"c) & "*.*"
            Dim lSalesToSend As Long = 0
            Dim szSalesToSendPath As String = String.Empty
            Select Case m_eSalesType
                Case eNumSalesType.eSales
                    szSalesToSendPath = gblOptions.szAppPath & "SalesDataToSend"
                Case eNumSalesType.eJournal
                    szSalesToSendPath = gblOptions.szAppPath & "JournalDataToSend"
            End Select
            Dim arrFiles As ArrayList = cUtilities.GetFiles(szSalesToSendPath, szSearch, clsCompareFileInfo.eSortOrder.eTickAsc)
            If arrFiles IsNot Nothing Then
                lSalesToSend = arrFiles.Count
            End If
            If lSalesToSend = 0 Then
                RoundedListview1.Visible = False
                Prompt = "Sending Sales For " & cUtilities.ObjectToString(objItem.Item(1, 1)) & vbNewLine & "Please Wait"
                Dim dtDateResend As Date = objItem.ItemData2
                Dim szSaveFile As String = IO.Path.GetFileName(szFile)
                ' In fourth-resend mode the row is reported as sent without any file being read or
                ' uploaded.
                If m_bFourthResend Then
                    bOK = True
                Else
                    Select Case m_eSalesType
                        Case eNumSalesType.eSales
                            fs = cUtilities.OpenFileStream(szFile)
                            If fs IsNot Nothing Then
                                ' An empty file gives ReDim arrBuff(-1), a zero-length array,
                                ' which falls through to the branch below that treats the row as
                                ' done with nothing to upload.
                                ReDim arrBuff(fs.Length - 1)
                                fs.Read(arrBuff, 0, fs.Length)
                                cUtilities.CloseFileStream(fs)
                                If arrBuff IsNot Nothing Then
                                    If arrBuff.Length > 0 Then
                                        Dim objProc As cSendDataProcResult = SendDataProc(arrBuff, dtDateResend, SoapApis.EposDataImport.eResendDataType.eSales, iTillNo)
                                        If objProc.m_bReturn = True Then
                                            Prompt = cUsrTxt.Txt("Sales Data Resent OK")
                                            bOK = True
                                        Else
                                            m_lErrorCount += 1
                                            Title = "Error Sending Sales For " & cUtilities.ObjectToString(objItem.Item(1, 1))
                                            Prompt = objProc.m_szError
                                        End If
                                    Else
                                        bOK = True
                                    End If
                                Else
                                    m_lErrorCount += 1
                                    Title = "Error Sending Sales For " & cUtilities.ObjectToString(objItem.Item(1, 1))
                                    Prompt = "No Data To Resend"
                                End If
                            Else
                                ' A file that cannot be opened leaves bOK False, so the OK handler
                                ' stops, but ErrorCount is not increased on this path.
                                Prompt = cUsrTxt.Txt("Cannot Open File") & vbNewLine & szFile
                            End If
                        Case eNumSalesType.eJournal
                            ' The journal case does not use the row's stored file. It rescans the
                            ' whole backup folder and appends the bytes of every file whose
                            ' leading yyyyMMdd matches the row's date, in the order GetFiles
                            ' returns them, into one buffer sent as a single journal upload.
                            Dim arrJournFiles As ArrayList = cUtilities.GetFiles(m_szFolder, "*.txt", clsCompareFileInfo.eSortOrder.eTickAsc)
                            Dim arrIn As New ArrayList
                            For Each szFileJ As String In arrJournFiles
                                Dim szFileName As String
                                Dim iYear As Integer
                                Dim iMonth As Integer
                                Dim iDay As Integer

                                szFileName = System.IO.Path.GetFileNameWithoutExtension(szFileJ)
                                szFileName = System.IO.Path.GetFileNameWithoutExtension(szFileName)
                                If szFileName.Length >= 8 Then
                                    iYear = Mid(szFileName, 1, 4)
                                    iMonth = Mid(szFileName, 5, 2)
                                    iDay = Mid(szFileName, 7, 2)
                                    If iYear = dtDateResend.Year Then
                                        If iMonth = dtDateResend.Month Then
                                            If iDay = dtDateResend.Day Then

                                                Dim arrBuffJ() As Byte = Nothing
                                                fs = cUtilities.OpenFileStream(szFileJ)
                                                If fs IsNot Nothing Then
                                                    ReDim arrBuffJ(fs.Length - 1)
                                                    fs.Read(arrBuffJ, 0, fs.Length)
                                                    cUtilities.CloseFileStream(fs)
                                                    cUtilities.AddToArray(arrBuffJ, arrBuff)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            ' arrBuff stays Nothing only when no file for the date was found or
                            ' opened, which counts as an error; a buffer that exists but is empty
                            ' counts as done.
                            If arrBuff IsNot Nothing Then
                                If arrBuff.Length > 0 Then
                                    Dim objProc As cSendDataProcResult = SendDataProc(arrBuff, dtDateResend, SoapApis.EposDataImport.eResendDataType.eJournal, iTillNo)
                                    If objProc.m_bReturn = True Then
                                        Prompt = cUsrTxt.Txt("Journal Data Resent OK")
                                        bOK = True
                                    Else
                                        m_lErrorCount += 1
                                        Title = "Error Sending Journal For " & cUtilities.ObjectToString(objItem.Item(1, 1))
                                        Prompt = objProc.m_szError
                                    End If
                                Else
                                    bOK = True
                                End If
                            Else
                                m_lErrorCount += 1
                                Title = "Error Sending Journal For " & cUtilities.ObjectToString(objItem.Item(1, 1))
                                Prompt = "No Data To Resend"
                            End If
                    End Select
                End If
            Else
                RoundedListview1.Visible = False
                m_lErrorCount += 1
                Title = "Error Sending Sales For " & cUtilities.ObjectToString(objItem.Item(1, 1))
                ' lSalesToSend is the count of pending files found for this date, so with two
                ' files waiting the prompt reports 2.
                Prompt = "Cannot Resend Sales There Are " & CStr(lSalesToSend) & " Files Are Waiting To Be Sent"
                bOK = False
            End If
        Else
            RoundedListview1.Visible = False
            m_lErrorCount += 1
            bOK = False
        End If


        Return bOK
    End Function

    ''' <summary>
    ''' Result of SendDataProc. m_bReturn stays False unless every block was accepted, and m_szError
    ''' then holds the service message, the request object's last exception text or "No Data To
    ''' Send".
    ''' </summary>
    Private Class cSendDataProcResult
        Public m_bReturn As Boolean
        Public m_szError As String = String.Empty
    End Class
    ''' <summary>
    ''' Uploads the buffer in consecutive blocks numbered from 0, passing with each the end offset
    ''' reached and the total length, both in uncompressed bytes. For example, 4,500,000 bytes go as
    ''' block 0 (up to 2,000,000), block 1 (up to 4,000,000) and block 2 with the final 500,000. The
    ''' first rejected or failed block stops the loop with no retry, and blocks already accepted
    ''' stay sent. An empty buffer fails with "No Data To Send".
    ''' </summary>
    Private Function SendDataProc(ByVal arrBuff() As Byte, ByVal dtDate As Date, ByVal eType As SoapApis.EposDataImport.eResendDataType, ByVal iTillNo As Integer) As cSendDataProcResult
        Dim bLoop As Boolean
        Dim lStart As Long
        Dim lMaxSize As Integer = 2000000
        Dim lEnd As Integer
        Dim objProc As New cSendDataProcResult
        Dim eRet As SoapApis.EposDataImport.eNumReturnStatus
        Dim oApi As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        bLoop = True
        Dim Blocks As Integer = 0
        Do Until bLoop = False
            Dim arrSalesToSend() As Byte = Nothing
            ' lStart begins at zero by default. When a full block would run past the end, lEnd is
            ' reused to hold the remaining byte count rather than an end position, and lMaxSize is
            ' cut down to it, so this happens only for the last block.
            lEnd = lStart + lMaxSize
            If lEnd <= arrBuff.Length Then
                cUtilities.AddToArray(arrBuff, arrSalesToSend, lMaxSize, lStart)
            Else
                lEnd = arrBuff.Length - lStart
                If lEnd > 0 Then
                    lMaxSize = lEnd
                    cUtilities.AddToArray(arrBuff, arrSalesToSend, lMaxSize, lStart)
                End If
            End If
            If lEnd > 0 Then
                Dim objCompressRes As cUtilities.cCompressByteArrayResult
                ' Each block is compressed on its own when compression is on. The compression type
                ' tells the service how to read that block, and the compressed length is passed as
                ' the data size.
                If m_bCompression = True Then
                    objCompressRes = cUtilities.CompressByteArray(arrSalesToSend)
                Else
                    objCompressRes = New cUtilities.cCompressByteArrayResult
                    objCompressRes.m_iCompressType = 0 'No Compression
                    objCompressRes.m_arrRet = arrSalesToSend
                End If
                eRet = oApi.ReSendSales(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, iTillNo,
                                       dtDate.Day, dtDate.Month, dtDate.Year, objCompressRes.m_arrRet, objCompressRes.m_arrRet.Length,
                                       gblOptions.objLicenceInfo.PcSerialNo, objCompressRes.m_iCompressType, eType, Blocks, lStart + arrSalesToSend.Length, arrBuff.Length)
                ' A Nothing result means the call itself failed, so the error text comes from the
                ' request object's LastException instead of the service reply.
                If eRet IsNot Nothing Then
                    If eRet.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.eNoError Then
                        Blocks += 1
                        ' Advancing by the uncompressed block length keeps lStart an offset into
                        ' arrBuff whether or not compression is on.
                        lStart += arrSalesToSend.Length
                        If lStart < arrBuff.Length Then
                            bLoop = True
                        Else
                            bLoop = False
                            objProc.m_bReturn = True
                            objProc.m_szError = String.Empty
                            Exit Do
                        End If
                    Else
                        bLoop = False
                        objProc.m_bReturn = False
                        objProc.m_szError = eRet.m_szMessage
                    End If
                Else
                    bLoop = False
                    objProc.m_bReturn = False
                    objProc.m_szError = oApi.LastException
                End If
            Else
                bLoop = False
                objProc.m_bReturn = False
                objProc.m_szError = "No Data To Send"
            End If
        Loop
        ' The request object is disposed once the loop ends, whichever way it ended.
        oApi.Dispose()
        oApi = Nothing

        Return objProc
    End Function

    Dim m_bFourthResend As Boolean, m_bCompression As Boolean, m_bFromResend As Boolean
    ''' <summary>
    ''' Sends the toggled rows in list order. Without fourth-resend mode the first failure stops the
    ''' loop, and the OK button is shown so the user can read Title and Prompt before closing. When
    ''' every row succeeds the form closes with OK straight away. In fourth-resend mode each failure
    ''' shows a message box: Cancel counts the failure and closes the form, while Continue moves on
    ''' to the next row without counting it.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Dim objItems As ArrayList = RoundedListview1.GetSelectedToggledItems
        If objItems IsNot Nothing Then
            If objItems.Count > 0 Then
                Dim objItem As RoundedListview.RoundedListViewItem
                Dim iNumFailed As Integer = 0
                For Each objItem In objItems
                    If DoSend(objItem) = False Then
                        If m_bFourthResend = True Then
                            Dim objMsg As frmMsgBox = New frmMsgBox(Title, Prompt)
                            objMsg.ButtonText(1, "Cancel")
                            objMsg.ButtonText(2, "Continue")
                            Prompt = String.Empty
                            objMsg.ShowDialog()
                            Dim eSelButt As eButtonSelected = objMsg.ButtonSelected
                            objMsg.Dispose()
                            If eSelButt = eButtonSelected.eButton1 Then
                                iNumFailed += 1
                                CloseForm(Windows.Forms.DialogResult.OK)
                                Exit For
                            End If
                        Else
                            iNumFailed += 1
                            Exit For
                        End If
                    End If
                Next
                If iNumFailed = 0 Then
                    CloseForm(Windows.Forms.DialogResult.OK)
                Else
                    WantOKButton = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reached through the OK button that the row handler shows after a failure. The form closes
    ''' with OK even then, so the dialog result alone does not show whether every row was sent.
    ''' </summary>
    Private Sub frmSelectSalesHistory_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub
End Class
