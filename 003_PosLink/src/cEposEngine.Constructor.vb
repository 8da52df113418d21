' Sets up the POS engine: the constructor starts the UDP and TCP comms servers, the function
' engine and the printer-error watcher, keeps references to the on-screen controls it is given,
' reads small option files from the application folder and loads the status and menu icons. A
' nested result class and a parser turn an incoming sales file name into a business date, terminal
' number and session number, falling back to the current terminal's own values when the name lacks
' them. A shared helper blocks the caller, polling once a second, until the report totals folder
' has no text files left or a timeout passes.
#Region "Imports"
Imports EposDatabase
#End Region

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Public Enums"


#End Region

#Region "Delegate Def"

#End Region

#Region "Private Classes"
    ''' <summary>
    ''' Holds what DateFromFileName found; m_bNonSalesFile set to True means the name could not be
    ''' read as a sales file, and the other fields then keep their defaults.
    ''' </summary>
    Private Class cDateFromFileResult
        Public m_dtBusDate As Date
        Public m_iTerminalNo As Integer
        Public m_iSessionNo As Integer
        Public m_bNonSalesFile As Boolean

        Public Sub New()
            ' Assigning Nothing to these value types gives their defaults: Date.MinValue (year 1),
            ' 0, 0 and False.
            m_dtBusDate = Nothing
            m_iTerminalNo = Nothing
            m_iSessionNo = Nothing
            m_bNonSalesFile = Nothing
        End Sub

        ' The business date's parts, as the file senders pass them to the web services.
        Public ReadOnly Property Day() As Integer
            Get
                ' With the default date these parts are day 1, month 1, year 1, so callers should
                ' only use them when m_bNonSalesFile is False.
                Return m_dtBusDate.Day
            End Get
        End Property

        Public ReadOnly Property Month() As Integer
            Get
                Return m_dtBusDate.Month
            End Get
        End Property

        Public ReadOnly Property Year() As Integer
            Get
                Return m_dtBusDate.Year
            End Get
        End Property
    End Class
#End Region

#Region "Public Methods"
    Public Sub New(ByRef objBase As frmBase, _
                   ByRef ObjKeyPad As CustomControl.KeyboardControl, _
                   ByRef ObjMainKeyboard As CustomControl.KeyboardControl, _
                   ByRef objFunctionBar As CustomControl.KeyboardControl, _
                   ByRef ObjJournal As CustomControl.CustomJournal, _
                   ByRef objTablePlan As CustomControl.TablePlan, _
                   ByRef objReportViewer As CustomControl.ReportView, _
                   ByRef objMenuPad As CustomControl.Keypad, _
                   ByRef objStatusTop As CustomControl.StatusBarControl, _
                   ByRef objStatusbottom As CustomControl.StatusBarControl, _
                   ByRef objTablePlanKey As CustomControl.TablePlanKey, _
                   ByRef objQuickServiceKeyboard As CustomControl.KeyboardControl, _
                   ByRef objProgPanel As Panel, _
                   ByRef objTerminalLock As CustomControl.TerminalLock, _
                   ByVal eDeviceMode As mainModule.enumDeviceMode, _
                   ByRef objLabel As System.Windows.Forms.Label, _
                   ByVal objScreenSaver As CustomControl.ScreenSaver, _
                   ByVal ePlatform As cECRRec.eNumPlatform, _
                   ByVal eDeviceType As cECRRec.eNumDeviceType, _
                   ByRef objButtonOptionsListControl As CustomControl.ButtonOptionsList, _
                   ByRef objNewMenuGrid As CustomControl.KeyboardControl, _
                   ByVal szAppPath As String)
        ' InitMembers is called before any field below is assigned, so every later assignment
        ' comes after it.
        Call cLog.Log(szAppPath, cLog.eLogType.eComms, "In cHandleKeys NEW")
        Call InitMembers()

        m_objLastActive = New cLastActive(szAppPath)

        ' Order-printer and invoice-printer redirectors are read separately from the same
        ' application path.
        Call cKPKVOptions.ReadRedirectors(szAppPath, cKPKVOptions.ePrinterRecType.eOrderPrinters)
        Call cKPKVOptions.ReadRedirectors(szAppPath, cKPKVOptions.ePrinterRecType.eInvoicePrinters)

        ' When EODDelayMin.txt exists and can be read, its text becomes m_iStaggerDayMin through
        ' StringToInt; a missing file leaves the field as InitMembers left it.
        Dim szData_1 As String
        If cUtilities.FileExists(szAppPath & "EODDelayMin.txt") Then
            szData_1 = cUtilities.ReadFile(szAppPath & "EODDelayMin.txt")
            If szData_1 IsNot Nothing Then
                m_iStaggerDayMin = cUtilities.StringToInt(szData_1)
            End If
        End If

        Call cLog.Log(szAppPath, cLog.eLogType.eComms, "Check For LogToIP.txt")

        Dim szFile As String = szAppPath & "LogToIP.txt"
        If cUtilities.FileExists(szFile) Then
            ' A file more than three days old is removed instead of used: with a file date three
            ' days and one hour ago, adding three days still falls before now, so CompareTo
            ' returns less than zero and the file is deleted.
            If cUtilities.FileDate(szFile).AddDays(3).CompareTo(Date.Now) < 0 Then
                cUtilities.DeleteFile(szFile)
            Else
                Dim objFileStream As IO.StreamReader = cUtilities.OpenFileStreamReader(szAppPath & "LogToIP.txt")
                If (objFileStream IsNot Nothing) Then
                    ' Only the first line is read, and an empty or missing line leaves
                    ' cLog.LogToIP unchanged.
                    Dim szIP As String = objFileStream.ReadLine()
                    If (szIP IsNot Nothing) AndAlso (szIP.Length > 0) Then
                        cLog.LogToIP = szIP
                    End If
                End If
                ' CloseStreamReader is called once the read attempt is over, whether or not the
                ' open returned a reader.
                cUtilities.CloseStreamReader(objFileStream)
            End If
        End If


        Call cLog.Log(szAppPath, cLog.eLogType.eComms, "GetSoundStream")
        Call CustomControl.Sounds.GetSoundStream()

        Call cLog.Log(szAppPath, cLog.eLogType.eComms, "Start New cUDPServer")
        ' The UDP server is given the base form; the TCP server is created with no arguments.
        m_UDPServer = New EposComms.cUDPServer(objBase)
        m_TCPServer = New EposComms.cSimpleTCPServer
        Call cLog.Log(szAppPath, cLog.eLogType.eComms, "Start Init Member Vars")
        m_eDeviceMode = eDeviceMode
        m_ePlatForm = ePlatform
        m_eDeviceType = eDeviceType
        m_ObjBaseForm = objBase
        m_ObjKeyPad = ObjKeyPad
        m_objMainKeyboard = ObjMainKeyboard
        m_objFunctionBar = objFunctionBar
        m_ObjJournal = ObjJournal
        m_objTablePlan = objTablePlan
        m_objReportViewer = objReportViewer
        m_objMenuPad = objMenuPad
        m_objNewMenu = objNewMenuGrid
        m_objStatusBarBottom = objStatusbottom
        m_objStatusBarTop = objStatusTop
        m_objTablePlanKey = objTablePlanKey
        m_ObjQuickServiceKeyboard = objQuickServiceKeyboard
        m_objProgPanel = objProgPanel
        m_objTerminalLock = objTerminalLock
        m_objScreenSaver = objScreenSaver
        m_objButtonOptionsListControl = objButtonOptionsListControl
        ' The function engine receives Me, so it can reach back into this engine.
        m_objFunctionEngine = New cFunctionEngine(objBase, szAppPath, Me)
        ' A document printed on a thread that fails goes to the printer errors watcher, which asks the user.
        m_objPrinterErrors = New cPrinterErrors
        ' The watcher runs at below-normal priority so that it does not compete with the user
        ' interface.
        m_objPrinterErrors.StartWatcher(objBase, Threading.ThreadPriority.BelowNormal, szAppPath)

        ' The new menu grid may be passed as Nothing, so its layout settings are only applied when
        ' it was supplied.
        If (m_objNewMenu IsNot Nothing) Then
            m_objNewMenu.TitleBar = False
            m_objNewMenu.KeyGap = 4
        End If

        Call cLog.Log(szAppPath, cLog.eLogType.eComms, "Start InitDevicePlatform")
        ' InitDevicePlatform runs after the device mode, platform and type fields have been set
        ' from the arguments.
        Call InitDevicePlatform()
        Call cLog.Log(szAppPath, cLog.eLogType.eComms, "Start Init Icons")
        ' Each icon is loaded inside its own Try, so a missing or bad resource leaves only that
        ' field as Nothing and the rest of the constructor still runs.
        Try
            m_objClockBMP = CustomControl.cImageCache.LoadResource(My.Resources.clock_48x48)
        Catch ex As Exception
            m_objClockBMP = Nothing
        End Try
        Try
            m_objRemoteSupportBMP = CustomControl.cImageCache.LoadResource(My.Resources.RemoteSupport2)
        Catch ex As Exception
            m_objRemoteSupportBMP = Nothing
        End Try
        Try
            m_objImgInComms = CustomControl.cImageCache.LoadResource(My.Resources.ImgInComms)
        Catch ex As Exception
            m_objImgInComms = Nothing
        End Try
        ' Unlike the other icons, a failed LED on or off load does not set the field to Nothing;
        ' it keeps whatever value it already held.
        Try
            m_objImgInDataComms = CustomControl.cImageCache.LoadResource(My.Resources.LedON)
        Catch ex As Exception
        End Try
        Try
            m_objImgOffDataComms = CustomControl.cImageCache.LoadResource(My.Resources.LedOFF)
        Catch ex As Exception
        End Try
        Try
            m_objImgNoComms = CustomControl.cImageCache.LoadResource(My.Resources.ImgNoComms)
        Catch ex As Exception
            m_objImgNoComms = Nothing
        End Try
        Try
            m_objBattery0 = CustomControl.cImageCache.LoadResource(My.Resources.battery0)
        Catch ex As Exception
            m_objBattery0 = Nothing
        End Try
        Try
            m_objBattery1 = CustomControl.cImageCache.LoadResource(My.Resources.Battery1)
        Catch ex As Exception
            m_objBattery1 = Nothing
        End Try
        Try
            m_objBattery2 = CustomControl.cImageCache.LoadResource(My.Resources.Battery2)
        Catch ex As Exception
            m_objBattery2 = Nothing
        End Try
        Try
            m_objBattery3 = CustomControl.cImageCache.LoadResource(My.Resources.Battery3)
        Catch ex As Exception
            m_objBattery3 = Nothing
        End Try
        Try
            m_objBattery4 = CustomControl.cImageCache.LoadResource(My.Resources.Battery4)
        Catch ex As Exception
            m_objBattery4 = Nothing
        End Try
        Try
            m_objBattery5 = CustomControl.cImageCache.LoadResource(My.Resources.Battery5)
        Catch ex As Exception
            m_objBattery5 = Nothing
        End Try
        Try
            m_objImgCommsFail = CustomControl.cImageCache.LoadResource(My.Resources.imgCommsFail)
        Catch ex As Exception
            m_objImgCommsFail = Nothing
        End Try
        Try
            m_objSalesBMP = CustomControl.cImageCache.LoadResource(My.Resources.Sales)
        Catch ex As Exception
            m_objSalesBMP = Nothing
        End Try
        Try
            m_objShutDownBMP = CustomControl.cImageCache.LoadResource(My.Resources.ShutDownBMP)
        Catch ex As Exception
            m_objShutDownBMP = Nothing
        End Try
        Try
            m_objReportsBMP = CustomControl.cImageCache.LoadResource(My.Resources.Reports)
        Catch ex As Exception
            m_objReportsBMP = Nothing
        End Try
        Try
            m_objPOSBMP = CustomControl.cImageCache.LoadResource(My.Resources.POS)
        Catch ex As Exception
            m_objPOSBMP = Nothing
        End Try
        Try
            m_objExitAppBMP = CustomControl.cImageCache.LoadResource(My.Resources.ExitApp)
        Catch ex As Exception
            m_objExitAppBMP = Nothing
        End Try
        Try
            m_objcalblank48x48BMP = CustomControl.cImageCache.LoadResource(My.Resources.cal_blank_48x48)
        Catch ex As Exception
            m_objcalblank48x48BMP = Nothing
        End Try
        Try
            m_objTimedKeyboardBMP = CustomControl.cImageCache.LoadResource(My.Resources.TimedKeyboard)
        Catch ex As Exception
            m_objTimedKeyboardBMP = Nothing
        End Try
        Try
            m_objLEDGreen = CustomControl.cImageCache.LoadResource(My.Resources.led_green)
        Catch ex As Exception
            m_objLEDGreen = Nothing
        End Try
        Try
            m_objLEDRed = CustomControl.cImageCache.LoadResource(My.Resources.led_red)
        Catch ex As Exception
            m_objLEDRed = Nothing
        End Try

        ' The matching "In" and "Out" log lines show in the comms log whether construction
        ' finished.
        Call cLog.Log(szAppPath, cLog.eLogType.eComms, "Out cHandleKeys NEW")
    End Sub

    ''' <summary>
    ''' Try to get a valid date from the incoming file names
    ''' - make allowance for any backup 2 nd file names
    ''' - 190101013_0_S001.TXT (_0_ is terminal no.) pre Dalsator1.4.88
    ''' - from DalsatorV1.5.65 we moved to incorportating the session to the name
    ''' - 190101013_0-3_S001.XML is terminal 3,session 1 (_0-3_)
    ''' - 200101013_0-0_N.XML is terminal 0,non sequenced file (_0-0_)
    ''' - from DalsatorV1.5.94 
    ''' - 171930017_0-2_S394.01.C.XML with (.01.C.XML is a count file)
    ''' - from Dalsator v1.6.68U1 we changed the managed stacker name transmit
    ''' - 171930027_0-2.01S003.XML (terminal 2, stacker 1 - no data files will be sent from stacker 2)
    ''' Hmm, MD SD format = ddmmyy
    ''' </summary>
    ''' <param name="szFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DateFromFileName(ByVal szFile As String) As cDateFromFileResult
        ' Fields are read by fixed character positions: 1-4 year, 5-6 month, 7-8 day, 9-11
        ' terminal and 12-14 session. In a name starting "20240315", the year is taken from
        ' "2024", the month from "03" and the day from "15".
        Dim szText As String = String.Empty
        Dim objResult As New cDateFromFileResult

        Dim iYear As Integer
        Dim iMonth As Integer
        Dim iDay As Integer
        Dim iTerminalNo As Integer
        Dim iSessionNo As Integer
        Dim bNewStyleFileName As Boolean = False

        objResult.m_bNonSalesFile = False

        ' Any failure to take the file name gives an empty string, which marks the result as
        ' non-sales.
        Try
            szText = IO.Path.GetFileName(szFile)
        Catch
            szText = String.Empty
        End Try

        If (szText Is Nothing) Then
            szText = String.Empty
        End If

        If (szText.Length = 0) Then
            objResult.m_bNonSalesFile = True
        End If

        If (objResult.m_bNonSalesFile = False) Then

            ' Non-empty names shorter than eight characters cannot hold a full date and are marked
            ' non-sales in the Else branch.
            If (szText.Length >= 8) Then

                Dim szChar As String
                Dim szNum As String
                Try
                    ' Mid returns an empty string when the start is past the end of the text, so
                    ' short names simply fail the "-" test.
                    szChar = Mid(szText, 12, 1)
                Catch
                    szChar = String.Empty
                End Try
                If szChar IsNot Nothing Then
                    ' A "-" at position 12 or at position 15 marks the newer naming style. In
                    ' "190101013_0-3_S001.XML", character 12 is "-".
                    If szChar = "-" Then
                        bNewStyleFileName = True
                    End If
                End If

                If bNewStyleFileName = False Then
                    Try
                        szChar = Mid(szText, 15, 1)
                    Catch
                        szChar = String.Empty
                    End Try
                    If szChar IsNot Nothing Then
                        If szChar = "-" Then
                            bNewStyleFileName = True
                        End If
                    End If
                End If

                Try
                    ' The numeric values depend on StringToInt; each part is parsed in its own
                    ' Try, so a failure zeroes only that part.
                    szNum = Mid(szText, 1, 4)
                    iYear = StringToInt(szNum)
                Catch
                    iYear = 0
                End Try
                Try
                    szNum = Mid(szText, 5, 2)
                    iMonth = StringToInt(szNum)
                Catch
                    iMonth = 0
                End Try
                Try
                    szNum = Mid(szText, 7, 2)
                    iDay = StringToInt(szNum)
                Catch
                    iDay = 0
                End Try
                Try
                    szNum = Mid(szText, 9, 3)
                    iTerminalNo = StringToInt(szNum)
                Catch
                    iTerminalNo = 0
                End Try
                Try
                    szNum = Mid(szText, 12, 3)
                    iSessionNo = StringToInt(szNum)
                Catch
                    iSessionNo = 0
                End Try

                ' Negative session numbers are clamped to 0, which the checks below treat as no
                ' session.
                If iSessionNo < 0 Then iSessionNo = 0

                ' The date is built from the parsed parts before the style checks; an unusable
                ' result is handled by the year test further down.
                objResult.m_dtBusDate = cUtilities.MakeDate(iDay, iMonth, iYear)
            Else
                objResult.m_bNonSalesFile = True
            End If

            If (objResult.m_bNonSalesFile = False) Then
                If bNewStyleFileName = True Then
                    ' The session is stored only when it is positive; otherwise it stays at the
                    ' default 0.
                    If iSessionNo > 0 Then objResult.m_iSessionNo = iSessionNo

                    ' In new-style names a positive terminal number from the name is used, and 0
                    ' falls back to this terminal's EcrNo.
                    If (iTerminalNo > 0) Then
                        objResult.m_iTerminalNo = iTerminalNo
                    Else
                        If gblOptions.cThisECR IsNot Nothing Then
                            objResult.m_iTerminalNo = gblOptions.cThisECR.EcrNo
                        End If
                    End If
                Else
                    ' Old-style names always take this terminal's EcrNo, even though a terminal
                    ' number was parsed from the name.
                    If gblOptions.cThisECR IsNot Nothing Then
                        objResult.m_iTerminalNo = gblOptions.cThisECR.EcrNo
                    End If

                    If iSessionNo > 0 Then objResult.m_iSessionNo = iSessionNo
                End If

                ' A year of 1900 or earlier, including the year 1 of an empty date, is replaced by
                ' this terminal's business date; with no current terminal the parsed date is kept.
                If objResult.m_dtBusDate.Year <= 1900 Then
                    If gblOptions.cThisECR IsNot Nothing Then
                        objResult.m_dtBusDate = gblOptions.cThisECR.BusinessDate
                    End If
                End If
            End If
        End If

        'end of function
        Return objResult
    End Function

    ''' <summary>
    ''' - The easiest way to manage and process the coming and going Sales files is to pass each and every new pralye into a 'stack' manager which would control/remit/edit any processing.
    ''' - This is too big an overhaul now, so, to circumvent the timing issues between a D/L operation and the generation of a new EOD I will put a timeout onto the EOD process/function to wait for the remaining handling of sales files built from the D/L files...
    ''' This function was primarily introduced for OCIUS but could be tailored to other service providers who make use of D/L operations
    ''' </summary>
    ''' <param name="iTimeOutSeconds">This is the length of time we will bide our time (in seconds)</param>
    ''' <returns>0,1,more than 1 = What number of processes still to come</returns>
    ''' <remarks></remarks>
    Public Shared Function WaitForPendingSalesWrite(ByVal iTimeOutSeconds As Integer) As Integer
        ' The folder is the application path joined directly to "ReportTotals", so szAppPath is
        ' expected to end with a separator.
        Dim szRunTotalsDir As String = gblOptions.szAppPath & "ReportTotals"
        Dim szFiles() As String
        ' Starting at 1 makes the loop run at least once; if the timer is already due before the
        ' first pass, 1 is returned without the folder being checked.
        Dim iReturn As Integer = 1
        Dim objTimer As New EposComms.cWaitTimer(iTimeOutSeconds)
        While (iReturn > 0 AndAlso objTimer.TimerNowDue = False)
            ' A Nothing result from GetFilesEx is counted as no files, which ends the wait.
            szFiles = cUtilities.GetFilesEx(szRunTotalsDir, "*.txt")
            If szFiles IsNot Nothing Then
                iReturn = szFiles.Length
            Else
                iReturn = 0
            End If
            ' Leaving as soon as the count reaches zero avoids an extra one-second sleep. For
            ' example, 3 files that have gone after two polls return 0.
            If iReturn < 1 Then
                Exit While
            End If
            ' The calling thread is blocked for the whole wait, for up to about iTimeOutSeconds.
            Threading.Thread.Sleep(1000)
        End While

        ' On timeout the count from the last poll is returned, so any value above 0 means files
        ' were still pending.
        Return iReturn
    End Function
#End Region

#Region "Private Methods"

#Region "UpdateControls"
#End Region

#End Region
End Class
